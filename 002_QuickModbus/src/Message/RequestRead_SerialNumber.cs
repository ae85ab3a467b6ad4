/*
 * Builds the serial-number request: the slave address and three function bytes, followed by the
 * CRC.
 */
namespace QuickModbus.Message
{
    public class RequestRead_SerialNumber : ModbusSerialNumber, IModbusSerialNumber
    {
        /// <summary>
        /// 對序列號這專門的使用。
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="functionCode"></param>
        /// <param name="functionCode2"></param>
        /// <param name="functionCode3"></param>
        public RequestRead_SerialNumber(byte slaveAddress, byte functionCode, byte functionCode2, byte functionCode3)
        {
            SlaveAddress = slaveAddress;
            FunctionCode = functionCode;
            FunctionCode2 = functionCode2;
            FunctionCode3 = functionCode3;
            // 24 is not sent. The transport adds six to it and reads a 30-byte reply.
            DataLength = 24;

            Frame = CreateFrame();
        }
    }
}
