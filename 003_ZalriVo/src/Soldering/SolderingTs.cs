/*
 * Models one TS-series soldering station. It decodes the station's byte frames into bindable
 * properties and builds the status byte that a settings change needs. Update_Status splits four
 * status bytes into switches, power state and the fault flags of SolderingWorkStatusDetail.
 * Update_AllBytes, Update_ForDataGrid and its async twin then read temperatures, password, alarm
 * limits and timers from fixed offsets after those four bytes. Update_SerialNumber picks the model
 * and its temperature limits from the serial text. Each switch setter also rewrites its bit in the
 * inherited status byte, so the property and the stored byte agree whichever side changes.
 */
using System;
using System.Collections;
using System.Linq;
using System.Resources;
using System.Text;
using System.Threading.Tasks;

namespace ZalriVo.Soldering
{
    /// <summary>
    /// Station model for the TS range. The status-byte fields and shared properties such as
    /// CurrentTemperature and HibernateTime come from the Soldering base class. This class adds the
    /// per-bit switches, three channel temperatures and the model type.
    /// </summary>
    [Serializable]
    public class SolderingTs : Soldering
    {
        /// <summary>
        /// Mirrors bit 7 (mask 0x80) of status byte 0; the other switch fields below mirror bits of
        /// status byte 1.
        /// </summary>
        private bool _forceShutdown;
        private bool _upAlarmTempEnable;
        private bool _downAlarmTempEnable;
        private bool _esdCheckEnable;
        private bool _autoShutdownEnable;
        private bool _hibernateEnable;
        private bool _buzzOn;
        /// <summary>
        /// Filled from frame offset 16 by a plain cast, so it can hold a value with no named member
        /// of ChannelUnitLevel.
        /// </summary>
        private ChannelUnitLevel _channelUnit;
        /// <summary>
        /// Each channel temperature is a signed 16-bit value built from two frame bytes.
        /// </summary>
        private Int16 _ch1Temperature;
        private Int16 _ch2Temperature;
        private Int16 _ch3Temperature;
        /// <summary>
        /// Set only by Update_SerialNumber, from the model text found in the serial number.
        /// </summary>
        private TS_Type _type;

        public SolderingTs() { }

        public bool ForceShutdown
        {
            get { return this._forceShutdown; }
            // Writes the flag first, then sets or clears bit 7 of status byte 0 so the stored byte
            // matches it; for example, 0x05 becomes 0x85 when set and returns to 0x05 when
            // cleared.
            set
            {
                this._forceShutdown = value;
                if (this._forceShutdown)
                    this._statusByte0 |= 0x80;
                else
                    this._statusByte0 &= 0x7F;
                OnPropertyChanged("ForceShutdown");
            }
        }

        public bool UpAlarmTempEnable
        {
            get { return this._upAlarmTempEnable; }
            // Keeps bit 0 of status byte 1 in step with the flag. OR with 0x01 sets it, and AND
            // with 0xFE clears only that bit and leaves the other seven as they were.
            set
            {
                this._upAlarmTempEnable = value;
                if (this._upAlarmTempEnable)
                    this._statusByte1 |= 0x01;
                else
                    this._statusByte1 &= 0xFE;
                OnPropertyChanged("UpAlarmTempEnable");
            }
        }

        // 상한 온도 설정을 설정할때 먼저 1번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_UpAlarmTempEnable(bool value) 
        {
            // Works on a local copy, so neither _statusByte1 nor the property changes and no
            // notification fires. With a stored 0x84, value true returns 0x85 and false returns
            // 0x84.
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x01;
            else
                statusByte1 &= 0xFE;

            return statusByte1;
        }

        // 상한 온도 설정
        #region UpAlarmTempEnable_Parse
        public bool StatusByte1_Parse_UpAlarmTempEnable(byte statusByte1)
        {
            // BitArray numbers bits from the least significant end, so index 0 is the 0x01 bit
            // that the setter writes. Only the argument is read; nothing on the instance changes.
            BitArray data = new BitArray(new[] { statusByte1 });
            return data[0];
        }
        #endregion

