/*
 * Shows a dialog that starts a background search over the given QuickSolderings as soon as it
 * loads, holding a wait cursor meanwhile. WorkerFindSolderings.DoWork does the search on a worker
 * thread, and progress the worker reports moves the progress bar. When the work ends, any error is
 * shown as a message, the cursor is restored and the dialog closes with DialogResult true.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using BriteTra.QuickWorker;
using BriteTra.ViewModel;

namespace BriteTra
{
    /// <summary>
    /// FindSolderingWindow.xaml 的交互逻辑
    /// </summary>
    public partial class FindSolderingWindow : Window
    {
        private readonly BackgroundWorker _backgroundWorkerFindSolderings;
        private readonly QuickSolderings _quickSolderings;

        public FindSolderingWindow(QuickSolderings quickSolderings)
        {
            _quickSolderings = quickSolderings;
            InitializeComponent();
            Loaded += FindSolderingWindow_Loaded;
            // The worker is a XAML resource, so this lookup must follow InitializeComponent, which
            // loads the resources.
            _backgroundWorkerFindSolderings =
                (BackgroundWorker) FindResource("BackgroundWorkerFindSolderings");
        }

        void FindSolderingWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // This cursor stays across the whole application until the completed handler clears
            // it.
            Mouse.OverrideCursor = Cursors.Wait;
            _backgroundWorkerFindSolderings.RunWorkerAsync();
        }

        private void timerMainWindowInitialize_Tick(object sender, EventArgs e)
        {
        }

        #region BackgroundWorkerFindSolderings
        private void BackgroundWorkerFindSolderings_DoWork(object sender, DoWorkEventArgs e)
        {
            // This runs off the UI thread, so it must not touch the window's controls.
            WorkerFindSolderings.DoWork(_quickSolderings, _backgroundWorkerFindSolderings);
        }

        private void BackgroundWorkerFindSolderings_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)    //檢測是否有異常
            {
                MessageBox.Show(
                    Application.Current.TryFindResource("MsgSearchingError").ToString());
            }
            Mouse.OverrideCursor = null;
            // This is true even after an error, so a caller cannot tell a failed search from a
            // finished one by it.
            DialogResult = true;
            Close();
        }

        private void BackgroundWorkerFindSolderings_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Progress events arrive on the UI thread, so the bar can be set directly here.
            ProgressBar.Value = e.ProgressPercentage;
        }

        private void ButtonBeginSearch_Click(object sender, RoutedEventArgs e)
        {
            // A search still running, such as the one started on Loaded, is not started twice.
            if (_backgroundWorkerFindSolderings.IsBusy) return;
            _backgroundWorkerFindSolderings.RunWorkerAsync();
        }
        #endregion
    }
}
