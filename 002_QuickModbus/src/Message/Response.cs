/*
 * Parses a received reply of the common frame kind into header fields and data, then verifies its
 * checksum. The frame length must equal six framing bytes plus the length byte at index 3; for
 * example, a length byte of 2 requires 8 bytes. The data is cut from index 4 onward. CreateFrame
 * then rebuilds the frame and CRC from the parsed fields, and the recomputed CRC must equal the
 * last two bytes received.
 */
using System;
using System.IO;
using System.Linq;
using Unme.Common;

namespace QuickModbus.Message
{
    public class Response : ModbusMessage, IModbusMessage
    {
        public void Initialize(byte[] responseBytes)
        {
            if (responseBytes == null)
            {
                throw new ArgumentNullException("responseBytes", "Argument frame cannot be null.");
            }
            else if (responseBytes.Length < 4 || responseBytes.Length != MinFrameSize + responseBytes[3])
            {
                throw new FormatException("Message frame length error.");
            }

            SlaveAddress = responseBytes[0];
            FunctionCode = responseBytes[1];
            StartAddress = responseBytes[2];
            DataLength = responseBytes[3];

            Data = responseBytes.Slice(4, DataLength).ToArray();
            Frame = CreateFrame();

            if (BitConverter.ToUInt16(responseBytes, responseBytes.Length - 2) !=
                BitConverter.ToUInt16(Crc, 0))
            {
                throw new IOException("Crc failed!");
            }
        }

        /// <summary>
        /// 最小的資料格式
        /// </summary>
        public int MinFrameSize
        {
            // 資料格式如下:
            // slave address + modbus页码func code + 起始地址 + 数据长度 + 16位CRC 
            get { return 6; }
        }
    }
}
