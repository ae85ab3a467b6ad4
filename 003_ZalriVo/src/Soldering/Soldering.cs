/*
 * Extends the device model with a soldering station's status bytes, temperatures, alarm offsets,
 * sleep and shutdown settings and calibration values. When assigned, PowerOn and NotHibernate are
 * each mirrored into one bit of status byte 2 (bit 0 and bit 1). Matching Get_ methods build a
 * modified copy of that byte without touching state, and the Parse_ methods read a bit back out of
 * a given byte. The raw status bytes and the min/max limit properties only store values; nothing
 * here checks a temperature against those limits or the unit flag. The Update_ methods are virtual
 * with empty bodies, so a subclass can replace them.
 */
using System;
using System.Collections;

namespace ZalriVo.Soldering
{
    [Serializable, System.Xml.Serialization.XmlInclude(typeof(SolderingTs))]
    public class Soldering : Product
    {
        #region Fields

        /// <summary>
        /// Protected, so subclasses can fill the raw bytes directly. The status-byte properties
        /// raise no PropertyChanged, so a view bound to them is not told of changes.
        /// </summary>
        protected byte _statusByte0;
        protected byte _statusByte1;
        protected byte _statusByte2;
        protected byte _statusByte3;
        /// <summary>
        /// Protected and exposed through a virtual property, so a subclass can override
        /// IsFahrenheit to compute or react to the unit.
        /// </summary>
        protected bool _isFahrenheit; // 华氏温度

        private bool _powerOn;
        private bool _notHibernate;
        private SolderingWorkStatusDetail _solderingWorkStatusDetail;
        /// <summary>
        /// Signed 16-bit, so values from -32768 to 32767 fit, including values below zero.
        /// </summary>
        private Int16 _currentTemperature;
        private Int16 _settingTemperature;
        private int _password;
        /// <summary>
        /// As bytes, each alarm offset is 0 to 255 and cannot be negative, so a limit below the
        /// setting is expressed through DownAlarmTemperature rather than a negative Up value.
        /// </summary>
        private byte _upAlarmTemperature; // 高温报警：比设定温度高出多少
        private byte _downAlarmTemperature; // 低温报警：比设定温度低出多少
        private TimeUnitLevel _autoHibernateTimeUnit;  // 自动休眠时间单位
        private byte _hibernateTime;
        private byte _shutdownTime;
        private byte _tempCalibrationStatus;
        private Int16 _tempCalibration;
        private Int16 _techTemperature;
        private bool _isAlarmTechTemp;
        private bool _isReceivingWriting;

        /// <summary>
        /// Each unit has its own limit pair. Nothing in this class chooses between the pairs or
        /// clamps SettingTemperature to them.
        /// </summary>
        private Int16 _temperatureMinCentigrade; // 设定温度最低摄氏温度
        private Int16 _temperatureMaxCentigrade; // 设定温度最高摄氏温度
        private Int16 _temperatureMinFahrenheit; // 设定温度最低华氏温度
        private Int16 _temperatureMaxFahrenheit; // 设定温度最高华氏温度

        private byte _alarmTemperatureMinCentigrade; // 温度报警偏移量最低摄氏温度
        private byte _alarmTemperatureMaxCentigrade; // 温度报警偏移量最高摄氏温度
        private byte _alarmTemperatureMinFahrenheit; // 温度报警偏移量最低华氏温度
        private byte _alarmTemperatureMaxFahrenheit; // 温度报警偏移量最高华氏温度

        #endregion

        #region Constructors
        public Soldering()
        {
            // Every status bit starts cleared, matching PowerOn and NotHibernate both being false.
            _statusByte0 = 0x00;
            _statusByte1 = 0x00;
            _statusByte2 = 0x00;
            _statusByte3 = 0x00;
        }

        #endregion

        #region Public Properties
        /// <summary>
        /// 电烙铁状态字节 0
        /// 读保持寄存器 寄存器地址：4001，第一个字节的第一个二进制位，
        /// 何时需要舍弃最低位转换，由视图逻辑控制。
        /// </summary>
        public byte StatusByte0
        {
            get { return _statusByte0; }
            set { _statusByte0 = value; }
        }

