/*
 * Holds the header fields, payload and CRC that request and response messages share, and assembles
 * them into one byte frame. Subclasses fill the fields and then call CreateFrame to set Frame.
 */
using QuickLibrary.Utility;
using System.Collections.Generic;

namespace QuickModbus.Message
{
    public abstract class ModbusMessage
    {
        public byte SlaveAddress { get; set; }
        public byte FunctionCode { get; set; }
        public byte StartAddress { get; set; }
        public byte DataLength { get; set; }
        public byte[] Data { get; set; }
        public byte[] Crc { get; set; }
        public List<byte> Frame { get; set; } 

        public List<byte> CreateFrame()
        {
            List<byte> frameBytes = new List<byte>();
            frameBytes.Add(SlaveAddress);
            frameBytes.Add(FunctionCode);
            frameBytes.Add(StartAddress);
            frameBytes.Add(DataLength);

            if (Data != null)
            {
                frameBytes.AddRange(Data);
            }

            // The CRC covers the four header bytes plus any payload. It is also kept in Crc, which
            // the response classes compare against the checksum they received.
            Crc = QuickCrc.CalculateCrc(frameBytes.ToArray());
            frameBytes.AddRange(Crc);

            return frameBytes;
        }

    }
}
