/*
 * Serial-number counterpart of IModbusMessage: three function bytes replace the start address and
 * length, so ValidateResponse_SerialNumber compares those instead.
 */
using System.Collections.Generic;

namespace QuickModbus.Message
{
    public interface IModbusSerialNumber
    {
        byte SlaveAddress { get; set; }
        byte FunctionCode { get; set; }
        byte FunctionCode2 { get; set; }
        byte FunctionCode3 { get; set; }
        byte[] Data { get; set; }
        byte[] Crc { get; set; }
        List<byte> Frame { get; set; }
    }
}
