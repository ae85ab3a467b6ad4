/*
 * Base class for the serial-number messages, whose header is the slave address followed by three
 * function bytes instead of a start address and a length. CreateFrame lays out those four bytes,
 * then any data, then the CRC over all of them.
 */
using QuickLibrary.Utility;
using System.Collections.Generic;

namespace QuickModbus.Message
{
    public abstract class ModbusSerialNumber
    {
        public byte SlaveAddress { get; set; }
        public byte FunctionCode { get; set; }
        public byte FunctionCode2 { get; set; }
        public byte FunctionCode3 { get; set; }
        /// <summary>
        /// DataLength is never written into the frame; the transport uses it only to size the read.
        /// </summary>
        public byte DataLength { get; set; }
        public byte[] Data { get; set; }
        public byte[] Crc { get; set; }
        public List<byte> Frame { get; set; }


        public List<byte> CreateFrame()
        {
            List<byte> frameBytes = new List<byte>();
            frameBytes.Add(SlaveAddress);
            frameBytes.Add(FunctionCode);
            frameBytes.Add(FunctionCode2);
            frameBytes.Add(FunctionCode3);

            if (Data != null)
            {
                frameBytes.AddRange(Data);
            }

            Crc = QuickCrc.CalculateCrc(frameBytes.ToArray());
            frameBytes.AddRange(Crc);

            return frameBytes;
        }
    }
}