        /// <summary>
        /// 状态字节 1
        /// </summary>
        public byte StatusByte1
        {
            get { return _statusByte1; }
            set { _statusByte1 = value; }
        }

        /// <summary>
        /// 状态字节 2
        /// </summary>
        public byte StatusByte2
        {
            get
            {
                return _statusByte2;
            }
            set
            {
                // Writing the whole byte leaves the PowerOn and NotHibernate fields as they were;
                // they only follow the byte in the other direction.
                _statusByte2 = value;
            }
        }

        /// <summary>
        /// 状态字节 3
        /// </summary>
        public byte StatusByte3
        {
            get { return _statusByte3; }
            set { _statusByte3 = value; }
        }

        /// <summary>
        /// 是否华氏温度
        /// </summary>
        public virtual bool IsFahrenheit
        {
            // Only stores the flag. No stored temperature or limit is converted, so values set
            // before a unit change keep their numbers.
            get { return _isFahrenheit; }
            set
            {
                _isFahrenheit = value;
                OnPropertyChanged("IsFahrenheit");
            }
        }
        /// <summary>
        /// Assigning PowerOn both stores the flag and rewrites bit 0 of _statusByte2, so a later
        /// StatusByte2 read already reflects it; the reverse does not hold.
        /// </summary>
        public bool PowerOn
        {
            get { return _powerOn; }
            set
            {
                _powerOn = value;
                if (_powerOn)
                {
                    // OR with 0x01 sets bit 0 and leaves the rest; for example, 0x06 becomes 0x07.
                    _statusByte2 |= 0x01;
                }
                else
                {
                    // AND with 0xFE (binary 11111110) clears only bit 0; 0x07 becomes 0x06.
                    _statusByte2 &= 0xFE;
                }
                OnPropertyChanged("PowerOn");

            }
        }
        /// <summary>
        /// 臨時使用此屬性覆蓋原值，計算校驗碼後，將指令寫入端口。
        /// </summary>
        public byte Get_StatusByte2_PowerOn(bool value)
        {
            // Works on a local copy, so _statusByte2 and PowerOn stay as they are. With the stored
            // byte 0x02 and value true, it returns 0x03.
            var statusByte2 = _statusByte2;
            if (value)
            {
                statusByte2 |= 0x01;
            }
            else
            {
                statusByte2 &= 0xFE;
            }
            return statusByte2;
        }

        /// <summary>
        /// Reads bit 0 of the byte passed in, independent of the object's own state. BitArray
        /// indexes a byte from its least significant bit, so 0x01 gives true and 0xFE gives false.
        /// </summary>
        public bool StatusByte2_Parse_PowerOn(byte statusByte2)
        {
            // The byte is wrapped in a one-element array because BitArray takes a byte array,
            // which gives exactly 8 bits.
            Byte[] data = new Byte[] { statusByte2 };
            var bitArray = new BitArray(data);
            return bitArray[0];
        }
        /// <summary>
        /// Mirrors PowerOn on bit 1 of the same status byte. The two setters touch different bits,
        /// so they can be assigned in either order.
        /// </summary>
        public bool NotHibernate
        {
            get { return _notHibernate; }
            set
            {
                _notHibernate = value;
                if (_notHibernate)
                {
                    // Bit 1 (0x02) carries NotHibernate: setting it turns 0x01 into 0x03, and AND
                    // with 0xFD clears it again.
                    _statusByte2 |= 0x02;
                }
                else
                {
                    _statusByte2 &= 0xFD;
                }
                OnPropertyChanged("NotHibernate");
            }
        }
        public byte Get_StatusByte2_NotHibernate(bool value)
        {
            // Same copy-only approach as Get_StatusByte2_PowerOn, for bit 1: a stored 0x03 with
            // value false returns 0x01.
            var statusByte2 = _statusByte2;
            if (value)
            {
                statusByte2 |= 0x02;
            }
            else
            {
                statusByte2 &= 0xFD;
            }
            return statusByte2;
        }

