/*
 * Flat settings record. Only IsLoginOKQuit raises change notification through
 * BindableBase.SetProperty; every other property is a plain auto-property, so a view bound to one
 * of those sees no update when code changes it.
 */
namespace ZalriVo
{
    public class ProjectOption : BindableBase
    {
        public int ProjectOptionId { get; set; }
        public string PortName { get; set; }
        public int PortBaudRate { get; set; }
        public bool NeedRefreshIsInUse { get; set; }
        /// <summary>
        /// A plain int with no navigation property, so any link to a UserLogin row exists by value
        /// only.
        /// </summary>
        public int UserLoginId { get; set; }
        private bool _isLoginOKQuit;
        public bool IsLoginOKQuit 
        { 
            get { return _isLoginOKQuit; }
            set { SetProperty(ref _isLoginOKQuit, value, "IsLoginOKQuit"); }
        }
        /// <summary>
        /// The IsDataGridShow flags and the two IsShow window flags are plain bools that stay false
        /// until set.
        /// </summary>
        public bool IsDataGridShowCategoryName { get; set; }
        public bool IsDataGridShowProductName { get; set; }
        public bool IsDataGridShowDescription { get; set; }
        public bool IsDataGridShowSlaveAddress { get; set; }
        public bool IsDataGridShowWorkStatus { get; set; }
        public bool IsDataGridShowCurrentTemperature { get; set; }
        public bool IsDataGridShowIsFahrenheit { get; set; }
        public bool IsDataGridShowSettingTemperature { get; set; }
        public bool IsDataGridShowUpAlarmTemperature { get; set; }
        public bool IsDataGridShowDownAlarmTemperature { get; set; }
        public bool IsDataGridShowChannelUnit { get; set; }
        public bool IsDataGridShowSingleSolderingOptions { get; set; }
        public bool IsDataGridShowSingleHistoryChart { get; set; }
        public bool IsDataGridShowSingleRealChart { get; set; }
        public bool IsShowSolderingPasswordWindow { get; set; }
        public bool IsShowSolderingTemperatureCalibrationWindow { get; set; }
    }
}
