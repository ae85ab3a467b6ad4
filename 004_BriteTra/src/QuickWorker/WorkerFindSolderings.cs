using BriteTra.ViewModel;
using System.ComponentModel;

namespace BriteTra.QuickWorker
{

    public class WorkerFindSolderings
    {
        /// <summary>
        /// Runs only when a worker that reports progress is passed; with null or a non-reporting
        /// worker no station is scanned at all.
        /// </summary>
        public static void DoWork(BelreRia belreRia, BackgroundWorker backgroundWorker)
        {
            if (backgroundWorker != null && backgroundWorker.WorkerReportsProgress)
            {

                // The in-use scan reports progress from 0 to 70, so the later steps report 85 and
                // 100.
                belreRia.Update_IsInUse_SolderingsAll(backgroundWorker.ReportProgress, 0, 70);
                belreRia.Update_SerialNumber_SolderingsConnected();
                backgroundWorker.ReportProgress(85);
                belreRia.Update_AllBytes_SolderingsConnected();
                backgroundWorker.ReportProgress(100);
            }

        }
    }
}