        public bool DownAlarmTempEnable
        {
            get { return this._downAlarmTempEnable; }
            set
            {
                // Bit 1 of status byte 1: mask 0x02 sets it and 0xFD clears it.
                this._downAlarmTempEnable = value;
                if (this._downAlarmTempEnable)
                    this._statusByte1 |= 0x02;
                else
                    this._statusByte1 &= 0xFD;
                OnPropertyChanged("DownAlarmTempEnable");
            }
        }

        // 하한 온도 설정을 설정할때 먼저 2번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_DownAlarmTempEnable(bool value)
        {
            // Same copy-and-patch as for the upper alarm, on mask 0x02; a stored 0x01 with true
            // gives 0x03.
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x02;
            else
                statusByte1 &= 0xFD;

            return statusByte1;
        }

        // 하한 온도 설정
        #region DownAlarmTempEnable_Parse
        public bool StatusByte1_Parse_DownAlarmTempEnable(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            // Index 1 is the 0x02 bit.
            return data[1];
        }
        #endregion

        /// <summary>
        /// Overrides the base flag so that switching the unit also updates bit 2 (0x04) of status
        /// byte 1; the value itself stays in the base's _isFahrenheit.
        /// </summary>
        public override bool IsFahrenheit
        {
            get { return this._isFahrenheit; }
            set
            {
                this._isFahrenheit = value;
                if (this._isFahrenheit)
                    this._statusByte1 |= 0x04;
                else
                    this._statusByte1 &= 0xFB;
                OnPropertyChanged("IsFahrenheit");
            }
        }

        // 화씨 섭씨 설정을 변경할때 먼저 3번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_IsFahrenheit(bool isFahrenheit)
        {
            // A stored 0x00 with true gives 0x04; all other bits carry over unchanged.
            byte statusByte1 = this._statusByte1;
            if (isFahrenheit)
                statusByte1 |= 0x04;
            else
                statusByte1 &= 0xFB;

            return statusByte1;
        }

        // 화씨 섭씨 설정
        #region IsFahrenheit_Parse
        public bool StatusByte1_Parse_IsFahrenheit(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            return data[2];
        }
        #endregion

        public bool ESDCheckEnable
        {
            get { return this._esdCheckEnable; }
            set
            {
                // ESD check is bit 3: mask 0x08 sets it and 0xF7 clears it.
                this._esdCheckEnable = value;
                if (this._esdCheckEnable)
                    this._statusByte1 |= 0x08;
                else
                    this._statusByte1 &= 0xF7;
                OnPropertyChanged("ESDCheckEnable");
            }
        }

        // ESD 설정을 변경할때 먼저 4번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_ESDCheckEnable(bool value)
        {
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x08;
            else
                statusByte1 &= 0xF7;

            return statusByte1;
        }

        // ESD 설정
        #region ESDCheckEnable_Parse
        public bool StatusByte1_Parse_ESDCheckEnable(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            return data[3];
        }
        #endregion

        public bool AutoShutdownEnable
        {
            get { return this._autoShutdownEnable; }
            set
            {
                // Auto shutdown is bit 4: mask 0x10 sets it and 0xEF clears it.
                this._autoShutdownEnable = value;
                if (this._autoShutdownEnable)
                    this._statusByte1 |= 0x10;
                else
                    this._statusByte1 &= 0xEF;
                OnPropertyChanged("AutoShutdownEnable");
            }
        }

        // 오토 슈다운 설정을 변경할때 먼저 5번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_AutoShutdownEnable(bool value)
        {
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x10;
            else
                statusByte1 &= 0xEF;

            return statusByte1;
        }

        // 오토 슈다운 설정
        #region AutoShutdownEnable_Parse
        public bool StatusByte1_Parse_AutoShutdownEnable(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            return data[4];
        }
        #endregion

