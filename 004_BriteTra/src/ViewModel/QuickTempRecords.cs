/*
 * Keeps the temperature-recording settings for a set of soldering stations and the folders that
 * each day's records are written to. Load copies the stored settings into fields, resolves the
 * base directory, creates one TemperatureRecord per station and then calls ChangeDayFolder for the
 * current time. ChangeDayFolder builds and creates a day folder and a matching output folder under
 * that base directory, then points every record at them. SaveToSetting writes the fields back to
 * the settings object and re-runs the day-folder step. Property setters raise PropertyChanged so a
 * bound view sees edits.
 */
using ZalriVo.Soldering;
using QuickStore;
using QuickStore.GlobalSettings;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;

namespace BriteTra.ViewModel
{
    public class QuickTempRecords : INotifyPropertyChanged
    {
        private bool _isStopRecording;
        private bool _isUseDefaultDirectory;
        /// <summary>
        /// Set by Load to the HistoryTemp folder next to the executing assembly; it is used as the
        /// base only when _isUseDefaultDirectory is true.
        /// </summary>
        private string _defaultDirectory;
        private string _selectDirectory;
        /// <summary>
        /// Base for every day-folder path; it stays null until Load runs, so the folder methods
        /// need Load to be called first.
        /// </summary>
        private string _currentDirectory;
        private string _dayFolder;
        private string _dayOutputFolder;
        private DateTime _dateTime;
        private int _recordTempAxisYMinimum;
        private int _recordTempAxisYMaximum;
        private double _startTimeSeconds;
        private double _endTimeSeconds;
        /// <summary>
        /// Reset to false on every Load and never written back by SaveToSetting, so the unit choice
        /// lasts only for this instance.
        /// </summary>
        private bool _isFahrenheit;
        /// <summary>
        /// One record per station, keyed by the station object itself and built from its
        /// SlaveAddress.
        /// </summary>
        private Dictionary<SolderingTs, TemperatureRecord> _temperatureRecords;

        QuickSolderings _quickSolderings;
        QuickGlobalSettingRecordTemp _quickGlobalSettingRecordTemp;

        /// <summary>
        /// Only stores the two dependencies; nothing is read from them until Load.
        /// </summary>
        public QuickTempRecords(QuickSolderings quickSolderings, QuickGlobalSettingRecordTemp quickGlobalSettingRecordTemp)
        {
            this._quickSolderings = quickSolderings;
            this._quickGlobalSettingRecordTemp = quickGlobalSettingRecordTemp;
        }

        public void Load()
        {
            // The settings are copied into the backing fields rather than through the properties,
            // so no PropertyChanged is raised during loading.
            _isStopRecording = _quickGlobalSettingRecordTemp.IsStopRecording;
            _isUseDefaultDirectory = _quickGlobalSettingRecordTemp.IsUseDefaultDirectory;
            _selectDirectory = _quickGlobalSettingRecordTemp.RecordTempDirectory;
            _recordTempAxisYMinimum = _quickGlobalSettingRecordTemp.RecordTempAxisYMinimum;
            _recordTempAxisYMaximum = _quickGlobalSettingRecordTemp.RecordTempAxisYMaximum;
            _startTimeSeconds = _quickGlobalSettingRecordTemp.StartTimeSeconds;
            _endTimeSeconds = _quickGlobalSettingRecordTemp.EndTimeSeconds;
            _isFahrenheit = false;

            string appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            _defaultDirectory = Path.Combine(appPath, $"HistoryTemp");

            // The base directory is chosen once here; SaveToSetting does not repeat this choice,
            // so toggling IsUseDefaultDirectory changes CurrentDirectory only on the next Load.
            if (_isUseDefaultDirectory)
            {
                _currentDirectory = _defaultDirectory;
            }
            else
            {
                _currentDirectory = _selectDirectory;
            }

            // Adding a station that appears twice in Solderings would throw from Dictionary.Add,
            // because each key may occur only once.
            _temperatureRecords = new Dictionary<SolderingTs, TemperatureRecord>();
            foreach (SolderingTs soldering in _quickSolderings.Solderings)
            {
                TemperatureRecords.Add(soldering, new TemperatureRecord(soldering.SlaveAddress));
            }
            // The day folders are resolved for the moment of loading, after the records exist so
            // ChangeDayFolder can reach every one of them.
            _dateTime = DateTime.Now;
            ChangeDayFolder(ref _dateTime);

        }

