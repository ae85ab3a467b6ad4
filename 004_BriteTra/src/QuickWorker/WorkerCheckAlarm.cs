/*
 * Polls the connected solderings every 200 ms on a background worker and plays a wave file while
 * any of them has a temperature alarm. Each pass takes the solderings that are in use and
 * connected. For each one not receiving a write, it sets IsAlarmTechTemp from whether
 * TechTemperature differs from SettingTemperature. It then counts the raised flags and plays the
 * sound when the count is not zero. Cancelling the worker disposes the player and ends the loop.
 */
using QuickModbus.Message;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace BriteTra.QuickWorker
{
    public class WorkerCheckAlarm
    {
        public static void DoWork(ViewModel.QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
            System.Media.SoundPlayer mediaPlayer = new System.Media.SoundPlayer();
            mediaPlayer.SoundLocation = "VideoShow_Countdown.wav";

            //异步报警
            while (true)
            {
                Thread.Sleep(200);

                if (backgroundWorker != null && backgroundWorker.CancellationPending == true)
                {
                    mediaPlayer.Dispose();
                    return;
                }

                //查出温度不同的
                List<ZalriVo.Soldering.SolderingTs> listSolderingTs = quickSolderings.Solderings
                    .Where(soldering => soldering.IsInUse == true && soldering.IsConnectStatus == true)
                    .ToList();
                // The pass works on the copy made by ToList, so the parallel loop does not
                // enumerate the live Solderings collection.
                ObservableCollection<ZalriVo.Soldering.SolderingTs> observableCollection = new ObservableCollection<ZalriVo.Soldering.SolderingTs>(listSolderingTs);
                if (observableCollection.Count != 0)
                {
                    //根据报警条件设置状态
                    if (Parallel.ForEach(observableCollection, (soldering) =>
                    {
                        // A soldering that is being written keeps its previous flag, and that old
                        // flag still counts in the tally below.
                        if (soldering.IsReceivingWriting == false)
                        {
                            //温度不一致，报警，
                            if (soldering.TechTemperature != soldering.SettingTemperature)
                            {
                                soldering.IsAlarmTechTemp = true;
                            }
                            else
                            {
                                soldering.IsAlarmTechTemp = false;
                            }
                        }
                    }).IsCompleted)
                    {
                        //当其中一个报警时，温度报警
                        int count = observableCollection.Count;
                        // Counts down from the total for each unset flag, e.g. three connected
                        // solderings with one alarm give 3 - 2 = 1, which plays the sound.
                        foreach (var item in observableCollection)
                        {
                            if (item.IsAlarmTechTemp == false)
                                count--;
                        }

                        try
                        {
                            if (count != 0)
                            {
                                // Exceptions from Play, such as a missing wave file, are swallowed
                                // so the polling loop keeps running.
                                mediaPlayer.Play();
                            }
                        }
                        catch { }

                    }
                }
            }
        }
    }
}
