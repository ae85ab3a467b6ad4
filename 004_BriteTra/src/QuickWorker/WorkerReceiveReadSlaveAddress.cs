/*
 * Every second, until the worker is cancelled, reads a slave address sent by a soldering station
 * and marks the matching soldering as in use and connected. It then refreshes that soldering's
 * serial number and bytes and saves it to the database on the thread pool.
 */
using System;
using System.ComponentModel;
using System.IO.Ports;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace BriteTra.QuickWorker
{
    /// <summary>
    /// 处理收到的从焊台发来的设备地址的方法
    /// </summary>
    public class WorkerReceiveReadSlaveAddress
    {
        public static void DoWork(ViewModel.QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
            while (true)
            {
                Thread.Sleep(1000);

                // 查看是否取消异步操作
                if (backgroundWorker != null && backgroundWorker.CancellationPending == true)
                    return;

                try
                {
                    var response = quickSolderings.ModbusSoldering.Transport.Read_Address_SlaveSolderingSend();
                    // With no matching address, FirstOrDefault gives null and the next line throws
                    // into the empty catch, so that message is ignored.
                    var soldering = quickSolderings.Solderings.Where(one => one.SlaveAddress == response.SlaveAddress).FirstOrDefault();
                    soldering.IsInUse = true;
                    soldering.IsConnectStatus = true;
                    quickSolderings.Update_SerialNumber(soldering);
                    quickSolderings.Update_AllBytes(soldering);

                    Task.Run(() =>
                    {
                        quickSolderings.SaveToDb_Single(soldering);
                    });
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
