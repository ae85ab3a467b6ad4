/*
 * Keeps a list of soldering stations loaded from a database, probes and reads each one over a
 * single Modbus client on a serial port, and writes individual settings back to one station at a
 * time. The list comes in through Load and goes back out through the SaveToDb methods. In between,
 * the Update methods walk it, setting each station's IsInUse and IsConnectStatus flags and filling
 * in its serial number and raw data from Modbus replies. The bulk read passes only visit stations
 * flagged both in use and connected, so a connection method has to run first for those reads to
 * reach any station. Each ModbusWrite method addresses one station by its SlaveAddress, and most
 * of them report success only when the value the device echoes back matches what was sent.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO.Ports;

using QuickStore.Model;
using QuickModbus.Soldering;
using ZalriVo.Soldering;

namespace BriteTra.ViewModel
{
    /// <summary>
    /// Every Modbus call goes through the one _modbusSoldering, so stations are reached one after
    /// another on the same serial port. The station that answers is chosen only by the SlaveAddress
    /// passed with each call.
    /// </summary>
    public class QuickSolderings
    {
        /// <summary>
        /// Called once per station by Update_IsInUse_SolderingsAll, before that station is probed,
        /// with a whole-number percentage between minPercent and maxPercent.
        /// </summary>
        public delegate void ReportProgress(int percentProgress);

        /// <summary>
        /// Null until Load runs or the Solderings setter assigns it, and every bulk Update method
        /// would throw NullReferenceException while it is null. The loops only change flags on the
        /// items and never add or remove items, so enumeration stays valid.
        /// </summary>
        private ObservableCollection<SolderingTs> _solderings;
        /// <summary>
        /// Created once in the constructor and shared by every station; the ModbusSoldering
        /// property exposes this same instance.
        /// </summary>
        private ModbusSoldering _modbusSoldering;
        /// <summary>
        /// Used only by Load and the SaveToDb methods, and nothing here reloads on its own, so
        /// database changes made after Load are not seen until Load runs again.
        /// </summary>
        private QuickDbSolderings _quickDbSolderings;
        
        public QuickSolderings(QuickDbSolderings quickDbSolderings, SerialPort port)
        {
            // Stored without a null check, so a null value only fails later, at the first Load or
            // save call.
            _quickDbSolderings = quickDbSolderings;

            // The port is wrapped once here, and this class keeps no other reference to it.
            _modbusSoldering = new ModbusSoldering(port);
        }

        /// <summary>
        /// The setter replaces the whole collection without copying it, so the caller and this
        /// class then share one ObservableCollection, and SaveToDb_All writes whatever that shared
        /// collection holds.
        /// </summary>
        public ObservableCollection<SolderingTs> Solderings
        {
            get { return _solderings; }
            set { _solderings = value; }
        }

        /// <summary>
        /// Gives callers the same client this class uses, so any requests they send share its port
        /// and its slave addressing.
        /// </summary>
        public ModbusSoldering ModbusSoldering
        {
            get { return _modbusSoldering; }
        }

        /// <summary>
        /// DB에서 Solderings를 읽어들인다.
        /// </summary>
        public void Load()
        {
            // Replaces the reference instead of merging, so station objects kept from an earlier
            // Load drop out of the list and later Update calls no longer touch them.
            _solderings = _quickDbSolderings.Solderings_Load_All();
        }

        /// <summary>
        /// Solderings에 대한 변경점을 DB에 저장
        /// </summary>
        public void SaveToDb_All()
        {
            // Sends the entire collection in one call, including stations whose flags were changed
            // only by the Update methods.
            _quickDbSolderings.Solderings_Update(_solderings);
        }

        /// <summary>
        /// Soldering -> DB update
        /// </summary>
        /// <param name="soldering"></param>
        public void SaveToDb_Single(SolderingTs soldering)
        {
            // Saves this one object only; the collection is not consulted, so the object does not
            // have to be a member of it.
            _quickDbSolderings.Soldering_Update(soldering);
        }

        /// <summary>
        /// Solderings(list) -> DB update
        /// </summary>
        /// <param name="solderings"></param>
        public void SaveToDb_List(IEnumerable<SolderingTs> solderings)
        {
            // Accepts any sequence, so a filtered subset of _solderings can be saved without
            // writing the rest.
            _quickDbSolderings.Solderings_Update(solderings);
        }

        #region 초기 Connection/메인 화면에서 이용
        /// <summary>
        /// Update _solderings.IsConnectStatus variable
        /// </summary>
        public void Update_IsConnectStatus_SolderingsInUse()
        {
            // Only stations already marked IsInUse are probed, and IsInUse itself is never changed
            // here, so the probed set is whatever IsInUse held from the database or from an
            // earlier call.
            foreach (SolderingTs soldering in _solderings)
            {
                // if soldering.IsInUse == false -> connect status(false)
                if (soldering.IsInUse == false)
                {
                    // A station not in use is marked disconnected without any Modbus traffic, so a
                    // true value left over from an earlier run cannot survive this pass.
                    soldering.IsConnectStatus = false;
                    continue;
                }

                // Success means only that Connection returned without throwing.
                try
                {
                    _modbusSoldering.Connection(soldering.SlaveAddress);
                }
                catch (Exception e)
                {
                    // InvalidOperationException, TimeoutException and any other exception all end
                    // the same way: the station is marked disconnected and the loop moves on. One
                    // failed station therefore never stops the rest from being probed.
                    if (e is InvalidOperationException)
                    {
                        soldering.IsConnectStatus = false;
                        continue;
                    }
                    else if (e is TimeoutException)
                    {
                        soldering.IsConnectStatus = false;
                        continue;
                    }

                    soldering.IsConnectStatus = false;
                    continue;
                }

                // Reached only when Connection did not throw.
                soldering.IsConnectStatus = true;
            }
        }

        /// <summary>
        /// Update _solderings.IsInUse / _solderings.IsConnectStatus variable
        /// </summary>
        /// <param name="reportProgress"></param>
        public void Update_IsInUse_SolderingsAll(ReportProgress reportProgress, int minPercent, int maxPercent)
        {
            // The percentage is derived from each station's position in the loop. With min 10,
            // max 90 and eight stations, the fourth is 10 + (80 * 4) / 8 = 50. Integer division
            // truncates. An empty collection never enters the loop, so the division by a zero
            // count is never reached.
            int solderingCount = _solderings.Count;
            // If maxPercent is below minPercent this is negative, and the reported values then
            // fall from minPercent toward maxPercent.
            int percentDivide = maxPercent - minPercent;
            int currentPercent;
            int position = 0;

            // Every station is probed whatever its current IsInUse, so this pass finds which slave
            // addresses answer.
            foreach (SolderingTs soldering in _solderings)
            {
                // With a null callback, position is never incremented and no percentage is
                // computed; the probing itself runs the same way.
                if (reportProgress != null)
                {
                    // Because of the prefix increment, the first station reports above minPercent
                    // and the last reports exactly maxPercent. For example, min 0, max 100 and
                    // three stations give 33, 66 and 100. The report comes before the probe, so
                    // 100 arrives while the last station is still being contacted.
                    currentPercent = minPercent + (percentDivide * ++position) / solderingCount;
                    reportProgress.Invoke(currentPercent);
                }

                // 접속 시도
                try
                {
                    _modbusSoldering.Connection(soldering.SlaveAddress);
                }
                catch (Exception e)
                {
                    // A failure only clears IsConnectStatus and leaves IsInUse as it was, so a
                    // station that was in use and does not answer stays flagged in use but
                    // disconnected.
                    if (e is InvalidOperationException)
                    {
                        soldering.IsConnectStatus = false;
                        continue;
                    }
                    else if (e is TimeoutException)
                    {
                        soldering.IsConnectStatus = false;
                        continue;
                    }

                    soldering.IsConnectStatus = false;
                    continue;
                }
                
                // IsInUse is set only on success and never cleared in this method, so repeated
                // calls can add stations to the in-use set but cannot remove them.
                soldering.IsInUse = true;
                soldering.IsConnectStatus = true;
            }
        }

        /// <summary>
        /// Update SerialNumber - Soldering TimeoutException을 무시한다.
        /// </summary>
        public void Update_SerialNumber_SolderingsConnected()
        {
            byte[] serialNumberBytes;

            foreach (SolderingTs soldering in _solderings)
            {
                // Stations that failed a connection probe are skipped, so this pass depends on a
                // connection method having already run for the current list.
                if (soldering.IsInUse && soldering.IsConnectStatus)
                {
                    try
                    {
                        serialNumberBytes = _modbusSoldering.Read_SerialNumber(soldering.SlaveAddress);
                    }
                    catch (Exception e)
                    {
                        // A timeout and any other exception are handled alike. The station is
                        // marked disconnected, which also makes
                        // Update_AllBytes_SolderingsConnected skip it if that pass runs next.
                        if (e is TimeoutException)
                        {
                            soldering.IsConnectStatus = false;
                            continue;
                        }

                        soldering.IsConnectStatus = false;
                        continue;
                    }

                    // Reached only after a read that did not throw, so a failed request never
                    // overwrites the station's serial number.
                    soldering.Update_SerialNumber(serialNumberBytes);
                }
            }
        }

        /// <summary>
        /// Update _allBytes - Soldering TimeoutException을 무시한다.
        /// </summary>
        public void Update_AllBytes_SolderingsConnected()
        {
            byte[] allBytes;

            foreach (SolderingTs soldering in _solderings)
            {
                // Same filter as the serial-number pass, so a station dropped there because its
                // read failed is not retried here.
                if (soldering.IsInUse && soldering.IsConnectStatus)
                {
                    try
                    {
                        allBytes = _modbusSoldering.Read_AllBytes(soldering.SlaveAddress);
                    }
                    catch (Exception e)
                    {
                        // Any exception disconnects the station, which keeps it out of both bulk
                        // read passes until a connection method marks it connected again.
                        if (e is TimeoutException)
                        {
                            soldering.IsConnectStatus = false;
                            continue;
                        }
                        
                        soldering.IsConnectStatus = false;
                        continue;
                    }

                    // The raw reply goes to the station object, which parses it itself; this class
                    // never looks inside the bytes.
                    soldering.Update_AllBytes(allBytes);
                }
            }
        }

        /// <summary>
        /// Update SerialNumber - Soldering TimeoutException을 무시한다.
        /// </summary>
        /// <param name="soldering"></param>
        public void Update_SerialNumber(SolderingTs soldering)
        {
            // Unlike the bulk pass, this reads the station without checking IsInUse or
            // IsConnectStatus first.
            byte[] serialNumberBytes = null;

            try
            {
                serialNumberBytes = _modbusSoldering.Read_SerialNumber(soldering.SlaveAddress);
            }
            catch (Exception e)
            {
                // Only a timeout marks the station disconnected. Any other exception returns with
                // IsConnectStatus unchanged and the old serial number kept.
                if (e is TimeoutException)
                {
                    soldering.IsConnectStatus = false;
                    return;
                }

                return;
            }

            soldering.Update_SerialNumber(serialNumberBytes);
        }

        /// <summary>
        /// Update _allBytes - Soldering TimeoutException을 무시한다.
        /// </summary>
        /// <param name="soldering"></param>
        public void Update_AllBytes(SolderingTs soldering)
        {
            // Reads this one station directly, with no check of IsInUse or IsConnectStatus.
            byte[] allBytes = null;

            try
            {
                allBytes = _modbusSoldering.Read_AllBytes(soldering.SlaveAddress);
            }
            catch (Exception e)
            {
                // As in Update_SerialNumber, a timeout clears IsConnectStatus, while any other
                // exception leaves every field of the station unchanged.
                if (e is TimeoutException)
                {
                    soldering.IsConnectStatus = false;
                    return;
                }

                return;
            }

            // Runs only when Read_AllBytes returned without throwing.
            soldering.Update_AllBytes(allBytes);
        }
        #endregion
        
        #region 메인화면 - TSsetting Control

        /// <summary>
        /// TSsetting Control - 강제 전원 OFF
        /// </summary>
        /// <param name="soldering"></param>
        public void ModbusWrite_ForceShutdown(SolderingTs soldering)
        {
            // Sends whatever StatusByte0 holds on the station object at call time. There is no try
            // block, so any Modbus exception reaches the caller, and nothing is returned to
            // confirm the write.
            _modbusSoldering.Write_StatusByte0(soldering.SlaveAddress, soldering.StatusByte0);
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_UpAlarmTempEnable
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_UpAlarmTempEnable(SolderingTs soldering, bool isEnable)
        {
            // The station object builds the byte to send for the requested flag; this method only
            // sends it and checks the reply.
            byte statusByte1 = soldering.Get_StatusByte1_UpAlarmTempEnable(isEnable);
            bool resultBool = false;

            try
            {
                // Write_StatusByte1 returns a byte from the device, and the flag is read back out
                // of that reply rather than assumed from what was sent.
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_UpAlarmTempEnable(writeResultByte);

                // True only when the flag in the reply equals the one requested. For example,
                // asking to enable and getting back a reply whose flag parses as false returns
                // false even though no exception occurred.
                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                // Both branches set false, so the caller gets the same result for a timeout, any
                // other exception and a mismatched reply.
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_DownAlarmTempEnable
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_DownAlarmTempEnable(SolderingTs soldering, bool isEnable)
        {
            // Same build, write, read-back and compare steps as ModbusWrite_UpAlarmTempEnable,
            // applied to the down-alarm flag of status byte 1.
            byte statusByte1 = soldering.Get_StatusByte1_DownAlarmTempEnable(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_DownAlarmTempEnable(writeResultByte);

                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_IsFahrenheit
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isFahrenheit"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_IsFahrenheit(SolderingTs soldering, bool isFahrenheit)
        {
            // The requested temperature unit goes through the same status byte 1 round trip, and
            // true means the reply shows the same unit flag.
            byte statusByte1 = soldering.Get_StatusByte1_IsFahrenheit(isFahrenheit);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_IsFahrenheit(writeResultByte);

                if (isFahrenheit == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_ESDCheckEnable
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_ESDCheckEnable(SolderingTs soldering, bool isEnable)
        {
            // Each status byte 1 method sends a whole byte, yet only the one flag parsed from the
            // reply is compared; the reply's other bits are not checked here.
            byte statusByte1 = soldering.Get_StatusByte1_ESDCheckEnable(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_ESDCheckEnable(writeResultByte);

                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_AutoShutdownEnable
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_AutoShutdownEnable(SolderingTs soldering, bool isEnable)
        {
            // The auto-shutdown flag is checked against the reply like the other status byte 1
            // flags. The shutdown time itself is written separately by ModbusWrite_ShutdownTime.
            byte statusByte1 = soldering.Get_StatusByte1_AutoShutdownEnable(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_AutoShutdownEnable(writeResultByte);

                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_HibernateEnable
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_HibernateEnable(SolderingTs soldering, bool isEnable)
        {
            // The hibernate enable flag is in status byte 1, while ModbusWrite_NotHibernate writes
            // status byte 2, so the two are separate round trips to different bytes.
            byte statusByte1 = soldering.Get_StatusByte1_HibernateEnable(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_HibernateEnable(writeResultByte);

                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_BuzzOn
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_BuzzOn(SolderingTs soldering, bool isEnable)
        {
            byte statusByte1 = soldering.Get_StatusByte1_BuzzOn(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResultByte = _modbusSoldering.Write_StatusByte1(soldering.SlaveAddress, statusByte1);
                bool writeResultBool = soldering.StatusByte1_Parse_BuzzOn(writeResultByte);

                // The operands are in the other order here, but the result is the same: true only
                // when the echoed flag equals isEnable.
                if (writeResultBool == isEnable)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_PowerOn
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isEnable"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_PowerOn(SolderingTs soldering, bool isEnable)
        {
            // Status byte 2 round trip: the station object builds the byte for the requested power
            // state and parses the power flag out of the device's reply.
            byte statusByte2 = soldering.Get_StatusByte2_PowerOn(isEnable);
            bool resultBool = false;

            try
            {
                byte writeResult = _modbusSoldering.Write_StatusByte2(soldering.SlaveAddress, statusByte2);
                bool writeResultBool = soldering.StatusByte2_Parse_PowerOn(writeResult);

                // A timeout returns false, just as a device that answered with the other power
                // state does.
                if (isEnable == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_NotHibernate
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="isNotHibernate"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_NotHibernate(SolderingTs soldering, bool isNotHibernate)
        {
            // Uses the same status byte 2 build and parse steps as ModbusWrite_PowerOn, for the
            // not-hibernate flag. isNotHibernate is compared with the parsed flag as it stands,
            // with no inversion.
            byte statusByte2 = soldering.Get_StatusByte2_NotHibernate(isNotHibernate);
            bool resultBool = false;

            try
            {
                byte writeResult = _modbusSoldering.Write_StatusByte2(soldering.SlaveAddress, statusByte2);
                bool writeResultBool = soldering.StatusByte2_Parse_NotHibernate(writeResult);

                if (isNotHibernate == writeResultBool)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_SettingTemperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="settingTemperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_SettingTemperature(SolderingTs soldering, short settingTemperature)
        {
            bool resultBool = false;

            try
            {
                // Unlike the other value writes, no reply is compared here, so success means only
                // that Write_SettingTemperature did not throw.
                _modbusSoldering.Write_SettingTemperature(soldering.SlaveAddress, settingTemperature);

                resultBool = true;
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_Password
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="password"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_Password(SolderingTs soldering, int password)
        {
            bool resultBool = false;

            try
            {
                // The device's reply is compared as an int with the requested password; a
                // different value or any exception gives false.
                int writeResultPassword = _modbusSoldering.Write_Password(soldering.SlaveAddress, password);

                if (writeResultPassword == password)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_UpAlarmTemperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="upAlarmTemperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_UpAlarmTemperature(SolderingTs soldering, byte upAlarmTemperature)
        {
            bool resultBool = false;

            try
            {
                // The alarm limit is a byte, so only 0 to 255 can be requested, and the reply must
                // echo it exactly for true.
                byte writeResult = _modbusSoldering.Write_UpAlarmTemperature(soldering.SlaveAddress, upAlarmTemperature);

                if (writeResult == upAlarmTemperature)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_DownAlarmTemperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="downAlarmTemperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_DownAlarmTemperature(SolderingTs soldering, byte downAlarmTemperature)
        {
            bool resultBool = false;

            try
            {
                // Same echo check as ModbusWrite_UpAlarmTemperature, for the lower limit. The two
                // limits are written separately, and nothing here compares one with the other.
                byte writeResult = _modbusSoldering.Write_DownAlarmTemperature(soldering.SlaveAddress, downAlarmTemperature);

                if (writeResult == downAlarmTemperature)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_HibernateTime
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="hibernateTimeUnit"></param>
        /// <param name="hibernateTime"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_HibernateTime(SolderingTs soldering, TimeUnitLevel hibernateTimeUnit, byte hibernateTime)
        {
            byte writeData = hibernateTime;

            // For minutes, the value sent is hibernateTime plus 59, so 5 becomes 64; any other
            // unit sends hibernateTime unchanged. The byte addition wraps in the default unchecked
            // context, so 200 becomes 3.
            if (hibernateTimeUnit == TimeUnitLevel.Minute)
            {
                writeData += 59;
            }
            
            bool resultBool = false;

            try
            {
                byte writeResult = _modbusSoldering.Write_HibernateTime(soldering.SlaveAddress, writeData);

                // The echo is compared with the adjusted byte, not with hibernateTime, so a minute
                // value is checked in the form it was sent.
                if (writeResult == writeData)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_ShutdownTime
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="shutdownTime"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_ShutdownTime(SolderingTs soldering, byte shutdownTime)
        {
            bool resultBool = false;

            try
            {
                // Sent as given, with no unit adjustment unlike ModbusWrite_HibernateTime, and
                // true only on an exact echo.
                byte writeResult = _modbusSoldering.Write_ShutdownTime(soldering.SlaveAddress, shutdownTime);

                if (writeResult == shutdownTime)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_Channel
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="ch"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_Channel(SolderingTs soldering, ChannelUnitLevel ch)
        {
            bool resultBool = false;

            try
            {
                // The enum is sent as its byte value, and the reply is compared with that same
                // byte.
                byte writeResult = _modbusSoldering.Write_Channel(soldering.SlaveAddress, (byte)ch);

                if (writeResult == (byte)ch)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_Ch1Temperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="ch1Temperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_Ch1Temperature(SolderingTs soldering, short ch1Temperature)
        {
            bool resultBool = false;
            
            try
            {
                // The three channel temperature methods differ only in which ModbusSoldering call
                // they make; each compares the short reply with the requested short.
                short writeResult = _modbusSoldering.Write_CH1Temperature(soldering.SlaveAddress, ch1Temperature);

                if (writeResult == ch1Temperature)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_Ch2Temperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="ch2Temperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_Ch2Temperature(SolderingTs soldering, short ch2Temperature)
        {
            bool resultBool = false;

            try
            {
                short writeResult = _modbusSoldering.Write_CH2Temperature(soldering.SlaveAddress, ch2Temperature);

                // As with channel 1, a false result cannot tell a timeout apart from a different
                // echoed value.
                if (writeResult == ch2Temperature)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_Ch3Temperature
        /// </summary>
        /// <param name="soldering"></param>
        /// <param name="ch3Temperature"></param>
        /// <returns>true : OK, false : connection-time-out, out-of-limit-value</returns>
        public bool ModbusWrite_Ch3Temperature(SolderingTs soldering, short ch3Temperature)
        {
            bool resultBool = false;

            try
            {
                short writeResult = _modbusSoldering.Write_CH3Temperature(soldering.SlaveAddress, ch3Temperature);

                // Channel 3 follows the same echo rule, so a device that clamps the value to a
                // different one makes this return false.
                if (writeResult == ch3Temperature)
                {
                    resultBool = true;
                }
            }
            catch (Exception e)
            {
                if (e is TimeoutException)
                {
                    resultBool = false;
                }
                else
                {
                    resultBool = false;
                }
            }

            return resultBool;
        }

        /// <summary>
        /// TSsetting Control - ModbusWrite_TempCalibration
        /// </summary>
        /// <param name="soldering"></param>
        /// <returns>written calibration value, 0 on error</returns>
        public byte ModbusWrite_TempCalibration(SolderingTs soldering)
        {
            // Starts at 0 so that a failed write returns 0, which means a calibration the device
            // really echoes as 0 returns the same value as a failure.
            byte resultByte = 0;

            try
            {
                // The value written is whatever TempCalibration holds on the station object at
                // call time, and the returned byte is the device's reply.
                resultByte = _modbusSoldering.Write_TempCalibration(soldering.SlaveAddress, soldering.TempCalibration);
            }
            catch (Exception)
            {
                // Every exception is swallowed here, timeouts included, and IsConnectStatus is
                // left unchanged.
                return resultByte;
            }

            return resultByte;
        }
        #endregion
    }
}
