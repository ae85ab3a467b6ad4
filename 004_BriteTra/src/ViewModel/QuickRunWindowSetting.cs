/*
 * Holds the run window's data grid display options for binding. Load copies both flags from the
 * shared QuickGlobalSettingRunWindow object, and each setter writes its value straight back to
 * that object before raising PropertyChanged.
 */
using System.ComponentModel;
using System.IO.Ports;
using QuickStore.GlobalSettings;

namespace BriteTra.ViewModel
{
    /// <summary>
    /// 主运行界面参数设置
    /// </summary>
    public class QuickRunWindowSetting : INotifyPropertyChanged
    {
        public QuickRunWindowSetting(QuickGlobalSettingRunWindow quickGlobalSettingRunWindow)
        {
            _quickGlobalSettingRunWindow = quickGlobalSettingRunWindow;
        }
        /// <summary>
        /// Assigns the backing fields directly, so no PropertyChanged is raised and bound views are
        /// not told about the loaded values.
        /// </summary>
        public void Load()
        {
            _isShowRowDetails = _quickGlobalSettingRunWindow.DataGridIsShowRowDetail;
            _isShowChannel = _quickGlobalSettingRunWindow.DataGridIsShowChannel;
        }
        #region 实现INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        #region 属性

        private bool _isShowRowDetails;
        public bool IsShowRowDetails
        {
            get { return _isShowRowDetails; }
            // Raises PropertyChanged on every assignment, even when the value is unchanged. The
            // global setting is updated at the same moment, so there is no separate save step.
            set
            {
                _isShowRowDetails = value;
                _quickGlobalSettingRunWindow.DataGridIsShowRowDetail = value;
                OnPropertyChanged("IsShowRowDetails");
            }
        }
        private bool _isShowChannel;
        public bool IsShowChannel
        {
            get { return _isShowChannel; }
            set
            {
                _isShowChannel = value;
                _quickGlobalSettingRunWindow.DataGridIsShowChannel = value;
                OnPropertyChanged("IsShowChannel");
            }
        }
        private readonly QuickGlobalSettingRunWindow _quickGlobalSettingRunWindow;
        
        #endregion
    }
}
