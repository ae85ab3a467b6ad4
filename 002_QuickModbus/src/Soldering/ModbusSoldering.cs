/*
 * Exposes the soldering station's registers as typed read and write calls over one serial
 * transport. Each getter or setter fixes a start address and a byte count and goes through
 * ReadRegisters or WriteRegisters. These build a request frame, send it through
 * ModbusSerialTransport.Communication with retries, and return the data bytes of the reply.
 * Multi-byte values are packed and unpacked with BitConverter, so they travel in the host's byte
 * order. Connection and Read_SerialNumber use their own frames and transport calls. Disposing this
 * object disposes the transport, which in turn hands the serial port to the same disposal helper.
 */
using System;
using System.Linq;
using System.IO.Ports;
using Unme.Common;
using QuickModbus.IO;
using QuickModbus.Message;
namespace QuickModbus.Soldering
{
    /// <summary>
    /// Start addresses used by the methods below: 0–3 for status bytes, 4–5 and 6–7 for the two
    /// Int16 temperatures, 8–11 for the Int32 password, and 12 to 16 for single bytes. The channel
    /// temperatures sit at 17, 19 and 21, the address ID at 25 and calibration at 32.
    /// </summary>
    public class ModbusSoldering : IDisposable
    {
        /// <summary>
        /// Every call shares this transport. Its lock makes each request and its reply one
        /// uninterrupted pair.
        /// </summary>
        private ModbusSerialTransport _transport;

        /// <summary>
        /// 依照已存在的SerialPort來初始化ModbusSoldering物件。
        /// </summary>
        /// <param name="serialPort"></param>
        public ModbusSoldering(SerialPort serialPort)
        {
            // The port is only wrapped, not opened. It must be open before any call, or
            // SerialPort.Write throws InvalidOperationException, which the transport does not
            // retry.
            if (serialPort == null)
            {
                throw new ArgumentNullException("serialPort");
            }
            _transport = new ModbusSerialTransport(serialPort);
        }

        /// <summary>
        /// 物件唯讀屬性Transport
        /// </summary>
        public ModbusSerialTransport Transport
        {
            get { return _transport; }
        }

        /// <summary>
        /// 焊台連線 01 67 00 00 67
        /// </summary>
        /// <param name="slaveAddress"></param>
        public void Connection(byte slaveAddress)
        {
            // Reads one byte at address 0, so the reply is 1 + 6 = 7 bytes, the fixed size that
            // the transport's Connection reads. Only the CRC of that reply is checked, not its
            // header.
            RequestRead request = new RequestRead(slaveAddress, Modbus.ReadRegisters, 0, 1);
            Transport.Connection(request);
        }

        /// <summary>
        /// 讀取序列號 30 45 45 45 億(69)兆(69)萬(69)千(1)
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <returns></returns>
        public byte[] Read_SerialNumber(byte slaveAddress)
        {
            // The same function value fills all three function bytes. The request's DataLength of
            // 24 makes the transport read 30 bytes, and retries of 1 allows two exchanges before
            // the exception reaches the caller.
            RequestRead_SerialNumber request = new RequestRead_SerialNumber(slaveAddress, Modbus.ReadSerialNumber, Modbus.ReadSerialNumber, Modbus.ReadSerialNumber);
            Response_SerialNumber response = Transport.SerialNumber_Communication(request, 1);
            // Returns the 24 data bytes that lie between the four header bytes and the CRC.
            return response.Data.ToArray();
        }

        /// <summary>
        /// 讀取焊台全部資料
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>35個Bytes資料。</returns>
        public byte[] Read_AllBytes(byte slaveAddress)
        {
            byte startAddress = 0;
            // Covers addresses 0 to 34, so the reply frame is 35 + 6 = 41 bytes.
            byte dataLength = 35;
            return ReadRegisters(slaveAddress, startAddress, dataLength);
        }

