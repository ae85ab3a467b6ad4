/*
 * Persists two data-grid display flags for the run window through Properties.Settings.Default.
 * Each setter stores its value and calls Save immediately, so a change is kept across restarts
 * without another save call.
 */
namespace QuickStore.GlobalSettings
{
    public class QuickGlobalSettingRunWindow
    {
        public bool DataGridIsShowRowDetail
        {
            get { return Properties.Settings.Default.DataGridIsShowRowDetail; }
            set
            {
                Properties.Settings.Default.DataGridIsShowRowDetail = value;
                Properties.Settings.Default.Save();
            }
        }

        public bool DataGridIsShowChannel
        {
            get { return Properties.Settings.Default.DataGridIsShowChannel; }
            set
            {
                Properties.Settings.Default.DataGridIsShowChannel = value;
                Properties.Settings.Default.Save();
            }
        }
    }
}
