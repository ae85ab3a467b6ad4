/*
 * Parses a serial-number reply, which must be exactly 30 bytes: the address, three function bytes,
 * 24 data bytes and two CRC bytes. The header is copied out, the data is sliced from index 4, and
 * CreateFrame recomputes the CRC over header and data for comparison with the last two bytes
 * received. A wrong length throws FormatException and a CRC mismatch throws IOException, and the
 * transport retries both.
 */
using System;
using System.IO;
using System.Linq;
using Unme.Common;

namespace QuickModbus.Message
{
    /// <summary>
    /// 特別注意，與其他response不同，位元組數不同，完成狀態才30個Ｂｙｔｅｓ。
    /// </summary>
    public class Response_SerialNumber : ModbusSerialNumber, IModbusSerialNumber
    {
        /// <summary>
        /// 對序列號這專門的使用。
        /// </summary>
        /// <param name="responseBytes"></param>
        public void Initialize(byte[] responseBytes)
        {
            if (responseBytes == null)
            {
                throw new ArgumentNullException("responseBytes", "Argument frame cannot be null.");
            }
            else if (responseBytes.Length != 30)
            {
                throw new FormatException("Message frame does not contain enough bytes.");
            }

            SlaveAddress = responseBytes[0];
            FunctionCode = responseBytes[1];
            FunctionCode2 = responseBytes[2];
            FunctionCode3 = responseBytes[3];

            Data = responseBytes.Slice(4, 24).ToArray();
            Frame = CreateFrame();

            if (BitConverter.ToUInt16(responseBytes, responseBytes.Length - 2) !=
                BitConverter.ToUInt16(Crc, 0))
            {
                throw new IOException("Crc failed!");
            }
        }
    }
}
