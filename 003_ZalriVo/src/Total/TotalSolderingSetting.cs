/*
 * Holds one shared set of station settings and display choices for a group of stations, identified
 * by a setting id, a category id and a product name. Every property stores into its own field
 * through BindableBase.SetProperty, and no property checks or converts its value against another.
 * The default limits equal the 100–480 °C range that SolderingTs assigns to TS2200 and TS2300. The
 * IsShow flags all start false.
 */
using System;

namespace ZalriVo.Total
{
    /// <summary>
    /// Marked serializable so an instance can be written and read back with the .NET serializers;
    /// all of its state lives in the private fields below.
    /// </summary>
    [Serializable]
    public class TotalSolderingSetting : BindableBase
    {
        private int _totalSolderingSettingId;
        private string _productName;
        private int _productNumber;
        private int _categoryId;

        /// <summary>
        /// The defaults 100–480 °C and 212–896 °F are the same range in both units, by F = C × 9/5
        /// + 32 (100 → 212, 480 → 896).
        /// </summary>
        private Int16 _temperatureMinCentigrade = 100;
        private Int16 _temperatureMaxCentigrade = 480;
        private Int16 _temperatureMinFahrenheit = 212;
        private Int16 _temperatureMaxFahrenheit = 896;

        /// <summary>
        /// Alarm limits are bytes, so at most 255. The Fahrenheit bounds are exactly twice the
        /// Celsius ones (2 → 4, 99 → 198), not the 9/5 + 32 conversion used for the temperature
        /// range.
        /// </summary>
        private byte _alarmTemperatureMinCentigrade = 2;
        private byte _alarmTemperatureMaxCentigrade = 99;
        private byte _alarmTemperatureMinFahrenheit = 4;
        private byte _alarmTemperatureMaxFahrenheit = 198;

        private bool _isFahrenheit;
        /// <summary>
        /// Same widths as the frame fields SolderingTs decodes: signed 16-bit temperatures, a
        /// 32-bit password and one byte per alarm limit.
        /// </summary>
        private Int16 _settingTemperature;
        private Int32 _password;
        private byte _upAlarmTemperature;
        private byte _downAlarmTemperature;
        private Int16 _ch1Temperature;
        private Int16 _ch2Temperature;
        private Int16 _ch3Temperature;

        private Int16 _techTemperature;
        /// <summary>
        /// The same enum that SolderingTs sets when it splits the hibernate byte into a unit and a
        /// count; _hibernateTime holds the count.
        /// </summary>
        private Soldering.TimeUnitLevel _autoHibernateTimeUnit;
        private byte _hibernateTime;
        private byte _shutdownTime;
       
        /// <summary>
        /// Display switches for the group. Neither constructor sets them, so all start false until
        /// something assigns them.
        /// </summary>
        private bool _isShowPowerStatusCheck;
        private bool _isShowAutoshutdownEnableCheck;
        private bool _isShowAutoshutdownTimeCheck;
        private bool _isShowHibernateEnableCheck;
        private bool _isShowHibernateStatusCheck;
        private bool _isShowHibernateTimeCheck;
        private bool _isShowESDCheck;
        private bool _isShowSettingTemperatueCheck;
        private bool _isShowTechTemperatueCheck;
        private bool _isShowCH1TemperatueCheck;
        private bool _isShowCH2TemperatueCheck;
        private bool _isShowCH3TemperatueCheck;
        private bool _isShowUpAlarmTemperatueCheck;
        private bool _isShowDownAlarmTemperatueCheck;

        /// <summary>
        /// Sets only the id, category and name. ProductNumber stays 0 and every other property
        /// keeps its field default, so the limits start at 100–480 °C and the alarm bounds at 2–99.
        /// </summary>
        public TotalSolderingSetting(int totalSolderingSettingId, int categoryId, string productName)
        {
            this._totalSolderingSettingId = totalSolderingSettingId;
            this._categoryId = categoryId;
            this._productName = productName;
        }