        public bool HibernateEnable
        {
            get { return this._hibernateEnable; }
            set
            {
                // Hibernate is bit 5: mask 0x20 sets it and 0xDF clears it.
                this._hibernateEnable = value;
                if (this._hibernateEnable)
                    this._statusByte1 |= 0x20;
                else
                    this._statusByte1 &= 0xDF;
                OnPropertyChanged("HibernateEnable");
            }
        }

        // 하이버네이트 설정을 변경할때 먼저 6번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_HibernateEnable(bool value)
        {
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x20;
            else
                statusByte1 &= 0xDF;

            return statusByte1;
        }

        // 하이버네이트 설정
        #region HibernateEnable_Parse
        public bool StatusByte1_Parse_HibernateEnable(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            return data[5];
        }
        #endregion

        public bool BuzzOn
        {
            get { return this._buzzOn; }
            set
            {
                // The buzzer is bit 7 (0x80) of status byte 1. Bit 6 (0x40) has no property here,
                // and every mask in this class carries it through unchanged.
                this._buzzOn = value;
                if (this._buzzOn)
                    this._statusByte1 |= 0x80;
                else
                    this._statusByte1 &= 0x7F;
                OnPropertyChanged("BuzzOn");
            }
        }

        // 부저 설정을 변경할때 먼저 8번비트 값을 가져오기위해 호출함
        public byte Get_StatusByte1_BuzzOn(bool value)
        {
            byte statusByte1 = this._statusByte1;
            if (value)
                statusByte1 |= 0x80;
            else
                statusByte1 &= 0x7F;

            return statusByte1;
        }

        // 부저 설정
        #region BuzzOn_Parse
        public bool StatusByte1_Parse_BuzzOn(byte statusByte1)
        {
            BitArray data = new BitArray(new[] { statusByte1 });
            // Index 7 is the 0x80 bit, the highest bit of the byte.
            return data[7];
        }
        #endregion

        public ChannelUnitLevel ChannelUnit
        {
            get { return this._channelUnit; }
            set
            {
                // Only stores and notifies; no status byte bit is touched.
                this._channelUnit = value;
                OnPropertyChanged("ChannelUnit");
            }
        }

        public Int16 CH1Temperature
        {
            get { return this._ch1Temperature; }
            set
            {
                this._ch1Temperature = value;
                OnPropertyChanged("CH1Temperature");
            }
        }

        public Int16 CH2Temperature
        {
            get { return this._ch2Temperature; }
            set
            {
                this._ch2Temperature = value;
                OnPropertyChanged("CH2Temperature");
            }
        }

        public Int16 CH3Temperature
        {
            get { return this._ch3Temperature; }
            set
            {
                this._ch3Temperature = value;
                OnPropertyChanged("CH3Temperature");
            }
        }

        public TS_Type Type
        {
            get { return this._type; }
            set { this._type = value; OnPropertyChanged("Type"); }
        }

        /// <summary>
        /// Decodes the bytes as ASCII and looks for model text anywhere in the result. It tests
        /// TS1200 first, then TS2200, then TS2300, so a serial containing both TS1200 and TS2200
        /// counts as TS1200.
        /// </summary>
        public override void Update_SerialNumber(byte[] data)
        {
            SerialNumber = Encoding.ASCII.GetString(data);

            if (SerialNumber.Contains("TS1200"))
            {
                ProductName = "TS1200";
                ProductNumber = 1200;
                Type = TS_Type.TS1200;
                HasSerialNumber = true;
                // The Fahrenheit limits are the Celsius ones converted by F = C × 9/5 + 32: 200 →
                // 392 and 420 → 788.
                TemperatureMinCentigrade = 200;
                TemperatureMaxCentigrade = 420;
                TemperatureMinFahrenheit = 392;
                TemperatureMaxFahrenheit = 788;
            }
            else if (SerialNumber.Contains("TS2200"))
            {
                ProductName = "TS2200";
                ProductNumber = 2200;
                Type = TS_Type.TS2200;
                HasSerialNumber = true;
                // 100 → 212 and 480 → 896 by the same conversion; TS2300 below uses the identical
                // range.
                TemperatureMinCentigrade = 100;
                TemperatureMaxCentigrade = 480;
                TemperatureMinFahrenheit = 212;
                TemperatureMaxFahrenheit = 896;
            }
            else if (SerialNumber.Contains("TS2300"))
            {
                ProductName = "TS2300";
                ProductNumber = 2300;
                Type = TS_Type.TS2300;
                HasSerialNumber = true;
                TemperatureMinCentigrade = 100;
                TemperatureMaxCentigrade = 480;
                TemperatureMinFahrenheit = 212;
                TemperatureMaxFahrenheit = 896;
            }
            else
            {
                // No model matched, so HasSerialNumber is false and ProductNumber is 0. The range
                // still falls back to the TS1200 limits of 200–420 °C, so range checks keep their
                // bounds.
                ProductName = "TSUnknown";
                ProductNumber = 0;
                Type = TS_Type.TSUnknown;
                HasSerialNumber = false;
                TemperatureMinCentigrade = 200;
                TemperatureMaxCentigrade = 420;
                TemperatureMinFahrenheit = 392;
                TemperatureMaxFahrenheit = 788;
            }
        }