        /// <summary>
        /// Persists every setting except IsFahrenheit and DefaultDirectory, then resolves the day
        /// folders again for the current time against the unchanged CurrentDirectory.
        /// </summary>
        public void SaveToSetting()
        {
            _quickGlobalSettingRecordTemp.IsStopRecording = _isStopRecording;
            _quickGlobalSettingRecordTemp.IsUseDefaultDirectory = _isUseDefaultDirectory;
            _quickGlobalSettingRecordTemp.RecordTempDirectory = _selectDirectory;
            _quickGlobalSettingRecordTemp.RecordTempAxisYMinimum = _recordTempAxisYMinimum;
            _quickGlobalSettingRecordTemp.RecordTempAxisYMaximum = _recordTempAxisYMaximum;
            _quickGlobalSettingRecordTemp.StartTimeSeconds = _startTimeSeconds;
            _quickGlobalSettingRecordTemp.EndTimeSeconds = _endTimeSeconds;
            _dateTime = DateTime.Now;
            ChangeDayFolder(ref _dateTime);
        }

        /// <summary>
        /// Year and month digits are joined with no separator or padding, and the result ends with
        /// a backslash. For Year 2024, Month 3 and Day 7 the path is CurrentDirectory\20243\7\. The
        /// ref date is only read.
        /// </summary>
        public string GetDayFolder(ref DateTime showDate)
        {
            string top = CurrentDirectory + "\\";
            string year = $"{showDate.Year}";
            string month = $"{showDate.Month}";
            string middle = top + year + month;
            string middles = middle + $"\\";
            string day = $"{showDate.Day}";
            string path = middles + day;
            string end = path + $"\\";
            return end;
        }

        /// <summary>
        /// Same layout as GetDayFolder but with _Output added to the day segment, so the output
        /// folder sits beside the day folder. The same inputs give
        /// CurrentDirectory\20243\7_Output\.
        /// </summary>
        public string GetDayOutputFolder(ref DateTime showDate)
        {
            string top = CurrentDirectory + "\\";
            string year = $"{showDate.Year}";
            string month = $"{showDate.Month}";
            string middle = top + year + month;
            string middles = middle + $"\\";
            string day = $"{showDate.Day}";
            string path = middles + day + "_Output";
            string end = path + $"\\";
            return end;
        }

        /// <summary>
        /// Creates both folders if they are missing; Directory.CreateDirectory also makes the
        /// year-month parent. The folders must exist before the records receive their names. The
        /// fields are set directly, so DayFolder and DayOutputFolder raise no PropertyChanged here.
        /// </summary>
        public void ChangeDayFolder(ref DateTime showDate)
        {
            _dayFolder = GetDayFolder(ref showDate);
            if (!Directory.Exists(_dayFolder))
            {
                Directory.CreateDirectory(_dayFolder);
            }
            _dayOutputFolder = GetDayOutputFolder(ref showDate);
            if (!Directory.Exists(_dayOutputFolder))
            {
                Directory.CreateDirectory(_dayOutputFolder);
            }
            // Each record is given both folder paths and then its per-second record is
            // reinitialised, so a day change resets every station together.
            foreach (TemperatureRecord temperatureRecord in TemperatureRecords.Values)
            {
                temperatureRecord.SetDayFileName(_dayFolder);
                temperatureRecord.SetDayOutputFileName(_dayOutputFolder);
                temperatureRecord.InitializeRam_SecondRecord();
            }
        }

