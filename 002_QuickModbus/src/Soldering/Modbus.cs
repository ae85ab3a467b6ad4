/*
 * Function codes placed in the second frame byte. The serial-number request also repeats its code
 * in the third and fourth bytes.
 */
namespace QuickModbus.Soldering
{
    internal static class Modbus
    {
        public const byte ReadSerialNumber  = 0x45; // 69
        public const byte ReadCoils         = 0x65; // 101
        public const byte ReadRegisters     = 0x67;
        public const byte WriteCoils        = 0x66; // 102
        public const byte WriteRegisters    = 0x68;
    }
}
