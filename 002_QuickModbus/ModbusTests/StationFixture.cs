using System;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Threading;

/// <summary>
/// Starts the station stand-in (stubs/SolderingStation, slave address 1) on one end of a socat
/// pseudo-terminal pair; the tests talk to it over a real SerialPort on the other end. Mono opens a
/// pseudo-terminal only with stubs/ptyioctl preloaded, as test.sh does.
/// </summary>
public class StationFixture : IDisposable
{
    private readonly Process _socat, _station;
    public readonly SerialPort Port;

    public StationFixture()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(dir);
        _socat = Process.Start("socat", string.Format("pty,raw,echo=0,link={0}/station pty,raw,echo=0,link={0}/manager", dir));
        for (int i = 0; i < 50 && !File.Exists(dir + "/manager"); i++) Thread.Sleep(100);
        string exe = Path.Combine(Path.GetDirectoryName(typeof(StationFixture).Assembly.Location), "SolderingStation.exe");
        _station = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" {1}/station 1", exe, dir))
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
        _station.StandardOutput.ReadLine();
        Port = new SerialPort(dir + "/manager", 9600) { ReadTimeout = 500, WriteTimeout = 500 };
        Port.Open();
    }

    public void Announce()
    {
        _station.StandardInput.WriteLine();
    }

    public void Dispose()
    {
        Port.Close();
        _station.Kill();
        _socat.Kill();
    }
}
