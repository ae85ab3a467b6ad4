/*
 * Records temperatures for each in-use soldering entry in a loop that runs until the
 * BackgroundWorker is cancelled. When the day changes, each pass resets the run counters and
 * switches the save folder. Within the configured daily time window, it then writes the current
 * temperature, or 0 when disconnected, to memory and to file.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using BriteTra.ViewModel;
using ZalriVo.Soldering;
using QuickStore;


namespace BriteTra.QuickWorker
{
    /// 记录温度测试结果；
    public class WorkerRecordTemp
    {
        public static void DoWork(QuickTempRecords quickTempRecords, BackgroundWorker backgroundWorker)
        {
            // Before the loop starts, the run counters of all in-use records are initialized in
            // parallel.
            Parallel.ForEach(quickTempRecords.TemperatureRecords, things =>
            {
                if (things.Key.IsInUse)
                {
                    things.Value.InitializeRunSeconds();
                }
            });

            while (true)
            {
                // Cancellation is checked once per pass, so a pass already under way finishes
                // before the method returns.
                if ((backgroundWorker != null) && (backgroundWorker.CancellationPending))
                {
                    return;
                }


                //检查是否已经过了一天；如果过了，则初始化数据和 根据日期更换 保存文件夹；
                if (quickTempRecords.DateTime.Day != DateTime.Now.Day)
                {
                    Parallel.ForEach(quickTempRecords.TemperatureRecords, things =>
                    {
                        if (things.Key.IsInUse)
                        {
                            things.Value.InitializeRunSeconds();
                        }
                    });

                    //如果过了，则将时间更改为当前时间，同时更改文件保存的文件夹；
                    quickTempRecords.DateTime = DateTime.Now;
                    // DateTime is a struct, so the ref argument is a local copy, and anything
                    // ChangeDayFolder does to it leaves quickTempRecords.DateTime unchanged.
                    var dtNow = quickTempRecords.DateTime;
                    quickTempRecords.ChangeDayFolder(ref dtNow);
                }

                //遍历每个温度记录；
                var temperatureRecords = quickTempRecords.TemperatureRecords;
                Parallel.ForEach(temperatureRecords, things =>
                {
                    if (things.Key.IsInUse)
                    {
                        // This is the number of seconds since midnight; for example, 01:02:03
                        // gives 3600 + 120 + 3 = 3723. Records are written only when it lies from
                        // StartTimeSeconds up to, but not including, EndTimeSeconds.
                        var seconds = DateTime.Now.TimeOfDay.Ticks / TimeSpan.TicksPerSecond;
                        if ((seconds >= quickTempRecords.StartTimeSeconds) && (seconds < quickTempRecords.EndTimeSeconds))
                        {
                            if (things.Key.IsConnectStatus)
                            {
                                things.Value.WriteRam(seconds, things.Key.CurrentTemperature);
                                things.Value.WriteFile(seconds, things.Key.CurrentTemperature, things.Key);
                            }
                            else
                            {
                                // A disconnected entry still gets a sample for that second,
                                // written as 0 both in memory and in the file.
                                things.Value.WriteRam(seconds, 0);
                                things.Value.WriteFile(seconds, 0,things.Key);
                            }

                        }
                    }
                });
            }
        }

    }
}
