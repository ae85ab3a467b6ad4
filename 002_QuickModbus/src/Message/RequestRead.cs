/*
 * Builds a read request frame at construction: slave address, function code, start address and
 * byte count, followed by the CRC, with no payload.
 */
namespace QuickModbus.Message
{
    public class RequestRead : ModbusMessage, IModbusMessage
    {
        /// <summary>
        /// 請求讀取初始化
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="functionCode"></param>
        /// <param name="startAddress"></param>
        /// <param name="dataLength"></param>
        public RequestRead(byte slaveAddress, byte functionCode, byte startAddress, byte dataLength)
        {
            SlaveAddress = slaveAddress;
            FunctionCode = functionCode;
            StartAddress = startAddress;
            DataLength = dataLength;
            
            // Data stays null, so only the header and the CRC are sent.
            Frame = CreateFrame();
        }

    }
}