        public bool StatusByte2_Parse_NotHibernate(byte statusByte2)
        {
            Byte[] data = new Byte[] { statusByte2 };
            var bitArray = new BitArray(data);
            // Index 1 is the second-lowest bit, so 0x02 or 0x03 give true and 0x01 gives false.
            return bitArray[1];
        }
        public SolderingWorkStatusDetail SolderingWorkStatusDetail
        {
            get { return _solderingWorkStatusDetail; }
            set
            {
                _solderingWorkStatusDetail = value;
                OnPropertyChanged("SolderingWorkStatusDetail");
            }
        }
        public Int16 CurrentTemperature
        {
            get { return _currentTemperature; }
            set
            {
                // Setters here store any value without range checks and raise PropertyChanged on
                // every assignment.
                _currentTemperature = value;
                OnPropertyChanged("CurrentTemperature");
            }
        }
        public Int16 SettingTemperature
        {
            get { return _settingTemperature; }
            set
            {
                _settingTemperature = value;
                OnPropertyChanged("SettingTemperature");
            }
        }

        /// <summary>
        /// 烙铁登录密码
        /// </summary>
        public int Password
        {
            get { return _password; }
            set
            {
                _password = value;
                OnPropertyChanged("Password");
            }
        }

        /// <summary>
        /// 高温报警：比设定温度高出的值
        /// </summary>
        public byte UpAlarmTemperature
        {
            get { return _upAlarmTemperature; }
            set
            {
                _upAlarmTemperature = value;
                OnPropertyChanged("UpAlarmTemperature");
            }
        }

        /// <summary>
        /// 低温报警：比设定温度低出的值
        /// </summary>
        public byte DownAlarmTemperature
        {
            get { return _downAlarmTemperature; }
            set
            {
                _downAlarmTemperature = value;
                OnPropertyChanged("DownAlarmTemperature");
            }
        }

        /// <summary>
        /// 自动休眠时间单位
        /// </summary>
        public TimeUnitLevel AutoHibernateTimeUnit
        {
            get { return _autoHibernateTimeUnit; }
            set
            {
                _autoHibernateTimeUnit = value;
                OnPropertyChanged("AutoHibernateTimeUnit");
            }
        }
        /// <summary>
        /// Raw byte counts from 0 to 255; this class does not combine them with
        /// AutoHibernateTimeUnit.
        /// </summary>
        public byte HibernateTime
        {
            get { return _hibernateTime; }
            set
            {
                _hibernateTime = value;
                OnPropertyChanged("HibernateTime");
            }
        }
        public byte ShutdownTime
        {
            get { return _shutdownTime; }
            set
            {
                _shutdownTime = value;
                OnPropertyChanged("ShutdownTime");
            }
        }
        public byte TempCalibrationStatus
        {
            get { return _tempCalibrationStatus; }
            set
            {
                _tempCalibrationStatus = value;
                OnPropertyChanged("TempCalibrationStatus");
            }
        }
        /// <summary>
        /// Stored as assigned; no calibration is applied to CurrentTemperature here.
        /// </summary>
        public Int16 TempCalibration
        {
            get { return _tempCalibration; }
            set
            {
                _tempCalibration = value;
                OnPropertyChanged("TempCalibration");
            }
        }
        public Int16 TechTemperature
        {
            get { return _techTemperature; }
            set
            {
                _techTemperature = value;
                OnPropertyChanged("TechTemperature");
            }
        }
        public bool IsAlarmTechTemp
        {
            get { return _isAlarmTechTemp; }
            set
            {
                _isAlarmTechTemp = value;
                OnPropertyChanged("IsAlarmTechTemp");
            }
        }
        public bool IsReceivingWriting
        {
            get { return _isReceivingWriting; }
            set
            {
                _isReceivingWriting = value;
                OnPropertyChanged("IsReceivingWriting");
            }
        }

