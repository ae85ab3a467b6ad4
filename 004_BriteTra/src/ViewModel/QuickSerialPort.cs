/*
 * Wraps one SerialPort with settings taken from a shared QuickGlobalSettingSerialPort object. The
 * constructor copies the name, baud rate and timeout from the settings and fixes the framing at 8
 * data bits, no parity and one stop bit. LoadFromSetting and SaveToSetting move those three values
 * between the settings object and the bindable properties. Open reconfigures and opens the port,
 * and CheckOpen turns the outcome of opening with the current properties into IsPortOK.
 */
using System;
using System.ComponentModel;
using System.IO.Ports;
using QuickStore.GlobalSettings;

namespace BriteTra.ViewModel
{
    public class QuickSerialPort : INotifyPropertyChanged
    {
        public QuickSerialPort(QuickGlobalSettingSerialPort quickGlobalSettingSerialPort)
        {
            _quickGlobalSettingSerialPort = quickGlobalSettingSerialPort;
            _port = new SerialPort();
            // Must run before the assignments below, which read PortName, BaudRate and Timeout. A
            // value SerialPort rejects, such as a null name or a zero baud rate, makes the
            // constructor throw.
            LoadFromSetting();
            _port.DataBits = DATABITS;
            _port.Parity = PARITY;
            _port.StopBits = STOPBITS;
            _port.ReadTimeout = Timeout;
            _port.WriteTimeout = Timeout;
            _port.PortName = PortName;
            _port.BaudRate = BaudRate;
        }
        /// <summary>
        /// 试图打开这个串口，判断是否能够打开
        /// </summary>
        public void CheckOpen()
        {
            // On success the port stays open. Any exception from Open only sets IsPortOK to false.
            try
            {
                Open(PortName, BaudRate, Timeout);
            }
            catch (Exception)
            {
                IsPortOK = false;
                return;
            }
            IsPortOK = true;
        }
        /// <summary>
        /// 从全局变量里面读取设置值
        /// </summary>
        public void LoadFromSetting()
        {
            // Only the properties change here; the port keeps its current configuration until Open
            // or CheckOpen is called.
            PortName = _quickGlobalSettingSerialPort.PortName;
            BaudRate = _quickGlobalSettingSerialPort.BaudRate;
            Timeout = _quickGlobalSettingSerialPort.Timeout;
        }
        /// <summary>
        /// 保存到全局变量
        /// </summary>
        public void SaveToSetting()
        {
            _quickGlobalSettingSerialPort.PortName = PortName;
            _quickGlobalSettingSerialPort.BaudRate = BaudRate;
            _quickGlobalSettingSerialPort.Timeout = Timeout;
        }
        /// <summary>
        /// 打开串口
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="portBaudRate"></param>
        /// <param name="timeout"></param>
        public void Open(string portName, int portBaudRate, int timeout)
        {
            // SerialPort does not allow PortName to change while the port is open, so it is closed
            // first. After this step the port stays closed if the new open fails.
            if (_port.IsOpen)
            {
                _port.Close();
            }

            _port.PortName = portName;
            _port.BaudRate = portBaudRate;
            _port.ReadTimeout = timeout;
            _port.WriteTimeout = timeout;
            try
            {
                _port.Open();
            }
            catch (Exception)
            {
                throw;
            }

        }
        #region 实现INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion

        #region ModbusRTU串口的需要的默认参数

        /// <summary>
        /// Framing is applied only in the constructor; Open does not reset it.
        /// </summary>
        private const int DATABITS = 8;
        private const Parity PARITY = Parity.None;// 奇偶校验
        private const StopBits STOPBITS = StopBits.One;//停止位

        #endregion

        #region 串口参数属性
        private string _portName;
        public string PortName
        {
            get { return _portName; }
            set
            {
                _portName = value;
                OnPropertyChanged("PortName");
            }
        }
        private int _baudRate;
        public int BaudRate
        {
            get { return _baudRate; }
            set
            {
                _baudRate = value;
                OnPropertyChanged("BaudRate");
            }
        }
        private int _timeout;
        public int Timeout
        {
            get { return _timeout; }
            set
            {
                _timeout = value;
                OnPropertyChanged("Timeout");
            }
        }
        #endregion

        #region 获取或设定串口状态
        private bool _isPortOK;
        /// <summary>
        /// 获取当前串口是否可用
        /// </summary>
        public bool IsPortOK
        {
            get { return _isPortOK; }
            // Setters in this class raise PropertyChanged on every assignment, even if the value
            // is unchanged.
            set
            {
                _isPortOK = value;
                OnPropertyChanged("IsPortOK");
            }
        }
        bool _isReadWriteOK;
        public bool IsReadWriteOK
        {
            get { return _isReadWriteOK; }
            set
            {
                _isReadWriteOK = value;
                OnPropertyChanged("IsReadWriteOK");
            }
        }

        #endregion

        #region 串口对象
        private SerialPort _port;
        public SerialPort Port
        {
            get { return _port; }
            // A replacement port keeps its own data bits, parity and stop bits, because only Open
            // later sets the name, baud rate and timeouts on it.
            set { _port = value; }
        }
        #endregion

        private readonly QuickGlobalSettingSerialPort _quickGlobalSettingSerialPort;
    }
}