        /// <summary>
        /// Leaves every field at its initializer. This gives the same limits as the other
        /// constructor, but with an id and category of 0 and a null product name.
        /// </summary>
        public TotalSolderingSetting()
        { }

        public int TotalSolderingSettingId
        {
            get { return this._totalSolderingSettingId; }
            set { SetProperty(ref this._totalSolderingSettingId, value); }
        }

        public String ProductName
        {
            get { return this._productName; }
            set { SetProperty(ref this._productName, value); }
        }

        /// <summary>
        /// Neither constructor sets this; it stays 0, the same number SolderingTs gives an
        /// unrecognized model, until assigned.
        /// </summary>
        public int ProductNumber
        {
            get { return this._productNumber; }
            set { SetProperty(ref this._productNumber, value); }
        }

        public int CategoryId
        {
            get { return this._categoryId; }
            set { SetProperty(ref this._categoryId, value); }
        }

        /// <summary>
        /// Only a stored flag: switching it converts neither SettingTemperature nor the channel
        /// temperatures. The limits for both units are kept side by side.
        /// </summary>
        public bool IsFahrenheit
        {
            get { return this._isFahrenheit; }
            set { SetProperty(ref this._isFahrenheit, value); }
        }

        public Int16 SettingTemperature
        {
            get { return this._settingTemperature; }
            set { SetProperty(ref this._settingTemperature, value); }
        }

        public Int32 Password
        {
            get { return this._password; }
            set { SetProperty(ref this._password, value); }
        }

        public byte UpAlarmTemperature
        {
            get { return this._upAlarmTemperature; }
            set { SetProperty(ref this._upAlarmTemperature, value); }
        }

        public byte DownAlarmTemperature
        {
            get { return this._downAlarmTemperature; }
            set { SetProperty(ref this._downAlarmTemperature, value); }
        }

        public Int16 CH1Temperature
        {
            get { return this._ch1Temperature; }
            set { SetProperty(ref this._ch1Temperature, value); }
        }

        public Int16 CH2Temperature
        {
            get { return this._ch2Temperature; }
            set { SetProperty(ref this._ch2Temperature, value); }
        }

        public Int16 CH3Temperature
        {
            get { return this._ch3Temperature; }
            set { SetProperty(ref this._ch3Temperature, value); }
        }

        public Int16 TechTemperature
        {
            get { return this._techTemperature; }
            set { SetProperty(ref this._techTemperature, value); }
        }

        /// <summary>
        /// Each bound is set on its own, so keeping the minimum at or below the maximum is up to
        /// the caller.
        /// </summary>
        public Int16 TemperatureMinCentigrade
        {
            get { return this._temperatureMinCentigrade; }
            set { SetProperty(ref this._temperatureMinCentigrade, value); }
        }

        public Int16 TemperatureMaxCentigrade
        {
            get { return this._temperatureMaxCentigrade; }
            set { SetProperty(ref this._temperatureMaxCentigrade, value); }
        }

        public Int16 TemperatureMinFahrenheit
        {
            get { return this._temperatureMinFahrenheit; }
            set { SetProperty(ref this._temperatureMinFahrenheit, value); }
        }

        public Int16 TemperatureMaxFahrenheit
        {
            get { return this._temperatureMaxFahrenheit; }
            set { SetProperty(ref this._temperatureMaxFahrenheit, value); }
        }

        public byte AlarmTemperatureMinCentigrade
        {
            get { return this._alarmTemperatureMinCentigrade; }
            set { SetProperty(ref this._alarmTemperatureMinCentigrade, value); }
        }

        public byte AlarmTemperatureMaxCentigrade
        {
            get { return this._alarmTemperatureMaxCentigrade; }
            set { SetProperty(ref this._alarmTemperatureMaxCentigrade, value); }
        }

