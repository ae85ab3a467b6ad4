/*
 * Stores per-second temperature samples for one day in two kinds of file. The binary file holds
 * one Int16 per second of the day at byte offset 2 × second, so any range can be patched in place
 * by seeking. FileStream_Read_ToArray reads that file back, thinned to fit a caller's array. The
 * text file gets one appended "time = value" line per second. For the overload that takes a
 * Soldering, Convert adds an OK, NG, Closed or Sleep label. _currentSecondOut is the only state
 * carried between calls.
 */
using ZalriVo.Soldering;
using System;
using System.Linq;
using System.Text;
using System.IO;

namespace QuickStore
{
    public class TempRecordFile
    {
        #region 变数宣告
        private long _currentSecond;
        private long _currentSecondOut;

        #endregion


        #region 建构式

        /// <summary>
        /// 温度记录表
        /// </summary>
        public TempRecordFile()
        {
        }

        #endregion

        #region 记录FILE

        public bool FileStream_Write_FromArray(string fileName, Int16[] points, long beginSecond, long endSecond)
        {
            // Both bounds must lie within one day, 0 through 86399 seconds, and begin may not
            // exceed end; otherwise false is returned and the file is not touched.
            if (beginSecond < 0 || beginSecond > 24 * 60 * 60 - 1 || endSecond < 0 || endSecond > 24 * 60 * 60 - 1)
            {

                return false;
            }

            if (beginSecond > endSecond)
            {
                return false;
            }

            // Both ends are inclusive, at two bytes per second: begin 10 and end 14 give 5 samples
            // and 10 bytes.
            Int32 bytesLength = System.Convert.ToInt32(((endSecond - beginSecond + 1) * 2));
            byte[] bytesArray = new byte[bytesLength];
            int j = 0;
            // points is indexed by absolute second, so it must be at least end + 1 long; this loop
            // runs outside the try, so a shorter array throws instead of returning false.
            for (Int32 i = System.Convert.ToInt32(beginSecond); i <= endSecond; i++)
            {
                // BitConverter uses the machine's byte order, and the read method decodes with
                // BitConverter as well, so files only round-trip between machines of the same
                // endianness.
                byte[] bTemp = BitConverter.GetBytes(points[i]);//1 Int16
                bytesArray[j++] = bTemp[0];
                bytesArray[j++] = bTemp[1];
            }

            try
            {
                // OpenOrCreate keeps existing bytes, so only the range written here changes: in
                // the example above the 10 bytes land at offsets 20 through 29.
                FileStream fStream = new FileStream(fileName, FileMode.OpenOrCreate);
                Int32 beginIndex = System.Convert.ToInt32(2 * beginSecond);
                fStream.Seek(beginIndex, SeekOrigin.Begin);
                fStream.Write(bytesArray, 0, bytesArray.Length);
                fStream.Close();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// 一部分范围读取，写到Array
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="startSeconds"></param>
        /// <param name="endSeconds"></param>
        /// <param name="points"></param>
        /// <returns></returns>
        public int FileStream_Read_ToArray(string fileName, long startSeconds, long endSeconds, Int16[] points)
        {
            //清除所有Point
            Array.Clear(points, 0, points.Count());

            // totalPointLength starts as the last index of points. The loop fills slots below it,
            // and the last slot always gets the sample at endSeconds. With 101 slots and a range
            // of 0 to 3600, the step is 3600 / 100 = 36. Seconds 0, 36, …, 3564 go to slots 0 to
            // 99, second 3600 goes to slot 100, and 100 is returned: the last filled index.
            int totalPointLength = points.Count() - 1;
            long everyRangeLength;

            int deltaTotal = System.Convert.ToInt32(endSeconds - startSeconds);
            if (deltaTotal >= totalPointLength)
            {
                everyRangeLength = (endSeconds - startSeconds) / totalPointLength;
            }
            else
            {
                // A range shorter than the array is read second by second: 0 to 5 with 101 slots
                // reads seconds 0 to 4, puts second 5 in slot 5 and returns 5.
                everyRangeLength = 1;
                totalPointLength = deltaTotal;
            }

            // Equal start and end leave nothing to read, so the cleared array and 0 are returned.
            if (totalPointLength == 0)
            {
                return totalPointLength;
            }


            long fileIndex;
            byte[] bytesArray = new byte[2];
            try
            {
                using (FileStream fStream = File.Open(fileName, FileMode.Open))
                {
                    for (int i = 0; i < totalPointLength; i++)
                    {
                        // Clearing before each read means a position past the end of the file,
                        // where Read gets no bytes, yields 0 rather than the previous sample.
                        Array.Clear(bytesArray, 0, bytesArray.Count());

                        fileIndex = startSeconds + i * everyRangeLength;
                        long beginIndex = 2 * fileIndex;
                        fStream.Seek(beginIndex, SeekOrigin.Begin);
                        fStream.Read(bytesArray, 0, bytesArray.Length);
                        points[i] = BitConverter.ToInt16(bytesArray, 0);//1 Int16
                    }

                    Array.Clear(bytesArray, 0, bytesArray.Count());

                    fileIndex = endSeconds;
                    long beginIndex2 = 2 * fileIndex;
                    fStream.Seek(beginIndex2, SeekOrigin.Begin);
                    fStream.Read(bytesArray, 0, bytesArray.Length);
                    points[totalPointLength] = BitConverter.ToInt16(bytesArray, 0);//1 Int16

                    return totalPointLength;
                }//fstream
            }
            catch
            {
                // A missing file or another I/O error returns 0, with points already cleared.
                return 0;
            }
        }

        /// <summary>
        /// Writes at most one text line per second value, and a repeat of the last accepted xValue
        /// returns at once. xValue counts seconds since midnight and is stamped onto the date at
        /// the time of the call.
        /// </summary>
        public void StreamWriter_WriteLineAsync(string fileName, long xValue, Int16 yValue)
        {
            //核对
            if (_currentSecondOut == xValue)
            {
                return;
            }
            // The second is marked as written before the file is opened, which is why the catch
            // below has to undo it.
            _currentSecondOut = xValue;

            try
            {
                DateTime today = DateTime.Now;
                DateTime todayZero = new DateTime(today.Year, today.Month, today.Day);
                DateTime recordTime = todayZero.AddSeconds(xValue);
 
                //true若档案已存在,新资料会附加在档案结尾处.
                FileStream sOut = File.Open(fileName, FileMode.Append);
                StreamWriter stream = new StreamWriter(sOut);
               
                //new line
                if (xValue % 60 == 0)
                {
                    // A new minute starts with a blank separator, and every tenth minute also gets
                    // a row of asterisks; at second 3600 both are written, the blank separator
                    // first.
                    stream.WriteLineAsync("\n");
                }

                if (xValue % (600) == 0)
                {
                    stream.WriteLineAsync("**************************************************************");
                }

                //stream output
                stream.WriteLineAsync(String.Format("{0} = {1}", recordTime, yValue));
                stream.Close();
                sOut.Close();

            }
            catch
            {
                // The second counts as unwritten, so the next call for it tries again.
                _currentSecondOut = -1;
            }
        }


        /// <summary>
        /// Shares _currentSecondOut with the overload above, so a second already written by either
        /// one is skipped by both. The line is prefixed with the Convert label of soldering.
        /// </summary>
        public void StreamWriter_WriteLineAsync(string fileName, long xValue, Int16 yValue, Soldering soldering)
        {
            if (_currentSecondOut == xValue)
            {
                return;
            }
            _currentSecondOut = xValue;

            try
            {
                DateTime today = DateTime.Now;
                DateTime todayZero = new DateTime(today.Year, today.Month, today.Day);
                DateTime recordTime = todayZero.AddSeconds(xValue);
 
                FileStream sOut = File.Open(fileName, FileMode.Append);  //true若档案已存在,新资料会附加在档案结尾处.
                StreamWriter stream = new StreamWriter(sOut);
               
                if (xValue % 60 == 0)
                {
                    stream.WriteLineAsync("\n");
                }

                if (xValue % (600) == 0)
                {
                    stream.WriteLineAsync("**************************************************************");
                }

                stream.WriteLineAsync(String.Format("{0}:  {1} = {2}", Convert(soldering), recordTime, yValue));
                stream.Close();
                sOut.Close();

            }
            catch
            {
                // The second counts as unwritten, so the next call for it tries again.
                _currentSecondOut = -1;
            }
        }        

        /// <summary>
        /// The checks run in a fixed order and the first match wins. A soldering not in use or not
        /// connected gives NG, power off gives Closed, and hibernation gives Sleep. Only after
        /// those are the error flags read, and without HasError the result is OK whatever the
        /// detail flags say.
        /// </summary>
        public string Convert(Soldering soldering)
        {
            if (soldering.IsInUse == false)
            {
                return "NG";
            }

            if (soldering.IsConnectStatus == false)
            {
                return "NG";
            }

            if (soldering.PowerOn == false)
            {
                return "Closed";
            }

            if (soldering.NotHibernate == false)
            {
                return "Sleep";
            }

            SolderingWorkStatusDetail workingStatus = soldering.SolderingWorkStatusDetail;

            if (soldering.HasError==true)
            {
                if (workingStatus.HandleInsertError == true)
                {
                    return "NG";
                }

                if (workingStatus.HandleTypeError == true)
                {
                    return "NG";
                }

                // Product 1200 also treats sensor and heater short circuits as NG; for any other
                // product only the open-circuit flags do, so a short circuit alone there ends in
                // OK.
                if (soldering.ProductNumber == 1200)
                {
                    if (workingStatus.SensorOpenCircuitError == true)
                    {
                        return "NG";
                    }

                    if (workingStatus.SensorShortCircuitError == true)
                    {
                        return "NG";
                    }

                    if (workingStatus.HeaterOpenCircuitError == true)
                    {
                        return "NG";
                    }

                    if (workingStatus.HeaterShortCircuitError == true)
                    {
                        return "NG";
                    }
                }
                else
                {
                    if (workingStatus.SensorOpenCircuitError == true)
                    {
                        return "NG";
                    }

                    if (workingStatus.HeaterOpenCircuitError == true)
                    {
                        return "NG";
                    }
                }


                if (workingStatus.IsTempHigherError == true)
                {
                    return "NG";
                }

                if (workingStatus.IsTempLowerError == true)
                {
                    return "NG";
                }

                if (workingStatus.IsTempHotProtectError == true)
                {
                    return "NG";
                }

                // EsdAlarmError is never checked, so HasError with only that flag set comes out
                // OK.
                return "OK";
            }
            else
            { return "OK"; }
        }
        #endregion

    }
}
