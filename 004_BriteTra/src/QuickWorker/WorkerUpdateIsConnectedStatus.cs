/*
 * Two background loops keep each in-use soldering's IsConnectStatus current by probing it once a
 * second with ModbusSoldering.Connection. DoWork_Check_Connection probes only the disconnected
 * solderings and marks one connected when the call returns. DoWork_Check_Disconnection probes only
 * the connected ones and marks one lost at once on InvalidOperationException, or after two
 * timeouts. Each pass works on a snapshot list, probes its entries in parallel, and ends when the
 * worker is cancelled.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using ZalriVo.Soldering;
using QuickModbus.Message;

namespace BriteTra.QuickWorker
{
    public class WorkerUpdateIsConnectedStatus
    {
        /// <summary>
        /// 异步检测哪些台式已经连接
        /// </summary>
        public static void DoWork_Check_Connection(ViewModel.QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
            while (true)
            {
                Thread.Sleep(1000);
                // 查看是否取消异步操作
                if (backgroundWorker != null && backgroundWorker.CancellationPending == true)
                    return;

                //查出所有的在使用则作操作
                List<SolderingTs> listSolderingTs = quickSolderings.Solderings
                    .Where(soldering => soldering.IsInUse == true && soldering.IsConnectStatus == false)
                    .ToList();
                ObservableCollection<SolderingTs> observableCollection = new ObservableCollection<SolderingTs>(listSolderingTs);
                if (observableCollection.Count != 0)
                {
                    // Probes run concurrently for different slave addresses over the same
                    // ModbusSoldering object.
                    Parallel.ForEach(observableCollection, (soldering) =>
                    {
                        try
                        {
                            quickSolderings.ModbusSoldering.Connection(soldering.SlaveAddress);//当已经连接上后，则设为TRUE
                            soldering.IsConnectStatus = true;//当已经连接上后，则设为TRUE
                        }
                        catch (Exception  exception)
                        {
                            // Any other exception type is caught as well and leaves the status
                            // unchanged.
                            if (exception is InvalidOperationException)
                            {
                                soldering.IsConnectStatus = false;
                            }
                            else if (exception is TimeoutException)
                            {
                                soldering.IsConnectStatus = false;
                            }
                        }

                    });
                }
            }
        }

        /// <summary>
        /// 异步检测哪些台式已经断开
        /// </summary>
        public static void DoWork_Check_Disconnection(ViewModel.QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
            while (true)
            {
                Thread.Sleep(1000);
                // 查看是否取消异步操作
                if (backgroundWorker != null && backgroundWorker.CancellationPending == true)
                    return;

                //查出所有的在使用则作操作
                List<SolderingTs> listSolderingTs = quickSolderings.Solderings
                    .Where(soldering => soldering.IsInUse == true && soldering.IsConnectStatus == true)
                    .ToList();
                ObservableCollection<SolderingTs> observableCollection = new ObservableCollection<SolderingTs>(listSolderingTs);
                if (observableCollection.Count != 0)
                {
                    // A successful probe changes nothing here, so a soldering stays connected for
                    // as long as its probe returns.
                    Parallel.ForEach(observableCollection, (soldering) =>
                    {
                        try
                        {
                            quickSolderings.ModbusSoldering.Connection(soldering.SlaveAddress);
                        }
                        catch (Exception exception)
                        {
                            if (exception is InvalidOperationException)
                            {
                                // Unlike a timeout, this drops the soldering at once and leaves
                                // ConnectLostCount as it is.
                                soldering.IsConnectStatus = false;
                            }
                            else if (exception is TimeoutException)
                            {
                                // A single timeout does not drop the link, e.g. a first timeout
                                // gives count 1 and keeps it connected, while a second gives 2,
                                // marks it disconnected and resets the count to 0.
                                soldering.ConnectLostCount += 1;
                                // Successful probes never reset the count, so two timeouts that
                                // are not back to back still add up to a disconnection.
                                if (soldering.ConnectLostCount >= 2)
                                {
                                    soldering.IsConnectStatus = false;
                                    soldering.ConnectLostCount = 0;
                                }
                            }
                        }

                    });
                }
            }
        }
    }
}
