/*
 * Exercises ModbusSoldering against the station process that StationFixture runs at slave address
 * 1: a read and write round trip, a timeout from an address nobody answers, and reading an address
 * the station sends unasked. All three tests share one fixture and so one open port.
 */
using System;
using System.Text;
using QuickModbus.Soldering;
using Xunit;

public class StationTests : IClassFixture<StationFixture>
{
    private readonly StationFixture _fixture;
    private readonly ModbusSoldering _modbus;

    public StationTests(StationFixture fixture)
    {
        _fixture = fixture;
        _modbus = new ModbusSoldering(fixture.Port);
    }

    [Fact]
    public void ReadsTheSerialNumberAndReadsAndWritesTheSettingTemperature()
    {
        Assert.StartsWith("TS1200", Encoding.ASCII.GetString(_modbus.Read_SerialNumber(1)));
        Assert.Equal(350, _modbus.Write_SettingTemperature(1, 350));
        Assert.Equal(350, _modbus.Read_SettingTemperature(1));
    }

    [Fact]
    public void AStationThatDoesNotAnswerEndsInATimeoutAfterTheRetries()
    {
        Assert.Throws<TimeoutException>(() => _modbus.Read_SettingTemperature(9));
    }

    [Fact]
    public void TheAddressAStationSendsIsRead()
    {
        // Announce makes the station send its address before the read below waits for it.
        _fixture.Announce();
        Assert.Equal(1, _modbus.Transport.Read_Address_SlaveSolderingSend().SlaveAddress);
    }
}
