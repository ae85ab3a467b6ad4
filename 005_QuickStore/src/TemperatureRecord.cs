/*
 * Keeps one day of per-second temperatures for one slave address in an 86400-entry RAM buffer and
 * flushes it to disk through TempRecordFile. WriteRam stores each sample and widens the run range.
 * WriteFile appends the text line, then writes the pending slice to the binary day file once six
 * seconds are pending or the day's last second is reached. SetDayFileName and SetDayOutputFileName
 * must run before WriteFile, or its writes fail and report nothing. ReadRam thins a range of the
 * buffer into a caller's array.
 */
using ZalriVo.Soldering;
using System;
using System.Linq;
using System.IO;

namespace QuickStore
{
    public class TemperatureRecord
    {
        #region 变数宣告

        private long _currentSecond;
        private short[] _recordPoints;
        private long _runBeginSeconds;
        private long _runEndSeconds;
        /// <summary>
        /// Marks the first buffered second not yet flushed to the binary file; it moves to one past
        /// _runEndSeconds after each successful flush.
        /// </summary>
        private long _writeBeginSeconds;
        private byte _slaveAddress;
        private TempRecordFile _recordFile;
        private string _dayFileName;
        private string _dayOutputFileName;

        #endregion

        #region 建构式
        /// <summary>
        /// 温度记录表
        /// </summary>
        /// <param name="slaveAddress"></param>
        public TemperatureRecord(byte slaveAddress)
        {
            _slaveAddress = slaveAddress;
            _recordPoints = new short[24 * 60 * 60];
            _recordFile = new TempRecordFile();

            InitializeRunSeconds();
        }

        public void InitializeRunSeconds()
        {
            // Begin starts at the day's last second and end at 0, so the first WriteRam sets both
            // to its own second and makes it the first one to flush.
            _runBeginSeconds = 24 * 60 * 60 - 1;
            _writeBeginSeconds = 24 * 60 * 60 - 1;
            _runEndSeconds = 0;
        }

        public void SetDayFileName(string dayFolder)
        {
            // The slave address is appended as a decimal number with no separator, so for the file
            // to sit inside a folder, dayFolder has to end with a path separator.
            _dayFileName = dayFolder + _slaveAddress;
        }

        public void SetDayOutputFileName(string dayFolder)
        {
            _dayOutputFileName = dayFolder + _slaveAddress;
        }

        public void InitializeRam_SecondRecord()
        {
        }

        #endregion

        #region 记录RAM

        /// <summary>
        /// 是否档案已存在
        /// </summary>
        /// <param name="dayFolder"></param>
        /// <param name="isExists"></param>
        /// <returns></returns>
        public string CheckFileExists(string dayFolder, ref bool isExists)
        {
            // Builds the same name as SetDayFileName without storing it; isExists tells whether
            // that file is already on disk.
            string fileName = dayFolder + _slaveAddress;
            if (File.Exists(fileName) == false)
            {
                isExists = false;
            }
            else
            {
                isExists = true;
            }

            return fileName;
        }

        public void WriteRam(long nowSeconds, Int16 currentTemperature)
        {
            // nowSeconds indexes the buffer directly, so it must lie within 0 to 86399 or the
            // write throws IndexOutOfRangeException.
            _currentSecond = nowSeconds;

            if (nowSeconds < _runBeginSeconds)
            {
                _runBeginSeconds = nowSeconds;
            }

            if (nowSeconds > _runEndSeconds)
            {
                _runEndSeconds = nowSeconds;
            }

            // Begin equals end only while the run holds a single second, and that second then
            // becomes the first one to flush.
            if (_runBeginSeconds == _runEndSeconds)
            {
                _writeBeginSeconds = nowSeconds;
            }

            _recordPoints[_currentSecond] = currentTemperature;
        }

        /// <summary>
        /// 读档案部分範围到Array
        /// </summary>
        /// <param name="startSeconds"></param>
        /// <param name="endSeconds"></param>
        /// <param name="points"></param>
        /// <returns></returns>
        public int ReadRam(long startSeconds, long endSeconds, Int16[] points)
        {
            // Uses the same thinning as TempRecordFile.FileStream_Read_ToArray, but it has no try,
            // so a range past 86399 throws rather than returning 0.
            Array.Clear(points, 0, points.Count());

            int totalPointLength = points.Count() - 1;
            long everyRangeLength;

            int deltaTotal = Convert.ToInt32(endSeconds - startSeconds);
            if (deltaTotal >= totalPointLength)
            {
                everyRangeLength = (endSeconds - startSeconds) / totalPointLength;
            }
            else
            {
                everyRangeLength = 1;
                totalPointLength = deltaTotal;
            }

            if (totalPointLength == 0)
            {
                return totalPointLength;
            }

            long fileIndex;
            for (int i = 0; i < totalPointLength; i++)
            {
                fileIndex = startSeconds + i * everyRangeLength;
                points[i] = _recordPoints[fileIndex];

            }

            fileIndex = endSeconds;
            points[totalPointLength] = _recordPoints[fileIndex];


            return totalPointLength;

        }