        public byte AlarmTemperatureMinFahrenheit
        {
            get { return this._alarmTemperatureMinFahrenheit; }
            set { SetProperty(ref this._alarmTemperatureMinFahrenheit, value); }
        }

        public byte AlarmTemperatureMaxFahrenheit
        {
            get { return this._alarmTemperatureMaxFahrenheit; }
            set { SetProperty(ref this._alarmTemperatureMaxFahrenheit, value); }
        }

        public Soldering.TimeUnitLevel AutoHibernateTimeUnit
        {
            get { return this._autoHibernateTimeUnit; }
            set { SetProperty(ref this._autoHibernateTimeUnit, value); }
        }

        /// <summary>
        /// A count in the unit given by AutoHibernateTimeUnit; as a byte it ranges 0–255.
        /// </summary>
        public byte HibernateTime
        {
            get { return this._hibernateTime; }
            set { SetProperty(ref this._hibernateTime, value); }
        }

        public byte ShutdownTime
        {
            get { return this._shutdownTime; }
            set { SetProperty(ref this._shutdownTime, value); }
        }

        public bool IsShowPowerStatusCheck
        {
            get { return this._isShowPowerStatusCheck; }
            set { SetProperty(ref this._isShowPowerStatusCheck, value); }
        }

        public bool IsShowAutoshutdownEnableCheck
        {
            get { return this._isShowAutoshutdownEnableCheck; }
            set { SetProperty(ref this._isShowAutoshutdownEnableCheck, value); }
        }

        public bool IsShowAutoshutdownTimeCheck
        {
            get { return this._isShowAutoshutdownTimeCheck; }
            set { SetProperty(ref this._isShowAutoshutdownTimeCheck, value); }
        }

        public bool IsShowHibernateEnableCheck
        {
            get { return this._isShowHibernateEnableCheck; }
            set { SetProperty(ref this._isShowHibernateEnableCheck, value); }
        }

        public bool IsShowHibernateStatusCheck
        {
            get { return this._isShowHibernateStatusCheck; }
            set { SetProperty(ref this._isShowHibernateStatusCheck, value); }
        }

        public bool IsShowHibernateTimeCheck
        {
            get { return this._isShowHibernateTimeCheck; } 
            set { SetProperty(ref this._isShowHibernateTimeCheck, value); }
        }

        public bool IsShowESDCheck
        {
            get { return this._isShowESDCheck; }
            set { SetProperty(ref this._isShowESDCheck, value); }
        }

        public bool IsShowSettingTemperatueCheck
        {
            get { return this._isShowSettingTemperatueCheck; }
            set { SetProperty(ref this._isShowSettingTemperatueCheck, value); }
        }

        public bool IsShowTechTemperatueCheck
        {
            get { return this._isShowTechTemperatueCheck; }
            set { SetProperty(ref this._isShowTechTemperatueCheck, value); }
        }

        public bool IsShowCH1TemperatueCheck
        {
            get { return this._isShowCH1TemperatueCheck; }
            set { SetProperty(ref this._isShowCH1TemperatueCheck, value); }
        }

        public bool IsShowCH2TemperatueCheck
        {
            get { return this._isShowCH2TemperatueCheck; }
            set { SetProperty(ref this._isShowCH2TemperatueCheck, value); }
        }

        public bool IsShowCH3TemperatueCheck
        {
            get { return this._isShowCH3TemperatueCheck; }
            set { SetProperty(ref this._isShowCH3TemperatueCheck, value); }
        }

        public bool IsShowUpAlarmTemperatueCheck
        {
            get { return this._isShowUpAlarmTemperatueCheck; }
            set { SetProperty(ref this._isShowUpAlarmTemperatueCheck, value); }
        }

        public bool IsShowDownAlarmTemperatueCheck
        {
            get { return this._isShowDownAlarmTemperatueCheck; }
            set { SetProperty(ref this._isShowDownAlarmTemperatueCheck, value); }
        }
    }
}
