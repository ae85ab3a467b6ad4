/*
 * STAND-IN for a TS soldering station (a device these machines lack); not part of the product.
 * Opens one end of a pseudo-terminal pair (socat) and answers the Modbus RTU requests that
 * QuickModbus.Soldering.ModbusSoldering sends: 0x45 serial number (24 ASCII bytes), 0x67/0x68 read
 * and write registers, 0x65/0x66 read and write coils. Replies are
 * [address, code, start, length, data..., CRC]. Frames with a bad CRC or for another address get
 * no reply. A line on stdin makes it send the 4-byte slave-address message [0xFF, address, CRC].
 * The current temperature (registers 4-5) moves 10 degrees toward the setting (6-7) on each read.
 *
 *   mono SolderingStation.exe <pty path> [slave address, default 1] [serial number, default TS1200-...]
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using QuickLibrary.Utility;

namespace SolderingStation
{
    public static class Program
    {
        private static readonly byte[] Registers = new byte[256];
        private static readonly byte[] Coils = new byte[256];
        private static byte _address = 1;
        private static byte[] _serialNumber;
        private static FileStream _port;

        public static void Main(string[] args)
        {
            if (args.Length > 1) _address = byte.Parse(args[1]);
            string serial = args.Length > 2 ? args[2] : "TS1200-" + _address.ToString("D8");
            _serialNumber = Encoding.ASCII.GetBytes(serial.PadRight(24).Substring(0, 24));
            Int16Set(4, 25); Int16Set(6, 200); Registers[12] = 20; Registers[13] = 20;
            Registers[14] = 5; Registers[15] = 240; Int16Set(17, 210); Int16Set(19, 220); Int16Set(21, 230);
            Registers[25] = _address;

            _port = new FileStream(args[0], FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
            new Thread(() => { while (Console.ReadLine() != null) Send(Frame(new byte[] { 0xFF, _address })); }) { IsBackground = true }.Start();
            Console.WriteLine("station {0} ({1}) on {2}", _address, serial.Trim(), args[0]);

            var input = new List<byte>();
            var buffer = new byte[256];
            int count;
            while ((count = _port.Read(buffer, 0, buffer.Length)) > 0)
            {
                for (int i = 0; i < count; i++) input.Add(buffer[i]);
                while (input.Count >= 4)
                {
                    byte code = input[1];
                    bool write = code == 0x66 || code == 0x68;
                    if (code != 0x45 && code != 0x65 && code != 0x67 && !write) { input.RemoveAt(0); continue; }
                    int length = 6 + (write ? input[3] : 0);
                    if (input.Count < length) break;
                    byte[] frame = input.GetRange(0, length).ToArray();
                    if (!CrcOk(frame)) { input.RemoveAt(0); continue; }
                    input.RemoveRange(0, length);
                    if (frame[0] == _address) Answer(frame);
                }
            }
        }

        private static void Answer(byte[] frame)
        {
            var reply = new List<byte>(frame.Header());
            if (frame[1] == 0x45)
            {
                reply.AddRange(_serialNumber);
            }
            else
            {
                byte[] store = frame[1] == 0x65 || frame[1] == 0x66 ? Coils : Registers;
                int start = frame[2], length = frame[3];
                if (frame[1] == 0x68 || frame[1] == 0x66) Array.Copy(frame, 4, store, start, Math.Min(length, 256 - start));
                if (store == Registers && start <= 4 && start + length > 4) Heat();
                for (int i = 0; i < length; i++) reply.Add(store[(start + i) & 0xFF]);
            }
            Send(Frame(reply.ToArray()));
        }

        private static byte[] Header(this byte[] frame)
        {
            return new[] { frame[0], frame[1], frame[2], frame[3] };
        }

        private static void Heat()
        {
            int current = BitConverter.ToInt16(Registers, 4), setting = BitConverter.ToInt16(Registers, 6);
            Int16Set(4, current + Math.Max(-10, Math.Min(10, setting - current)));
        }

        private static void Int16Set(int index, int value)
        {
            Array.Copy(BitConverter.GetBytes((Int16)value), 0, Registers, index, 2);
        }

        private static bool CrcOk(byte[] frame)
        {
            byte[] body = new byte[frame.Length - 2];
            Array.Copy(frame, body, body.Length);
            byte[] crc = QuickCrc.CalculateCrc(body);
            return crc[0] == frame[frame.Length - 2] && crc[1] == frame[frame.Length - 1];
        }

        private static byte[] Frame(byte[] body)
        {
            var frame = new List<byte>(body);
            frame.AddRange(QuickCrc.CalculateCrc(body));
            return frame.ToArray();
        }

        private static void Send(byte[] frame)
        {
            lock (_port)
            {
                _port.Write(frame, 0, frame.Length);
                _port.Flush();
            }
        }
    }
}
