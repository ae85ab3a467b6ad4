/*
 * Lets the user pick a serial port, baud rate and timeout for a shared QuickSerialPort object,
 * then test or keep that choice. The constructor builds three list sources: port names from the
 * system plus the object's current name, and fixed baud rate and timeout values. It then binds
 * these lists and the object to the controls. OK calls SaveToSetting and CheckOpen before closing,
 * and Test calls only CheckOpen. Every way of closing ends in the Closed handler calling
 * LoadFromSetting.
 */
using System;
using System.IO.Ports;
using System.Windows;
using System.Collections.ObjectModel;

namespace BriteTra
{
    public partial class QuickSerialPortWindow : Window
    {
        private ObservableCollection<string> _portNames;
        private ObservableCollection<int> _portBaudRates;
        private ObservableCollection<int> _timeouts;
        private ViewModel.QuickSerialPort _quickSerialPort;

        public QuickSerialPortWindow(ViewModel.QuickSerialPort quickSerialPort)
        {
            _quickSerialPort = quickSerialPort;
            //先放入几个串口，再判断原来默认的串口是否存在，不存在则添加到里面
            string[] temps = System.IO.Ports.SerialPort.GetPortNames();
            _portNames = new ObservableCollection<string>(temps);
            bool exists = false;
            foreach (string temp in temps)
            {
                if (quickSerialPort.PortName == temp)
                {
                    exists = true;
                }
            }
            // Keeps the saved port selectable even when the system does not list it now, e.g.
            // ports COM1 and COM3 with a saved COM5 give the list COM1, COM3, COM5.
            if (!exists)
            {
                _portNames.Add(quickSerialPort.PortName);
            }

            _portBaudRates = new ObservableCollection<int> { 19200, 38400, 115200 };
            _timeouts = new ObservableCollection<int> { 30, 50, 100, 200, 500, 1000 };

            // The list boxes and grid named below are created by this call, so binding them has to
            // come after it.
            InitializeComponent();
            //放入ListBox中
            ListBoxQuickCom.ItemsSource = _portNames;
            ListBoxQuickBaudRate.ItemsSource = _portBaudRates;
            ListBoxQuickTimeout.ItemsSource = _timeouts;
            GridSerialPort.DataContext = _quickSerialPort;
        }

        /// <summary>
        /// 确定
        /// </summary>
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            _quickSerialPort.SaveToSetting();
            _quickSerialPort.CheckOpen();
            this.Close();
        }

        /// <summary>
        /// 取消
        /// </summary>
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// 测试串口
        /// </summary>
        private void ButtonTestSerialPort_Click(object sender, RoutedEventArgs e)
        {
            _quickSerialPort.CheckOpen();
        }

        /// <summary>
        /// 窗体关闭
        /// </summary>
        private void WindowQuickSerialPort_Closed(object sender, EventArgs e)
        {
            // Runs after OK and Cancel alike, so LoadFromSetting is the last call on the object
            // whichever way the window closed.
            _quickSerialPort.LoadFromSetting();
        }

    }
}
