/*
 * Lets the transport send, parse and validate messages of the common frame kind through one set of
 * header, data and frame properties.
 */
using System.Collections.Generic;

namespace QuickModbus.Message
{
    public interface IModbusMessage
    {
        byte SlaveAddress { get; set; }
        byte FunctionCode { get; set; }
        byte StartAddress { get; set; }
        byte DataLength { get; set; }
        byte[] Data { get; set; }
        byte[] Crc { get; set; }
        List<byte> Frame { get; set; }
    }
    
}