        /// <summary>
        /// Decodes a full frame of at least 35 bytes, or indexing throws IndexOutOfRangeException.
        /// Offsets 0–3 are status, 4–5 current and 6–7 set temperature, 8–11 password, 12 and 13
        /// alarm limits, 14 hibernate, 15 shutdown, 16 channel unit and 17–22 channel temperatures.
        /// Calibration follows at 32–34.
        /// </summary>
        public override void Update_AllBytes(byte[] data)
        {
            // Status is decoded first, so the switch properties and fault flags are current before
            // any value changes.
            Update_Status(data);
            // BitConverter reads in machine byte order; on a little-endian PC, data[4]=0x2C and
            // data[5]=0x01 give 300.
            CurrentTemperature = BitConverter.ToInt16(data, 4);
            SettingTemperature = BitConverter.ToInt16(data, 6);
            // Four bytes form a signed 32-bit value in the same byte order.
            Password = BitConverter.ToInt32(data, 8);
            UpAlarmTemperature = data[12];
            DownAlarmTemperature = data[13];
            byte tmpHibernateTime = data[14];
            HibernateTime = tmpHibernateTime;
            // Offset 14 packs two ranges into one byte. Values 5–59 are seconds kept as is; 60–158
            // are minutes stored as raw minus 59, so 60 → 1 minute and 158 → 99 minutes. Below 5
            // or above 158, the raw number is kept and AutoHibernateTimeUnit stays at its previous
            // value.
            if (tmpHibernateTime >= 5 && tmpHibernateTime <= 59)
            {
                AutoHibernateTimeUnit = TimeUnitLevel.Second;
            }
            else if (tmpHibernateTime >= 60 && tmpHibernateTime <= 158)
            {
                AutoHibernateTimeUnit = TimeUnitLevel.Minute;
                HibernateTime -= 59;
            }

            ShutdownTime = data[15];
            ChannelUnit = (ChannelUnitLevel)data[16];
            CH1Temperature = BitConverter.ToInt16(data, 17);
            CH2Temperature = BitConverter.ToInt16(data, 19);
            CH3Temperature = BitConverter.ToInt16(data, 21);

            // Calibration status is one byte at offset 32; the calibration value is a signed
            // 16-bit number at 33–34.
            TempCalibrationStatus = data[32];
            TempCalibration = BitConverter.ToInt16(data, 33);
        }

