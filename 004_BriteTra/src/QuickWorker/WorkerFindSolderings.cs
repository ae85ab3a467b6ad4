/*
 * Runs the soldering discovery steps on a BackgroundWorker. The first step reports its own
 * progress between 0 and 70, and the worker reports 85 and 100 after each of the next two steps.
 * Nothing runs unless the worker is non-null and reports progress.
 */
using BriteTra.ViewModel;
using System.ComponentModel;

namespace BriteTra.QuickWorker
{

    public class WorkerFindSolderings
    {
        public static void DoWork(QuickSolderings quickSolderings, BackgroundWorker backgroundWorker)
        {
            if (backgroundWorker != null && backgroundWorker.WorkerReportsProgress)
            {

                quickSolderings.Update_IsInUse_SolderingsAll(backgroundWorker.ReportProgress, 0, 70);
                quickSolderings.Update_SerialNumber_SolderingsConnected();
                backgroundWorker.ReportProgress(85);
                quickSolderings.Update_AllBytes_SolderingsConnected();
                backgroundWorker.ReportProgress(100);
            }

        }
    }
}
