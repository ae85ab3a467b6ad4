/*
 * Holds one station's fault flags as bindable properties, each setter storing its value and
 * raising PropertyChanged with the property's name. HasError is not stored state but a roll-up
 * read from the flags. The seeding code in MainWindow makes one of these per station and copies
 * HasError onto the station record.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public class SolderingWorkStatusDetail : INotifyPropertyChanged
    {
        /// <summary>
        /// Key of the detail row under EF's class-name-plus-Id convention. The seeding loop gives
        /// it the same number as the station's ProductId and slave address, 1 to 99.
        /// </summary>
        public int SolderingWorkStatusDetailId { get; set; }
        private bool _handleTypeError;
        /// <summary>
        /// Each flag setter raises PropertyChanged even when the new value equals the old one. The
        /// string passed must match the property name exactly, or bound views will not refresh.
        /// </summary>
        public bool HandleTypeError
        {
            get { return _handleTypeError; }
            set
            {
                _handleTypeError = value;
                OnPropertyChanged("HandleTypeError");
            }
        }
        private bool _handleInsertError;
        public bool HandleInsertError
        {
            get { return _handleInsertError; }
            set
            {
                _handleInsertError = value;
                OnPropertyChanged("HandleInsertError");
            }
        }
        private bool _esdAlarmError;
        public bool EsdAlarmError
        {
            get { return _esdAlarmError; }
            set
            {
                _esdAlarmError = value;
                OnPropertyChanged("EsdAlarmError");
            }
        }
        private bool _sensorOpenCircuitError;
        public bool SensorOpenCircuitError
        {
            get { return _sensorOpenCircuitError; }
            set
            {
                _sensorOpenCircuitError = value;
                OnPropertyChanged("SensorOpenCircuitError");
            }
        }
        private bool _sensorShortCircuitError;
        public bool SensorShortCircuitError
        {
            get { return _sensorShortCircuitError; }
            set
            {
                _sensorShortCircuitError = value;
                OnPropertyChanged("SensorShortCircuitError");
            }
        }
        private bool _heaterOpenCircuitError;
        public bool HeaterOpenCircuitError
        {
            get { return _heaterOpenCircuitError; }
            set
            {
                _heaterOpenCircuitError = value;
                OnPropertyChanged("HeaterOpenCircuitError");
            }
        }
        private bool _heaterShortCircuitError;
        public bool HeaterShortCircuitError
        {
            get { return _heaterShortCircuitError; }
            set
            {
                _heaterShortCircuitError = value;
                OnPropertyChanged("HeaterShortCircuitError");
            }
        }
        private bool _isTempHigherError;
        public bool IsTempHigherError
        {
            get { return _isTempHigherError; }
            set
            {
                _isTempHigherError = value;
                OnPropertyChanged("IsTempHigherError");
            }
        }
        private bool _isTempLowerError;
        public bool IsTempLowerError
        {
            get { return _isTempLowerError; }
            set
            {
                _isTempLowerError = value;
                OnPropertyChanged("IsTempLowerError");
            }
        }
        private bool _isTempHotProtectError;
        public bool IsTempHotProtectError
        {
            get { return _isTempHotProtectError; }
            set
            {
                _isTempHotProtectError = value;
                OnPropertyChanged("IsTempHotProtectError");
            }
        }
        private bool _hasError;
        /// <summary>
        /// The getter recomputes the result on every read by OR-ing all ten flags, so a value
        /// assigned through the setter is overwritten on the next read. No PropertyChanged is
        /// raised for HasError when a flag changes.
        /// </summary>
        public bool HasError
        {
            get
            {
                // The non-short-circuit | evaluates every getter, but they have no side effects,
                // so the result equals what || would give.
                _hasError = HandleTypeError
                    | HandleInsertError | EsdAlarmError
                    | SensorOpenCircuitError | SensorShortCircuitError
                    | HeaterOpenCircuitError | HeaterShortCircuitError
                    | IsTempHigherError | IsTempLowerError | IsTempHotProtectError;
                return _hasError;
            }
            set
            {
                _hasError = value;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the event only when at least one handler is attached; with none, the call does
        /// nothing.
        /// </summary>
        public void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