        /// <summary>
        /// Same decoding as Update_AllBytes, but it stops at the channel temperatures. A 23-byte
        /// array is enough, and the calibration properties keep their previous values.
        /// </summary>
        public override void Update_ForDataGrid(byte[] data)
        {
            // Peek 때 할 일
            Update_Status(data);
            CurrentTemperature = BitConverter.ToInt16(data, 4);
            SettingTemperature = BitConverter.ToInt16(data, 6);
            Password = BitConverter.ToInt32(data, 8);
            UpAlarmTemperature = data[12];
            DownAlarmTemperature = data[13];
            byte tmpHibernateTime = data[14];
            HibernateTime = tmpHibernateTime;
            // Same seconds/minutes split as in Update_AllBytes; a change here must also be made
            // there and in the async copy.
            if (tmpHibernateTime >= 5 && tmpHibernateTime <= 59)
            {
                AutoHibernateTimeUnit = TimeUnitLevel.Second;
            }
            else if (tmpHibernateTime >= 60 && tmpHibernateTime <= 158)
            {
                AutoHibernateTimeUnit = TimeUnitLevel.Minute;
                HibernateTime -= 59;
            }

            ShutdownTime = data[15];
            ChannelUnit = (ChannelUnitLevel)data[16];
            CH1Temperature = BitConverter.ToInt16(data, 17);
            CH2Temperature = BitConverter.ToInt16(data, 19);
            CH3Temperature = BitConverter.ToInt16(data, 21);
        }

        /// <summary>
        /// Reads a payload without the four status bytes, so each offset is four less than in
        /// Update_AllBytes (current temperature at 0–1 instead of 4–5, upper alarm at 8 instead of
        /// 12). It needs at least 19 bytes and leaves status, password and timers untouched.
        /// </summary>
        public void Update_AllTemperature(byte[] data)
        {
            CurrentTemperature = BitConverter.ToInt16(data, 0);
            SettingTemperature = BitConverter.ToInt16(data, 2);
            UpAlarmTemperature = data[8];
            DownAlarmTemperature = data[9];
            CH1Temperature = BitConverter.ToInt16(data, 13);
            CH2Temperature = BitConverter.ToInt16(data, 15);
            CH3Temperature = BitConverter.ToInt16(data, 17);
        }

        /// <summary>
        /// Stores the four raw bytes through the base properties, then splits them bit by bit; the
        /// array needs at least 4 bytes.
        /// </summary>
        public void Update_Status(byte[] data)
        {
            StatusByte0 = data[0];
            StatusByte1 = data[1];
            StatusByte2 = data[2];
            StatusByte3 = data[3];

            // Each byte gets its own BitArray, in which index n is the bit with value 2^n.
            BitArray bitStatus0 = new BitArray(new[] { data[0] });
            BitArray bitStatus1 = new BitArray(new[] { data[1] });
            BitArray bitStatus2 = new BitArray(new[] { data[2] });
            BitArray bitStatus3 = new BitArray(new[] { data[3] });

            // These setters also rewrite their bits in _statusByte0 and _statusByte1, using the
            // values just decoded from those bytes.
            ForceShutdown = bitStatus0[7];
            UpAlarmTempEnable = bitStatus1[0];
            DownAlarmTempEnable = bitStatus1[1];
            IsFahrenheit = bitStatus1[2];
            ESDCheckEnable = bitStatus1[3];
            AutoShutdownEnable = bitStatus1[4];
            HibernateEnable = bitStatus1[5];
            BuzzOn = bitStatus1[7];

            // Status byte 2 holds power and hibernate state in bits 0–1 and handle faults in bits
            // 6–7; bits 2–5 are not read.
            PowerOn = bitStatus2[0];
            NotHibernate = bitStatus2[1];
            this.SolderingWorkStatusDetail.HandleTypeError = bitStatus2[6];
            this.SolderingWorkStatusDetail.HandleInsertError = bitStatus2[7];

            // All eight bits of status byte 3 are fault flags.
            this.SolderingWorkStatusDetail.EsdAlarmError = bitStatus3[0];
            this.SolderingWorkStatusDetail.SensorOpenCircuitError = bitStatus3[1];
            this.SolderingWorkStatusDetail.SensorShortCircuitError = bitStatus3[2];
            this.SolderingWorkStatusDetail.HeaterOpenCircuitError = bitStatus3[3];
            this.SolderingWorkStatusDetail.HeaterShortCircuitError = bitStatus3[4];
            this.SolderingWorkStatusDetail.IsTempHigherError = bitStatus3[5];
            this.SolderingWorkStatusDetail.IsTempLowerError = bitStatus3[6];
            this.SolderingWorkStatusDetail.IsTempHotProtectError = bitStatus3[7];
            // Copied last, after every fault flag of this frame is written, from the detail
            // object's own HasError.
            HasError = SolderingWorkStatusDetail.HasError;
        }

