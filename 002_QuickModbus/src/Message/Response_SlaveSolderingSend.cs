/*
 * Parses the four-byte message in which a station reports its assigned slave address: a 0xFF lead
 * byte, the address byte, then a two-byte CRC. Unlike the other replies, it has no function code
 * or data and does not derive from the message base classes.
 */
using System;
using System.IO;
using QuickLibrary.Utility;
using System.Linq;
using Unme.Common;

namespace QuickModbus.Message
{
    /// <summary>
    /// 主站新分配本機ID號回傳值
    /// 特別注意，與其他response不同，位元組數為4之資料訊息。
    /// </summary>
    public class Response_SlaveSolderingSend
    {
        public byte SlaveAddress { get; set; }
        public byte[] Crc { get; set; }


        /// <summary>
        /// 取得主站新分配的ID號。
        /// </summary>
        /// <param name="responseBytes">接收到之Byte[]陣列資料。</param>
        public void Initialize(byte[] responseBytes)
        {
            if (responseBytes == null)
            {
                throw new ArgumentNullException("responseBytes", "Argument frame cannot be null.");
            }
            else if (responseBytes.Length != 4)
            {
                throw new FormatException("Message frame does not contain enough bytes.");
            }

            // 電焊台未設定過slave id時 為ff 00 37 cf，故起始需為ff 值
            if (responseBytes[0] != 0xff)
            {
                throw new IOException("Head 0xFF.");
            }
            SlaveAddress = responseBytes[1];
            
            // The CRC is computed over only the lead byte and the address byte, then compared with
            // the last two bytes as a 16-bit value.
            Crc = QuickCrc.CalculateCrc(responseBytes.Slice(0, 2).ToArray());

            if (BitConverter.ToUInt16(responseBytes, responseBytes.Length - 2) !=
                BitConverter.ToUInt16(Crc, 0))
            {
                throw new IOException("Crc failed!");
            }
        }
    }
}
