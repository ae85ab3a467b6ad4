/*
 * Exposes the record-temp settings (stop flag, directory choice, directory path, Y-axis bounds and
 * a start and end time in seconds) as typed properties over Properties.Settings.Default. Each
 * getter reads the stored value directly. Each setter writes the value and calls Save at once, so
 * every single assignment is persisted without a separate save step.
 */
namespace QuickStore.GlobalSettings
{
    public class QuickGlobalSettingRecordTemp
    {
        public bool IsStopRecording
        {
            get { return Properties.Settings.Default.RecordTempIsStopRecording; }
            set
            {
                Properties.Settings.Default.RecordTempIsStopRecording = value;
                // Because Save runs inside every setter, assigning several properties in a row
                // rewrites the settings store once per assignment.
                Properties.Settings.Default.Save();
            }
        }

        public bool IsUseDefaultDirectory
        {
            // The backing setting is spelled RecordTempIsUseDafaultDirectory, so renaming either
            // side must keep this pairing.
            get { return Properties.Settings.Default.RecordTempIsUseDafaultDirectory; }
            set
            {
                Properties.Settings.Default.RecordTempIsUseDafaultDirectory = value;
                Properties.Settings.Default.Save();
            }
        }

        public string RecordTempDirectory
        {
            get { return Properties.Settings.Default.RecordTempDirectory; }
            set
            {
                Properties.Settings.Default.RecordTempDirectory = value;
                Properties.Settings.Default.Save();
            }
        }

        public int RecordTempAxisYMinimum
        {
            get { return Properties.Settings.Default.RecordTempAxisYMinimum; }
            set
            {
                Properties.Settings.Default.RecordTempAxisYMinimum = value;
                Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Nothing here ties this value to RecordTempAxisYMinimum, so callers have to keep the
        /// minimum below the maximum themselves.
        /// </summary>
        public int RecordTempAxisYMaximum
        {
            get { return Properties.Settings.Default.RecordTempAxisYMaximum; }
            set
            {
                Properties.Settings.Default.RecordTempAxisYMaximum = value;
                Properties.Settings.Default.Save();
            }
        }

        public double StartTimeSeconds
        {
            get { return Properties.Settings.Default.StartTimeSeconds; }
            set
            {
                Properties.Settings.Default.StartTimeSeconds = value;
                Properties.Settings.Default.Save();
            }
        }

        public double EndTimeSeconds
        {
            get { return Properties.Settings.Default.EndTimeSeconds; }
            set
            {
                Properties.Settings.Default.EndTimeSeconds = value;
                Properties.Settings.Default.Save();
            }
        }
    }
}