        /// <summary>
        /// Runs the Update_Status and Update_ForDataGrid decoding on a thread-pool thread via
        /// Task.Run, so every property change notification is raised off the caller's thread. An
        /// index error from a short array surfaces when the task is awaited. The inline block
        /// duplicates Update_Status and must be kept in step with it.
        /// </summary>
        public async Task Update_ForDataGrid_Async(byte[] data)
        {
            await Task.Run(() =>
            {
                // Update_Status BEGIN
                StatusByte0 = data[0];
                StatusByte1 = data[1];
                StatusByte2 = data[2];
                StatusByte3 = data[3];

                BitArray bitStatus0 = new BitArray(new[] { data[0] });
                BitArray bitStatus1 = new BitArray(new[] { data[1] });
                BitArray bitStatus2 = new BitArray(new[] { data[2] });
                BitArray bitStatus3 = new BitArray(new[] { data[3] });

                ForceShutdown = bitStatus0[7];
                UpAlarmTempEnable = bitStatus1[0];
                DownAlarmTempEnable = bitStatus1[1];
                IsFahrenheit = bitStatus1[2];
                ESDCheckEnable = bitStatus1[3];
                AutoShutdownEnable = bitStatus1[4];
                HibernateEnable = bitStatus1[5];
                BuzzOn = bitStatus1[7];

                PowerOn = bitStatus2[0];
                NotHibernate = bitStatus2[1];
                this.SolderingWorkStatusDetail.HandleTypeError = bitStatus2[6];
                this.SolderingWorkStatusDetail.HandleInsertError = bitStatus2[7];

                this.SolderingWorkStatusDetail.EsdAlarmError = bitStatus3[0];
                this.SolderingWorkStatusDetail.SensorOpenCircuitError = bitStatus3[1];
                this.SolderingWorkStatusDetail.SensorShortCircuitError = bitStatus3[2];
                this.SolderingWorkStatusDetail.HeaterOpenCircuitError = bitStatus3[3];
                this.SolderingWorkStatusDetail.HeaterShortCircuitError = bitStatus3[4];
                this.SolderingWorkStatusDetail.IsTempHigherError = bitStatus3[5];
                this.SolderingWorkStatusDetail.IsTempLowerError = bitStatus3[6];
                this.SolderingWorkStatusDetail.IsTempHotProtectError = bitStatus3[7];
                HasError = SolderingWorkStatusDetail.HasError;
                // Update_Status END

                CurrentTemperature = BitConverter.ToInt16(data, 4);
                SettingTemperature = BitConverter.ToInt16(data, 6);
                Password = BitConverter.ToInt32(data, 8);
                UpAlarmTemperature = data[12];
                DownAlarmTemperature = data[13];
                byte tmpHibernateTime = data[14];
                HibernateTime = tmpHibernateTime;
                if (tmpHibernateTime >= 5 && tmpHibernateTime <= 59)
                {
                    AutoHibernateTimeUnit = TimeUnitLevel.Second;
                }
                else if (tmpHibernateTime >= 60 && tmpHibernateTime <= 158)
                {
                    AutoHibernateTimeUnit = TimeUnitLevel.Minute;
                    HibernateTime -= 59;
                }

                ShutdownTime = data[15];
                ChannelUnit = (ChannelUnitLevel)data[16];
                CH1Temperature = BitConverter.ToInt16(data, 17);
                CH2Temperature = BitConverter.ToInt16(data, 19);
                CH3Temperature = BitConverter.ToInt16(data, 21);
            });
        }
    }
}