        #endregion

        #region 记录FILE

        public void WriteFile_FromRecordPoints()
        {
            // Flushes the pending range without moving _writeBeginSeconds and ignores the result;
            // right after a WriteFile flush the begin is past the end, so validation fails and
            // nothing is written.
            _recordFile.FileStream_Write_FromArray(_dayFileName, _recordPoints, _writeBeginSeconds, _runEndSeconds);
        }

        /// <summary>
        /// file: write to file, interval 5 seconds
        /// </summary>
        /// <param name="xValue"></param>
        /// <param name="yValue"></param>
        public void WriteFile(long xValue, Int16 yValue)
        {
            //每秒纪录温度到档案
            _recordFile.StreamWriter_WriteLineAsync(_dayOutputFileName, xValue, yValue);

            // Pending seconds are flushed at the day's final second, or once runEnd − writeBegin
            // reaches 5. With writeBegin 100 and runEnd 105, seconds 100 to 105 are written as 12
            // bytes at offset 200, and writeBegin becomes 106.
            if (_runEndSeconds == 24 * 60 * 60 - 1)
            {
                if (_recordFile.FileStream_Write_FromArray(_dayFileName, _recordPoints, _writeBeginSeconds, _runEndSeconds))
                {
                    // After the final-second flush writeBegin is 86400, so later calls that day
                    // fail validation and write nothing more.
                    _writeBeginSeconds = _runEndSeconds + 1;
                }
            }
            else if (_runEndSeconds - _writeBeginSeconds >= 5)
            {
                // A failed write leaves writeBegin unchanged, so the next call retries with a
                // wider range.
                if (_recordFile.FileStream_Write_FromArray(_dayFileName, _recordPoints, _writeBeginSeconds, _runEndSeconds))
                {
                    _writeBeginSeconds = _runEndSeconds + 1;
                }
            }
        }

        /// <summary>
        /// Flushes exactly as the overload above; only the text line differs, carrying the Convert
        /// label of soldering.
        /// </summary>
        public void WriteFile(long xValue, Int16 yValue, Soldering soldering)
        {
            //每秒纪录温度到档案
            _recordFile.StreamWriter_WriteLineAsync(_dayOutputFileName, xValue, yValue, soldering);

            if (_runEndSeconds == 24 * 60 * 60 - 1)
            {
                if (_recordFile.FileStream_Write_FromArray(_dayFileName, _recordPoints, _writeBeginSeconds, _runEndSeconds))
                {
                    _writeBeginSeconds = _runEndSeconds + 1;
                }
            }
            else if (_runEndSeconds - _writeBeginSeconds >= 5)
            {
                if (_recordFile.FileStream_Write_FromArray(_dayFileName, _recordPoints, _writeBeginSeconds, _runEndSeconds))
                {
                    _writeBeginSeconds = _runEndSeconds + 1;
                }
            }
        }

        #endregion

        #region 成员属性

        /// <summary>
        /// WriteRam and ReadRam index the buffer by second, so a replacement needs 86400 entries;
        /// the run range is not reset.
        /// </summary>
        public short[] RecordPoints
        {
            get { return _recordPoints; }
            set { _recordPoints = value; }
        }

        public long RunBeginSecond
        {
            get { return _runBeginSeconds; }
            set { _runBeginSeconds = value; }
        }

        public byte SlaveAddress
        {
            get { return _slaveAddress; }
            set { _slaveAddress = value; }
        }

        public TempRecordFile RecordFile
        {
            get { return _recordFile; }
            set { _recordFile = value; }
        }


        public string DayFileName
        {
            get { return _dayFileName; }
            set { _dayFileName = value; }
        }

        public string DayOutputFileName
        {
            get { return _dayOutputFileName; }
            set { _dayOutputFileName = value; }
        }

        #endregion
    }


}