        /// <summary>
        /// 讀取焊台之DataGrid List資料
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>23個Bytes資料。</returns>
        public byte[] Read_Bytes_ForDataGrid(byte slaveAddress)
        {
            byte startAddress = 0;
            // 23 bytes span addresses 0 to 22, ending with the last byte of the third channel
            // temperature at 21–22.
            byte dataLength = 23;
            return ReadRegisters(slaveAddress, startAddress, dataLength);
        }

        /// <summary>
        /// 讀取焊台溫度、警報溫度、電源、總數、閒置時間等資料
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        public byte[] Read_AllTemperature(byte slaveAddress)
        {
            byte startAddress = 4;
            // Starts at 4 and ends at 22, skipping the four status bytes. The values arrive raw,
            // and the caller must split them by offset.
            byte dataLength = 19;
            return ReadRegisters(slaveAddress, startAddress, dataLength);
        }

        /// <summary>
        /// 讀取焊台共4位元資料。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>4個Bytes資料。</returns>
        public byte[] Read_AllStatus(byte slaveAddress)
        {
            byte startAddress = 0;
            // Addresses 0–3. The setters below write only the first three of these.
            byte dataLength = 4;
            return ReadRegisters(slaveAddress, startAddress, dataLength);
        }

        /// <summary>
        /// 狀態0寫入並讀取else等資料。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <param name="statusByte0"></param>
        /// <returns>1個Byte。</returns>
        public byte Write_StatusByte0(byte slaveAddress,byte statusByte0 )
        {
            byte startAddress = 0;
            byte dataLength = 1;
            byte[] data = new byte[1] { statusByte0 };
            // The returned byte is the data byte of the device's reply. The reply's header must
            // echo this request's address, function, start address and length, or the transport
            // retries.
            byte[] response = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return response[0];
        }

        /// <summary>
        /// 狀態1寫入並讀取else等資料。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <param name="statusByte1"></param>
        /// <returns>1個Byte。</returns>
        public byte Write_StatusByte1(byte slaveAddress, byte statusByte1)
        {
            byte startAddress = 1;
            byte dataLength = 1;
            byte[] data = new byte[1] { statusByte1 };
            byte[] response = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return response[0];
        }

        /// <summary>
        /// 狀態2寫入並讀取else等資料。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <param name="statusByte2"></param>
        /// <returns>1個Byte。</returns>
        public byte Write_StatusByte2(byte slaveAddress, byte statusByte2)
        {
            byte startAddress = 2;
            byte dataLength = 1;
            byte[] data = new byte[1] { statusByte2 };
            byte[] response = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return response[0];
        }

