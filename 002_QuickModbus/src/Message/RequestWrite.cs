/*
 * Builds a write request frame once, at construction: four header bytes, then the payload bytes,
 * then the CRC.
 */
namespace QuickModbus.Message
{
    public class RequestWrite : ModbusMessage, IModbusMessage
    {
        /// <summary>
        /// 請求向量初始化
        /// </summary>
        /// <param name="slaveAddress"></param>
        /// <param name="functionCode"></param>
        /// <param name="startAddress"></param>
        /// <param name="dataLength"></param>
        /// <param name="data"></param>
        public RequestWrite(byte slaveAddress, byte functionCode, byte startAddress, byte dataLength, byte[] data)
        {
            SlaveAddress = slaveAddress;
            FunctionCode = functionCode;
            StartAddress = startAddress;
            DataLength = dataLength;
            Data = data;
            // Frame is fixed here, so changing a property later does not change the bytes sent.
            // DataLength is taken as given and is not derived from the length of data.
            Frame = CreateFrame();
        }

    }
}
