/*
 * Polls every soldering unit that is in use and connected, over Modbus, on a background worker.
 * Each pass waits 10 ms, takes a snapshot of the eligible units, reads them in parallel, and marks
 * a unit disconnected after failures. A unit set disconnected drops out of the next pass's filter.
 */
using ZalriVo;
using ZalriVo.Soldering;
using BriteTra.ViewModel;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace BriteTra.QuickWorker
{
    public class WorkerUpdateSolderings
    {
        public static void DoWork(QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
          
            // The loop ends only on cancellation; with a null worker it has no exit.
            while (true)
            {
                Thread.Sleep(10);
                if (backgroundWorker != null && backgroundWorker.CancellationPending)
                {
                    return;
                }

                var solderingsUsingAndConnected = quickSolderings.Solderings.Where(soldering => soldering.IsInUse
                                                                 && soldering.IsConnectStatus).ToList();

                var availableSolderings = new ObservableCollection<SolderingTs>(solderingsUsingAndConnected);

                if (availableSolderings.Count == 0)
                   continue;

                // Parallel.ForEach returns only after every unit has been read, so passes never
                // overlap.
                Parallel.ForEach(availableSolderings, (soldering) =>
                {
                    try
                    {
                        // When IsReceivingWriting is set, only the current temperature is read.
                        // Otherwise the whole data-grid byte block is read and applied.
                        if (soldering.IsReceivingWriting)
                        {
                            var currentTemperature = quickSolderings.ModbusSoldering.Read_CurrentTemperature(soldering.SlaveAddress);

                            soldering.CurrentTemperature =  currentTemperature;
                        }
                        else
                        {
                            byte[] bytesForDataGrid = quickSolderings.ModbusSoldering.Read_Bytes_ForDataGrid(soldering.SlaveAddress);

                            soldering.Update_ForDataGrid(bytesForDataGrid);
                        }

                        // Any successful read clears the timeout counter, so only back-to-back
                        // timeouts count toward a disconnect.
                        soldering.ConnectLostCount = 0;
                    }
                    catch (Exception ex)
                    {
                        if (ex is InvalidOperationException)
                        {
                            soldering.IsConnectStatus = false;
                        }
                        else if (ex is TimeoutException)
                        {
                            soldering.ConnectLostCount += 1;

                            // For example, a first timeout sets the count to 1 and a timeout on
                            // the next pass makes it 2, so the unit is marked disconnected and the
                            // count reset. Exceptions of any other type are ignored.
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