        /// <summary>
        /// 讀取焊台目前溫度，其為Int16格式。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int16數值</returns>
        public Int16 Read_CurrentTemperature(byte slaveAddress)
        {
            byte startAddress = 4;
            byte dataLength = 2;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            // BitConverter reads buffer[0] and buffer[1] in host byte order, low byte first on a
            // little-endian machine. For example, the bytes 0x2C 0x01 give 300.
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 讀取焊台設定溫度，其為Int16格式。
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int16數值</returns>
        public Int16 Read_SettingTemperature(byte slaveAddress)
        {
            byte startAddress = 6;
            byte dataLength = 2;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            // The setting temperature sits at 6–7, right after the current temperature at 4–5.
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 編輯焊台設定溫度，其為Int16格式。
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="settingTemp"></param>
        public Int16 Write_SettingTemperature(byte slaveAddress, Int16 settingTemp)
        {
            byte startAddress = 6;
            byte dataLength = 2;
            // GetBytes of an Int16 yields exactly two bytes, which matches dataLength 2. For
            // example, 350 becomes 0x5E 0x01 on a little-endian host.
            byte[] data = BitConverter.GetBytes(settingTemp);
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            // The result is the value the device echoes back, not the argument, so callers get
            // what the device reported.
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 讀取登入密碼
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int32數值</returns>
        public Int32 Read_Password(byte slaveAddress)
        {
            byte startAddress = 8;
            byte dataLength = 4;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            // The four bytes at 8–11 form one Int32, again in host byte order.
            return BitConverter.ToInt32(buffer, 0);
        }


        /// <summary>
        /// 編輯登入密碼
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="password"></param>
        public Int32 Write_Password(byte slaveAddress, Int32 password)
        {
            byte startAddress = 8;
            byte dataLength = 4;
            // GetBytes of an Int32 gives four bytes, which matches dataLength 4.
            byte[] data = BitConverter.GetBytes(password);
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return BitConverter.ToInt32(buffer, 0);
        }

        /// <summary>
        /// 讀取高溫警示
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        public Byte Read_UpAlarmTemperature(byte slaveAddress)
        {
            // Addresses 12 to 16 each hold one byte. This getter and the one-byte getters and
            // setters after it differ only in start address, and they return the byte unchanged,
            // with no scaling or sign.
            byte startAddress = 12;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }

        /// <summary>
        /// 編輯高溫警示
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public byte Write_UpAlarmTemperature(byte slaveAddress, Byte value)
        {
            byte startAddress = 12;
            byte dataLength = 1;
            byte[] data = new byte[1] { value };
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return buffer[0];
        }

        /// <summary>
        /// 讀取低溫溫度警示
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值</returns>
        public Byte Read_DownAlarmTemperature(byte slaveAddress)
        {
            byte startAddress = 13;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 編輯低溫警示
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public byte Write_DownAlarmTemperature(byte slaveAddress, Byte value)
        {
            byte startAddress = 13;
            byte dataLength = 1;
            byte[] data = new byte[1] { value };
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);

            return buffer[0];
        }


        /// <summary>
        /// 讀取休眠時間
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值</returns>
        public Byte Read_HibernateTime(byte slaveAddress)
        {
            byte startAddress = 14;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 編輯休眠時間
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public byte Write_HibernateTime(byte slaveAddress, Byte value)
        {
            byte startAddress = 14;
            byte dataLength = 1;
            byte[] data = new byte[1] { value };
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);

            return buffer[0];
        }


        /// <summary>
        /// 讀取關機等時間
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值</returns>
        public Byte Read_ShutdownTime(byte slaveAddress)
        {
            byte startAddress = 15;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 編輯關機等時間
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public byte Write_ShutdownTime(byte slaveAddress, Byte value)
        {
            byte startAddress = 15;
            byte dataLength = 1;
            byte[] data = new byte[1] { value };
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);

            return buffer[0];
        }


        /// <summary>
        /// 讀取頻道
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值</returns>
        public Byte Read_Channel(byte slaveAddress)
        {
            byte startAddress = 16;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 編輯頻道
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public byte Write_Channel(byte slaveAddress, Byte value)
        {
            byte startAddress = 16;
            byte dataLength = 1;
            byte[] data = new byte[1] { value };
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);

            return buffer[0];
        }

        /// <summary>
        /// 讀取噴嘴1
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int16數值</returns>
        public Int16 Read_CH1Temperature(byte slaveAddress)
        {
            // The three channel temperatures take two bytes each, at 17–18, 19–20 and 21–22, so
            // their start addresses step by 2.
            byte startAddress = 17;
            byte dataLength = 2;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 編輯噴嘴1
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public Int16 Write_CH1Temperature(byte slaveAddress, Int16 value)
        {
            byte startAddress = 17;
            byte dataLength = 2;
            byte[] data = BitConverter.GetBytes(value);
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 讀取噴嘴2
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int16數值</returns>
        public Int16 Read_CH2Temperature(byte slaveAddress)
        {
            byte startAddress = 19;
            byte dataLength = 2;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 編輯噴嘴2
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public Int16 Write_CH2Temperature(byte slaveAddress, Int16 value)
        {
            byte startAddress = 19;
            byte dataLength = 2;
            byte[] data = BitConverter.GetBytes(value);
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 讀取噴嘴3
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Int16數值</returns>
        public Int16 Read_CH3Temperature(byte slaveAddress)
        {
            byte startAddress = 21;
            byte dataLength = 2;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);
            return BitConverter.ToInt16(buffer, 0);
        }

        /// <summary>
        /// 編輯噴嘴3
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="value"></param>
        public Int16 Write_CH3Temperature(byte slaveAddress, Int16 value)
        {
            byte startAddress = 21;
            byte dataLength = 2;
            byte[] data = BitConverter.GetBytes(value);
            byte[] buffer = WriteRegisters(slaveAddress, startAddress, dataLength, data);
            return BitConverter.ToInt16(buffer, 0);
        }



        /// <summary>
        /// 讀取位址
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值</returns>
        public Byte Read_AddressID(byte slaveAddress)
        {
            // Address 25 is only read here; no setter in this class writes it.
            byte startAddress = 25;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 讀取焊台溫度校正狀態
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <returns>傳回Byte數值。</returns>
        public Byte Read_TempCalibrationStatus(byte slaveAddress)
        {
            // The calibration status shares address 32 with the calibration write, whose first
            // data byte lands there.
            byte startAddress = 32;
            byte dataLength = 1;
            byte[] buffer = ReadRegisters(slaveAddress, startAddress, dataLength);

            return buffer[0];
        }


        /// <summary>
        /// 噴嘴溫度校正
        /// </summary>
        /// <param name="slaveAddress">從站ID號</param>
        /// <param name="value">Int16數值，可為正負整數</param>
        /// <returns>校正結果狀態值，1為校正OK；0為校正錯誤。</returns>
        public Byte Write_TempCalibration(byte slaveAddress, Int16 value)
        {
            byte startAddress = 32;
            byte dataLength = 3;
            byte[] buffer = BitConverter.GetBytes(value);
            // The payload is a fixed leading byte followed by the two bytes of the signed offset,
            // three bytes in all to match dataLength 3. For example, -5 gives 0x95 0xFB 0xFF on a
            // little-endian host.
            byte[] data = new byte[] { 0x95, buffer[0], buffer[1] };
            byte[] response = WriteRegisters(slaveAddress, startAddress, dataLength, data);

            // Only the first byte of the reply's three data bytes is returned.
            return response[0];
        }




        /// <summary>
        /// 最底層之讀取資料。
        /// </summary>
        /// <param name="slaveAddress">站台ID號</param>
        /// <param name="startAddress">起始位址</param>
        /// <param name="dataLength">讀取之長度</param>
        /// <returns>回傳byte[]陣列格式。</returns>
        public byte[] ReadRegisters(byte slaveAddress, byte startAddress, byte dataLength)
        {
            // The read frame carries no payload, only the header and the CRC. The reply is
            // expected to hold dataLength data bytes plus six framing bytes.
            RequestRead request = new RequestRead(slaveAddress, Modbus.ReadRegisters, startAddress, dataLength);
            // A retries value of 2 permits up to three exchanges before a recoverable error is
            // rethrown.
            Response response = Transport.Communication(request, 2);
            return response.Data.ToArray();
        }

        /// <summary>
        /// 最底層之寫入資料。
        /// </summary>
        /// <param name="slaveAddress">站台ID號</param>
        /// <param name="startAddress">起始位址</param>
        /// <param name="dataLength">寫入之長度</param>
        /// <param name="data">寫入之資料</param>
        /// <returns>回傳byte[]陣列格式。</returns>
        public byte[] WriteRegisters(byte slaveAddress, byte startAddress, byte dataLength, byte[] data)
        {
            // The caller's data array is placed after the four header bytes. dataLength is passed
            // separately, and it alone sets how many bytes the reply must contain.
            RequestWrite request = new RequestWrite(slaveAddress, Modbus.WriteRegisters, startAddress, dataLength, data);
            Response response = Transport.Communication(request, 2);
            return response.Data.ToArray();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Only the transport is released, and only on explicit disposal.
                DisposableUtility.Dispose(ref _transport);
            }
        }
    }
}