        #region 设置 T 属性
        #region 设定温度
        /// <summary>
        /// 设定温度最低摄氏温度
        /// </summary>
        public Int16 TemperatureMinCentigrade
        {
            get { return _temperatureMinCentigrade; }
            set
            {
                _temperatureMinCentigrade = value;
                OnPropertyChanged("TemperatureMinCentigrade");
            }
        }

        /// <summary>
        /// 设定温度最高摄氏温度
        /// </summary>
        public Int16 TemperatureMaxCentigrade
        {
            get { return _temperatureMaxCentigrade; }
            set
            {
                _temperatureMaxCentigrade = value;
                OnPropertyChanged("TemperatureMaxCentigrade");
            }
        }

        /// <summary>
        /// 设定温度最低华氏温度
        /// </summary>
        public Int16 TemperatureMinFahrenheit
        {
            get { return _temperatureMinFahrenheit; }
            set
            {
                _temperatureMinFahrenheit = value;
                OnPropertyChanged("TemperatureMinFahrenheit");
            }
        }

        /// <summary>
        /// 设定温度最高华氏温度
        /// </summary>
        public Int16 TemperatureMaxFahrenheit
        {
            get { return _temperatureMaxFahrenheit; }
            set
            {
                _temperatureMaxFahrenheit = value;
                OnPropertyChanged("TemperatureMaxFahrenheit");
            }
        }

        #endregion

        #region 报警温度
        /// <summary>
        /// 温度报警偏移量最低摄氏温度
        /// </summary>
        public byte AlarmTemperatureMinCentigrade
        {
            // Byte limits for the alarm offsets, one pair per unit; nothing here checks
            // UpAlarmTemperature or DownAlarmTemperature against them.
            get { return _alarmTemperatureMinCentigrade; }
            set
            {
                _alarmTemperatureMinCentigrade = value;
                OnPropertyChanged("AlarmTemperatureMinCentigrade");
            }
        }

        /// <summary>
        /// 温度报警偏移量最高摄氏温度
        /// </summary>
        public byte AlarmTemperatureMaxCentigrade
        {
            get { return _alarmTemperatureMaxCentigrade; }
            set
            {
                _alarmTemperatureMaxCentigrade = value;
                OnPropertyChanged("AlarmTemperatureMaxCentigrade");
            }
        }

        /// <summary>
        /// 温度报警偏移量最低华氏温度
        /// </summary>
        public byte AlarmTemperatureMinFahrenheit
        {
            get { return _alarmTemperatureMinFahrenheit; }
            set
            {
                _alarmTemperatureMinFahrenheit = value;
                OnPropertyChanged("AlarmTemperatureMinFahrenheit");
            }
        }

        /// <summary>
        /// 温度报警偏移量最高华氏温度
        /// </summary>
        public byte AlarmTemperatureMaxFahrenheit
        {
            get { return _alarmTemperatureMaxFahrenheit; }
            set
            {
                _alarmTemperatureMaxFahrenheit = value;
                OnPropertyChanged("AlarmTemperatureMaxFahrenheit");
            }
        }
        #endregion

        #endregion

        #endregion

        #region Public Methods
        /// <summary>
        /// Uses only the argument, not IsFahrenheit, so a caller can label either unit: true gives
        /// "℉", false gives "℃".
        /// </summary>
        public string GetTemperatureUnitString(bool isFahrenheit)
        {
            if (isFahrenheit)
            {
                return "℉";
            }
            else
            {
                return "℃";
            }
        }

        /// <summary>
        /// The base versions have empty bodies, so calling any Update_ method on a plain Soldering
        /// leaves every property unchanged.
        /// </summary>
        public virtual void Update_SerialNumber(byte[] data)
        {

        }

        public virtual void Update_AllBytes(byte[] data)
        {

        }
        /// <summary>
        /// Soldering378C overrides this one, also with an empty body.
        /// </summary>
        public virtual void Update_ForDataGrid(byte[] data)
        {

        }
        #endregion
    }
}