        /// <summary>
        /// Reports through isExists whether the day folder for showDate exists, and returns its
        /// path either way. Unlike ChangeDayFolder it creates nothing, and it does not check the
        /// _Output folder.
        /// </summary>
        public string CheckDirectoryExists(
            ref DateTime showDate,
            ref bool isExists)
        {
            string folder = GetDayFolder(ref showDate);
            if (!Directory.Exists(folder))
            {
                isExists = false;
            }
            else
            {
                isExists = true;
            }
            return folder;
        }
        

        #region Property

        public bool IsStopRecording
        {
            get { return _isStopRecording; }
            set
            {
                _isStopRecording = value;
                OnPropertyChanged("IsStopRecording");
            }
        }

        public bool IsUseDefaultDirectory
        {
            get { return _isUseDefaultDirectory; }
            set
            {
                _isUseDefaultDirectory = value;
                OnPropertyChanged("IsUseDefaultDirectory");
            }
        }

        /// <summary>
        /// Changing this does not alter CurrentDirectory; only Load copies it there.
        /// </summary>
        public string DefaultDirectory
        {
            get { return _defaultDirectory; }
            set
            {
                _defaultDirectory = value;
                OnPropertyChanged("DefaultDirectory");
            }
        }

        public string SelectDirectory
        {
            get { return _selectDirectory; }
            set
            {
                _selectDirectory = value;
                OnPropertyChanged("SelectDirectory");
            }
        }

        /// <summary>
        /// Setting this does not move the day folders until ChangeDayFolder is called again.
        /// </summary>
        public string CurrentDirectory
        {
            get { return _currentDirectory; }
            set
            {
                _currentDirectory = value;
                OnPropertyChanged("CurrentDirectory");
            }
        }

        public string DayFolder
        {
            get { return _dayFolder; }
            set
            {
                _dayFolder = value;
                OnPropertyChanged("DayFolder");
            }
        }

        public string DayOutputFolder
        {
            get { return _dayOutputFolder; }
            set
            {
                _dayOutputFolder = value;
                OnPropertyChanged("DayOutputFolder");
            }
        }

        public DateTime DateTime
        {
            get { return _dateTime; }
            set
            {
                _dateTime = value;
                OnPropertyChanged("DateTime");
            }
        }

        public int RecordTempAxisYMinimum
        {
            get { return _recordTempAxisYMinimum; }
            set
            {
                _recordTempAxisYMinimum = value;
                OnPropertyChanged("RecordTempAxisYMinimum");
            }
        }

        public int RecordTempAxisYMaximum
        {
            get { return _recordTempAxisYMaximum; }
            set
            {
                _recordTempAxisYMaximum = value;
                OnPropertyChanged("RecordTempAxisYMaximum");
            }
        }

        public double StartTimeSeconds
        {
            get { return _startTimeSeconds; }
            set
            {
                _startTimeSeconds = value;
                OnPropertyChanged("StartTimeSeconds");
            }
        }

        public double EndTimeSeconds
        {
            get { return _endTimeSeconds; }
            set
            {
                _endTimeSeconds = value;
                OnPropertyChanged("EndTimeSeconds");
            }
        }

        public bool IsFahrenheit
        {
            get { return _isFahrenheit; }
            set
            {
                _isFahrenheit = value;
                OnPropertyChanged("IsFahrenheit");
            }
        }

        /// <summary>
        /// Replacing the dictionary raises no PropertyChanged, unlike the other properties.
        /// </summary>
        public Dictionary<SolderingTs, TemperatureRecord> TemperatureRecords
        {
            get { return _temperatureRecords; }
            set { _temperatureRecords = value; }
        }
        
        #endregion



        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when there is at least one handler; the name passed in must
        /// match the property's name for bindings to update.
        /// </summary>
        public void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion
    }
}
