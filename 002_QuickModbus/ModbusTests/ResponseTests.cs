using System.IO;
using QuickModbus.Message;
using Xunit;

public class ResponseTests
{
    [Fact]
    public void AStationReplyIsReadAndABadCrcIsRefused()
    {
        // A reply has the layout of a write request: header, data, CRC.
        byte[] reply = new RequestWrite(1, 0x67, 6, 2, new byte[] { 0x5E, 0x01 }).Frame.ToArray();
        Assert.Equal(8, reply.Length);

        var response = new Response();
        response.Initialize(reply);
        Assert.Equal(new byte[] { 0x5E, 0x01 }, response.Data);
        Assert.Equal(6, response.StartAddress);

        reply[7] ^= 0xFF;
        Assert.Throws<IOException>(() => new Response().Initialize(reply));
        Assert.Throws<System.FormatException>(() => new Response().Initialize(new byte[] { 1, 0x67, 6, 5, 0, 0 }));
    }

    [Fact]
    public void TheFrameEndsWithTheModbusCrcLowByteFirst()
    {
        // The frame of header "1234" and data "56789" covers "123456789", whose CRC-16/MODBUS
        // check value is 0x4B37.
        byte[] frame = new RequestWrite(0x31, 0x32, 0x33, 0x34, new byte[] { 0x35, 0x36, 0x37, 0x38, 0x39 }).Frame.ToArray();
        Assert.Equal(0x37, frame[9]);
        Assert.Equal(0x4B, frame[10]);
    }
}
