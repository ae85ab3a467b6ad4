/*
 * Builds the manager's business logic once against an Effort database seeded with one super
 * administrator and three stations at addresses 1 to 3, and against the serial port where only
 * address 1 answers. The tests drive the same workers the windows start: finding stations, reading
 * and writing settings, recording temperatures to the day file, checking alarms, taking an
 * announcing station into use and disconnecting silent ones. Because the tests share this fixture,
 * each first sets the connection state of the stations it uses through Station.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using BriteTra.QuickWorker;
using BriteTra.ViewModel;
using QuickLibrary.Utility;
using QuickStore;
using Xunit;
using ZalriVo.QuickContext;
using ZalriVo.Soldering;
using ZalriVo.User;

/// <summary>
/// The manager's model as App builds it (BusinessLogic, Load, Initialize), on the Effort stand-in
/// for LocalDB (set after BusinessLogic has set its own connection string) and on the serial port
/// that the station stand-in (slave address 1) answers; stations 2 and 3 stay silent.
/// </summary>
public class ManagerFixture : StationFixture
{
    public readonly BusinessLogic Logic;

    public ManagerFixture()
    {
        // The fixture's own port is closed so that BusinessLogic can open the same device through
        // its QuickSerialPort settings.
        Port.Close();
        // The program runs from its folder, where the alarm sound lies.
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
        Logic = new BusinessLogic();
        QuickContextSoldering.ConnectionString = "name=soldering";
        using (var context = new QuickContextSoldering())
        {
            // The password "000000" is stored only as its salted hash; the login test checks it
            // against this salt.
            string salt = QuickEncryptPassWord.CreateSalt();
            context.UserLogins.Add(new UserLogin { UserLoginId = 1, UserName = "Admin", UserSalt = salt,
                UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt), LoginOnTime = DateTime.Now,
                UserAuthority = UserAuthorityLevel.UserAuthoritySuperAdministrator });
            var category = new Category { CategoryId = 1, CategoryName = "Soldering" };
            // Stations get ids and slave addresses 1, 2 and 3, each with its own work-status
            // detail row.
            for (byte i = 1; i < 4; i++)
            {
                category.Products.Add(new SolderingTs { ProductId = i, SlaveAddress = i, CategoryId = 1, CategoryName = "Soldering",
                    SolderingWorkStatusDetail = new SolderingWorkStatusDetail { SolderingWorkStatusDetailId = i } });
            }
            context.Categories.Add(category);
            context.SaveChanges();
        }
        Logic.QuickSerialPort.PortName = Port.PortName;
        Logic.QuickSerialPort.BaudRate = 9600;
        Logic.QuickSerialPort.Timeout = 300;
        Logic.QuickSerialPort.SaveToSetting();
        Logic.Load();
        Logic.Initialize();
    }

    public SolderingTs Station(byte address, bool isConnected)
    {
        // Sets IsInUse and IsConnectStatus to the same flag, so a test starts from a known state
        // whatever earlier tests left.
        SolderingTs station = Logic.QuickSolderings.Solderings.Single(s => s.SlaveAddress == address);
        station.IsInUse = isConnected;
        station.IsConnectStatus = isConnected;
        return station;
    }

    /// <summary>
    /// Runs the workers as the windows run theirs, for the given time, then cancels them and
    /// waits until they have ended.
    /// </summary>
    public void RunWorkers(int milliseconds, params Action<BackgroundWorker>[] works)
    {
        // Each work gets its own cancellable BackgroundWorker and receives that worker, so it has
        // to watch CancellationPending to end.
        var workers = works.Select(work =>
        {
            var worker = new BackgroundWorker { WorkerSupportsCancellation = true };
            worker.DoWork += (sender, e) => work(worker);
            worker.RunWorkerAsync();
            return worker;
        }).ToList();
        // After the given time every worker is asked to stop, and the loop then polls every 50 ms
        // with no time limit until none is busy.
        Thread.Sleep(milliseconds);
        workers.ForEach(worker => worker.CancelAsync());
        while (workers.Any(worker => worker.IsBusy)) Thread.Sleep(50);
    }
}

public class ManagerTests : IClassFixture<ManagerFixture>
{
    private readonly ManagerFixture _fixture;
    private readonly QuickSolderings _quickSolderings;

    public ManagerTests(ManagerFixture fixture)
    {
        _fixture = fixture;
        _quickSolderings = fixture.Logic.QuickSolderings;
    }

    [Fact]
    public void FindingStationsMarksTheOneThatAnswersAndReadsItsSerialNumber()
    {
        // Starts disconnected, so the search itself has to find station 1.
        _fixture.Station(1, false);
        // The search runs on the test's own thread, given a worker that can report progress.
        WorkerFindSolderings.DoWork(_quickSolderings, new BackgroundWorker { WorkerReportsProgress = true });
        Assert.True(_fixture.Station(1, true).IsInUse);
        // Only address 1 answers, so it must be the only connected station.
        Assert.Equal(new byte[] { 1 }, _quickSolderings.Solderings.Where(s => s.IsConnectStatus).Select(s => s.SlaveAddress));
        Assert.StartsWith("TS1200", _quickSolderings.Solderings.First().SerialNumber);
    }

    [Fact]
    public void ASettingTemperatureIsWrittenAndReadBack()
    {
        SolderingTs station = _fixture.Station(1, true);
        Assert.True(_quickSolderings.ModbusWrite_SettingTemperature(station, 320));
        // Zeroed so that the 320 seen next can only come from Update_AllBytes reading the station.
        station.SettingTemperature = 0;
        _quickSolderings.Update_AllBytes(station);
        Assert.Equal(320, station.SettingTemperature);
        Assert.False(station.HasError);
        // An ESD alarm alone (status byte 3, bit 0) is a fault.
        station.Update_Status(new byte[] { 0, 0, 0, 1 });
        Assert.True(station.HasError);
        // Station 2 never answers, so the write reports false even though it is marked connected.
        Assert.False(_quickSolderings.ModbusWrite_SettingTemperature(_fixture.Station(2, true), 320));
    }

    [Fact]
    public void TemperaturesReadFromTheStationAreRecordedToTheDayFile()
    {
        QuickTempRecords records = _fixture.Logic.QuickTempRecords;
        // Start 0 and end 86400 seconds cover the whole day.
        records.StartTimeSeconds = 0;
        records.EndTimeSeconds = 24 * 60 * 60;
        SolderingTs station = _fixture.Station(1, true);
        _fixture.Station(2, false);
        // Both workers run side by side for 2.5 seconds before the recorded points are written to
        // the day file.
        _fixture.RunWorkers(2500, worker => WorkerUpdateSolderings.DoWork(_quickSolderings, worker),
                                  worker => WorkerRecordTemp.DoWork(records, worker));
        records.TemperatureRecords[station].WriteFile_FromRecordPoints();

        DateTime today = DateTime.Now;
        bool isExists = false;
        string fileName = records.TemperatureRecords[station].CheckFileExists(records.CheckDirectoryExists(ref today, ref isExists), ref isExists);
        Assert.True(isExists);
        // The last complete second: at 10:00:05 second is 36004, and the read covers 36003 and
        // 36004.
        long second = DateTime.Now.TimeOfDay.Ticks / TimeSpan.TicksPerSecond - 1;
        short[] points = new short[2];
        new TempRecordFile().FileStream_Read_ToArray(fileName, second - 1, second, points);
        // The larger of the two points is compared, so a second with no entry does not decide the
        // result.
        Assert.Equal(station.CurrentTemperature, points.Max());
        Assert.NotEqual(0, points.Max());
    }

    [Fact]
    public void TheCurrentUserLogsInWithTheSaltedPasswordAndChangesIt()
    {
        QuickUsers users = _fixture.Logic.QuickUser;
        UserLogin user = users.CurrentUserLogin;
        Assert.Equal("Admin", user.UserName);
        // A wrong password hashed with the same salt must not match the stored hash.
        Assert.NotEqual(user.UserPassword, QuickEncryptPassWord.EncryptPwd("000001", user.UserSalt));
        Assert.Equal(user.UserPassword, QuickEncryptPassWord.EncryptPwd("000000", user.UserSalt));

        user.UserPassword = QuickEncryptPassWord.EncryptPwd("123456", user.UserSalt);
        users.SaveToDb(user);
        // Load rereads users from the database, so the assert below sees the saved password.
        users.Load();
        Assert.Equal(users.CurrentUserLogin.UserPassword, QuickEncryptPassWord.EncryptPwd("123456", user.UserSalt));
        // Restores the seeded password for the other tests that share the fixture.
        users.CurrentUserLogin.UserPassword = QuickEncryptPassWord.EncryptPwd("000000", user.UserSalt);
        users.SaveToDb(users.CurrentUserLogin);
    }

    [Fact]
    public void AStationWhoseTemperatureDiffersFromItsSettingAlarms()
    {
        SolderingTs station = _fixture.Station(1, true);
        // A technical temperature of 250 against a setting of 300 must raise the alarm; equal
        // values must clear it.
        station.SettingTemperature = 300;
        station.TechTemperature = 250;
        _fixture.RunWorkers(600, worker => WorkerCheckAlarm.DoWork(_quickSolderings, worker));
        Assert.True(station.IsAlarmTechTemp);
        station.TechTemperature = 300;
        _fixture.RunWorkers(600, worker => WorkerCheckAlarm.DoWork(_quickSolderings, worker));
        Assert.False(station.IsAlarmTechTemp);
    }

    [Fact]
    public void AStationThatSendsItsAddressIsTakenIntoUseAndSilentOnesAreDisconnected()
    {
        SolderingTs station = _fixture.Station(1, false);
        SolderingTs silent = _fixture.Station(2, true);
        // Announce makes the station send its address unasked, and the receive worker then takes
        // station 1 into use.
        _fixture.Announce();
        _fixture.RunWorkers(2500, worker => WorkerReceiveReadSlaveAddress.DoWork(_quickSolderings, worker));
        // The disconnection check runs afterwards and must mark station 2, which never answers, as
        // not connected.
        _fixture.RunWorkers(2500, worker => WorkerUpdateIsConnectedStatus.DoWork_Check_Disconnection(_quickSolderings, worker));
        Assert.True(station.IsInUse && station.IsConnectStatus);
        Assert.False(silent.IsConnectStatus);
    }
}
