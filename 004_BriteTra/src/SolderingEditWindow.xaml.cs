/*
 * A WPF window lets a logged-in user edit a grid of soldering-iron records and open related tool
 * windows, all working on objects shared through App.BusinessLogic. The constructor takes the
 * serial port, user store and soldering collection from that object. Loaded binds and sorts the
 * grid, then starts three BackgroundWorkers taken from XAML resources, and Closing asks them to
 * cancel. When a Description or IsInUse edit is committed, the value is written to the row's item
 * and saved on a background task. A flag set when editing begins and cleared when those edits end
 * decides whether Run is available. Most command CanExecute handlers require the UserLoginOn
 * state, and the actions that use the serial port first pass through IsSerialPortOk.
 */
namespace BriteTra
{
    #region ------------------------------ 引用 ------------------------------

    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using System.Windows.Threading;

    using Quick.ToolsManager.Ts.Services.ServiceContract;

    using ZalriVo;
    using ZalriVo.Soldering;
    using ZalriVo.User;

    using QuickModbus;

    using QuickMessageBoxManager;

    using QuickStore;

    using BriteTra.ViewModel;

    using QuickWindows;

    #endregion

    /// <summary>
    /// SolderingEditWindow.xaml 的交互逻辑
    /// </summary>
    public partial class SolderingEditWindow : Window
    {
        /// <summary>
        /// 表示业务逻辑类变量.
        /// </summary>
        private BusinessLogic _businessLogic;
        /// <summary>
        /// These references are taken from App.BusinessLogic in the constructor, so every read and
        /// save in this window goes through the objects that the business logic exposes.
        /// </summary>
        private QuickSerialPort _quickSerialPort;
        private QuickSolderings _quickSolderings;
        private QuickUsers _quickUser;

        /// <summary>
        /// 表示当前的登录用户.
        /// </summary>
        private UserLogin _currentUserLogin;

        /// <summary>
        /// 获取从机地址后台异步工作类变量.
        /// </summary>
        private BackgroundWorker _backgroundWorkerReceiveSlaveAddress;

        /// <summary>
        /// 检测连接后台异步工作类变量.
        /// </summary>
        private BackgroundWorker _backgroundWorkerCheckConnection;

        /// <summary>
        /// 检测断开连接后台异步工作类变量.
        /// </summary>
        private BackgroundWorker _backgroundWorkerCheckDisconnection;

        /// <summary>
        /// Set to false when any grid cell begins editing and back to true when a Description or
        /// IsInUse edit ends; ShowQuickRunWindowCommand_CanExecute returns it, so Run stays
        /// unavailable while such an edit is open.
        /// </summary>
        private bool _isDataGridNotEdit = true;  // 表示可以点击运行按钮.

        /// <summary>
        /// 表示 SolderingEditWindow 类的默认构造函数.
        /// </summary>
        public SolderingEditWindow()
        {
            // _currentUserLogin is captured once here and refreshed only after the login dialog
            // closes; every CanExecute handler reads this field, not the user store.
            this._businessLogic = App.BusinessLogic;
            this._quickSerialPort = this._businessLogic.QuickSerialPort;
            this._quickUser = this._businessLogic.QuickUser;
            this._quickSolderings = this._businessLogic.QuickSolderings;
            this._currentUserLogin = this._quickUser.CurrentUserLogin;

            // Must come before the FindResource calls and the named-element accesses below,
            // because the XAML resources and the StackPanel and DataGrid fields exist only after
            // the XAML is loaded.
            this.InitializeComponent();

            // 获取后台异步工作类.
            this._backgroundWorkerReceiveSlaveAddress = (BackgroundWorker)this.FindResource("BackgroundWorkerReceiveSlaveAddress");
            // FindResource throws if a key is missing, so all three BackgroundWorker resources
            // must be declared in the window's XAML; these same instances are started in Loaded
            // and cancelled in Closing.
            this._backgroundWorkerCheckConnection = (BackgroundWorker)this.FindResource("BackgroundWorkerCheckConnection");
            this._backgroundWorkerCheckDisconnection = (BackgroundWorker)this.FindResource("BackgroundWorkerCheckDisconnection");

            // The status panel binds to the port object itself, while the login panel binds to the
            // captured login object, so the login panel must be rebound whenever _currentUserLogin
            // is replaced.
            this.StackPanelSerialPortStatus.DataContext = this._quickSerialPort;
            this.StackPanelCurrentUserLogin.DataContext = this._currentUserLogin;

            // Paired with SaveSize in the Closing handler.
            QuickLibrary.RegistryKey.QuickWindowPositionHelper.SetSize(this);
            // Loaded starts the background workers and Closing cancels them, so their lifetime
            // follows the window's.
            this.Loaded += this.SolderingMainWindow_Loaded;
            this.Closing += this.SolderingMainWindow_Closing;

            // Starts true so that Run can be available as soon as a logged-in user opens the
            // window.
            this._isDataGridNotEdit = true;
            // Only a logged-in user may edit the grid; every other level gets a read-only grid.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                this.DataGridEditSolderings.IsEnabled = true;
            }
            else
            {
                this.DataGridEditSolderings.IsEnabled = false;
            }
        }

        /// <summary>
        /// 窗口加载.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void SolderingMainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // ItemsSource is assigned here, and UpdateUIDataGrid must follow it because it takes
            // the default view of this exact source.
            this.DataGridEditSolderings.ItemsSource = this._quickSolderings.Solderings;  // 绑定 DataGrid 数据.
            this.UpdateUIDataGrid();

            // Each worker runs its DoWork on a thread-pool thread; the three run at the same time
            // against the same soldering collection.
            this._backgroundWorkerReceiveSlaveAddress.RunWorkerAsync();
            this._backgroundWorkerCheckConnection.RunWorkerAsync();
            this._backgroundWorkerCheckDisconnection.RunWorkerAsync();
        }

        /// <summary>
        /// 窗口正在关闭
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CancelEventArgs 类型变量, 表示事件数据.</param>
        private void SolderingMainWindow_Closing(object sender, CancelEventArgs e)
        {              
            // The cursor change covers only synchronous work; CancelAsync returns at once and does
            // not wait for the workers to finish.
            this.Cursor = Cursors.AppStarting;

            QuickLibrary.RegistryKey.QuickWindowPositionHelper.SaveSize(this);

            // CancelAsync only sets CancellationPending and needs WorkerSupportsCancellation set
            // on the resource, or it throws InvalidOperationException; each DoWork method checks
            // the flag after its worker routine returns.
            this._backgroundWorkerReceiveSlaveAddress.CancelAsync();
            this._backgroundWorkerCheckConnection.CancelAsync();
            this._backgroundWorkerCheckDisconnection.CancelAsync();

            this.Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// 更新 UIDataGrid.
        /// </summary>
        private void UpdateUIDataGrid()
        {
            // With a null collection no view is taken and no sort is added.
            if (this._quickSolderings.Solderings != null)
            {
                // DataGrid 获取 DataList 集合对象.
                ICollectionView dataView = CollectionViewSource.GetDefaultView(
                    this.DataGridEditSolderings.ItemsSource);

                // The default view is shared by bindings to the same collection, so this sort
                // applies wherever that view is used. Each call appends another SortDescription,
                // and this method is called only from Loaded. Example: slave addresses 3, 1, 2 are
                // shown as 1, 2, 3.
                dataView.SortDescriptions.Add(new SortDescription("SlaveAddress", ListSortDirection.Ascending));
            }
        }

        /// <summary>
        /// DataGridEditSolderings_BeginningEdit.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">DataGridBeginningEditEventArgs 类型变量, 表示事件数据.</param>
        private void DataGridEditSolderings_BeginningEdit(object sender, DataGridBeginningEditEventArgs e)
        {
            // 开始编辑时，禁用一些功能，结束编辑时，启用这些功能.
            this._isDataGridNotEdit = false;
        }

        /// <summary>
        /// DataGridEditSolderings CellEditEnding.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">DataGridCellEditEndingEventArgs 类型变量, 表示事件数据.</param>
        private void DataGridEditSolderings_CellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            // Columns are told apart by SortMemberPath. Only Description and IsInUse are handled,
            // and an edit that ends on any other column leaves _isDataGridNotEdit unchanged.
            if (e.Column.SortMemberPath == "Description")
            {
                // The row's DataContext is its bound item; the cast assumes every row holds a
                // SolderingTs.
                SolderingTs soldering = (SolderingTs)e.Row.DataContext;
                // The text is read from the editing TextBox because the binding has not yet been
                // updated when CellEditEnding fires.
                string desc = ((TextBox)e.EditingElement).Text;
                // Nothing is saved on Cancel or when the text equals the stored value; for
                // example, retyping the same description causes no database write.
                if ((e.EditAction == DataGridEditAction.Commit) && (desc != soldering.Description))
                {
                    // The property is set on the UI thread before the save starts, so the grid
                    // shows the new value while the save is still running.
                    soldering.Description = desc;

                    // The lambda captures this row's item; Task.Run executes it on the thread
                    // pool, and this method returns without waiting for it.
                    Action saveAction = () =>
                        {
                            this._quickSolderings.SaveToDb_Single(soldering);
                        };

                    {
                        // 后台运行.
                        Task.Run(saveAction);
                    }
                }
                // Reached for both Commit and Cancel, so leaving a Description cell always makes
                // Run available again.
                this.MenuItemRun.IsEnabled = true;
                this._isDataGridNotEdit = true;
            }
            else if (e.Column.SortMemberPath == "IsInUse")
            {
                SolderingTs soldering = (SolderingTs)e.Row.DataContext;
                if (e.EditAction == DataGridEditAction.Commit)
                {
                    // IsChecked is a nullable bool, and null is the checkbox's indeterminate
                    // state.
                    bool? isChecked = ((CheckBox)e.EditingElement).IsChecked;
                    bool isInUse = soldering.IsInUse;
                    // The lifted comparison treats null as different from either bool, so an
                    // indeterminate box also counts as a change. Example: if the stored value is
                    // true and the box is unchecked, false != true and the value toggles; if it is
                    // stored false and the box is checked, it toggles to true.
                    if (isChecked != isInUse || !isChecked.HasValue)
                    {
                        // The stored value is inverted instead of being assigned from isChecked,
                        // which also turns the null case into a definite bool.
                        soldering.IsInUse = !soldering.IsInUse;

                        if (!soldering.IsInUse)
                        {
                            // An entry taken out of use is marked disconnected at the same moment,
                            // so the Total commands' IsInUse && IsConnectStatus filter drops it.
                            soldering.IsConnectStatus = false;
                        }

                        Action saveAction = () =>
                        {
                            this._quickSolderings.SaveToDb_Single(soldering);
                        };

                        {
                            // 后台运行.
                            Task.Run(saveAction);
                        }
                    }
                }
                // Like the Description branch, this runs for both Commit and Cancel.
                this.MenuItemRun.IsEnabled = true;

                this._isDataGridNotEdit = true;
            }
        }

        /// <summary>
        /// ShowUserLoginOnWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowUserLoginOnWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The login dialog works on the shared user store, which may hold a different current
            // login after it closes.
            QuickUserLoginWindow quickUserLoginWindow = new QuickUserLoginWindow(this._quickUser);
            quickUserLoginWindow.ShowDialog();

            // Read again after the dialog, because the login panel and all CanExecute handlers use
            // this field; without the refresh they would keep checking the old login.
            this._currentUserLogin = this._quickUser.CurrentUserLogin;
            this.StackPanelCurrentUserLogin.DataContext = this._currentUserLogin;

            // 禁用编辑功能.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                // Applies the constructor's rule to the login that may now be current.
                this.DataGridEditSolderings.IsEnabled = true;
            }
            else
            {
                this.DataGridEditSolderings.IsEnabled = false;
            }

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowUserLoginOnWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowUserLoginOnWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Logging in is always offered, whatever the current state.
            e.CanExecute = true;
        }

        /// <summary>
        /// ShowUserLoginOffWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowUserLoginOffWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The state changes on the current login object itself; because the CanExecute
            // handlers read that same object, the commands that need UserLoginOn become
            // unavailable once WPF requeries them.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                this._currentUserLogin.UserLoginState = UserLoginStateLevel.UserLoginOff;
                this.DataGridEditSolderings.IsEnabled = false;
            }
            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }


        /// <summary>
        /// ShowUserLoginOffWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowUserLoginOffWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Log off is offered only while logged in.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// UpdateSolderingInUseCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void UpdateSolderingInUseCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The port check comes first; if it fails, IsSerialPortOk has already shown a message
            // and the dialog never opens.
            this.Cursor = Cursors.AppStarting;

            // 串口可用.
            if (this.IsSerialPortOk())
            {
                FindSolderingWindow findSolderingWindow = new FindSolderingWindow(this._quickSolderings);
                // ShowDialog returns a nullable bool; only an explicit true saves, so closing the
                // dialog any other way writes nothing.
                if (findSolderingWindow.ShowDialog() == true)
                {
                    this.Cursor = Cursors.AppStarting;
                    // SaveToDb_All runs synchronously on the UI thread, unlike the single-row
                    // saves made after cell edits.
                    this._quickSolderings.SaveToDb_All();
                    this.Cursor = Cursors.Arrow;
                }
            }

            // Also reached when the port check fails or the dialog is not accepted, so the cursor
            // is restored on every path.
            this.Cursor = Cursors.Arrow;
            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// UpdateSolderingInUseCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void UpdateSolderingInUseCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // This check depends only on the login state; the serial port is checked only when the
            // command runs.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowQuickSerialPortWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowQuickSerialPortWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The dialog receives the same port object that StackPanelSerialPortStatus is bound
            // to.
            QuickSerialPortWindow quickSerialPortWindow = new QuickSerialPortWindow(this._quickSerialPort);
            quickSerialPortWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowQuickSerialPortWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowQuickSerialPortWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Opening the port settings requires UserLoginOn.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowRecordTempSettingWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowRecordTempSettingWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The dialog receives the shared temperature-record object, the same one the history
            // chart button passes on.
            RecordTempSettingWindow recordTempSettingWindow = new RecordTempSettingWindow(this._businessLogic.QuickTempRecords);
            recordTempSettingWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowRecordTempSettingWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowRecordTempSettingWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowQuickRunWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowQuickRunWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The disconnection check is paused while the modal run window is open; the
            // slave-address and connection workers keep running the whole time.
            this._backgroundWorkerCheckDisconnection.CancelAsync();

            SolderingRunWindow solderingRunWindow = new SolderingRunWindow();
            solderingRunWindow.ShowDialog();

            // Runs only after ShowDialog returns, that is, after the run window has closed.
            this._backgroundWorkerCheckDisconnection.RunWorkerAsync();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowQuickRunWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowQuickRunWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                // For a logged-in user, Run is available only while no grid cell is being edited.
                e.CanExecute = this._isDataGridNotEdit;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowTotalSolderingsHighAuthorityWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsHighAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // 连接了的电烙铁.
            List<SolderingTs> connectedSolderings =
                this._quickSolderings.Solderings.Where(soldering => soldering.IsInUse && soldering.IsConnectStatus).ToList();
            // The filter copies matching items into a new collection, so the window gets a
            // snapshot: rows added to or removed from Solderings later do not change it, though
            // the SolderingTs objects are the same instances. Example: the entries (in use,
            // connected), (in use, not connected) and (not in use, connected) give a count of 1.
            ObservableCollection<SolderingTs> connectedSolderingsObservable = new ObservableCollection<SolderingTs>(connectedSolderings);
            int nCounter = connectedSolderingsObservable.Count;

            // 没有连接的电烙铁.
            if (nCounter == 0)
            {
                // The message is looked up by resource key in the application resources; this path
                // returns before e.Handled is set.
                string msgInfo = string.Format(CultureInfo.CurrentCulture, System.Windows.Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString());
                MessageBox.Show(msgInfo);
                return;
            }

            // Besides the connected snapshot, the window also receives the full shared collection
            // and the current login.
            TotalSolderingsHighAuthorityWindow totalSolderingsHighAuthorityWindow = new TotalSolderingsHighAuthorityWindow(
                this._quickSolderings, connectedSolderingsObservable, this._currentUserLogin);
            totalSolderingsHighAuthorityWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowTotalSolderingsHighAuthorityWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsHighAuthorityWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowTotalSolderingsMidAuthorityWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsMidAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // 连接了的电烙铁.
            List<SolderingTs> connectedSolderings =
                this._quickSolderings.Solderings.Where(soldering => soldering.IsInUse && soldering.IsConnectStatus).ToList();
            // Uses the same filter and snapshot as the high-authority command; only the window
            // class differs.
            ObservableCollection<SolderingTs> connectedSolderingsObservable = new ObservableCollection<SolderingTs>(connectedSolderings);
            int nCounter = connectedSolderingsObservable.Count;

            // 没有连接的电烙铁.
            if (nCounter == 0)
            {
                string msgInfo = string.Format(CultureInfo.CurrentCulture, System.Windows.Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString());
                MessageBox.Show(msgInfo);
                return;
            }

            TotalSolderingsMidAuthorityWindow totalSolderingsMidAuthorityWindow = new TotalSolderingsMidAuthorityWindow(
                this._quickSolderings, connectedSolderingsObservable, this._currentUserLogin);
            totalSolderingsMidAuthorityWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowTotalSolderingsMidAuthorityWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsMidAuthorityWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The three Total commands share this login-only rule.
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowTotalSolderingsLowAuthorityWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsLowAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // 连接了的电烙铁.
            List<SolderingTs> connectedSolderings =
                this._quickSolderings.Solderings.Where(soldering => soldering.IsInUse && soldering.IsConnectStatus).ToList();
            // Uses the same filter and snapshot as the other two Total commands.
            ObservableCollection<SolderingTs> connectedSolderingsObservable = new ObservableCollection<SolderingTs>(connectedSolderings);
            int nCounter = connectedSolderingsObservable.Count;

            // 没有连接的电烙铁.
            if (nCounter == 0)
            {
                string msgInfo = string.Format(CultureInfo.CurrentCulture, System.Windows.Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString());
                MessageBox.Show(msgInfo);
                return;
            }

            TotalSolderingsLowAuthorityWindow totalSolderingsLowAuthorityWindow = new TotalSolderingsLowAuthorityWindow(
                this._quickSolderings, connectedSolderingsObservable, this._currentUserLogin);
            totalSolderingsLowAuthorityWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ShowTotalSolderingsLowAuthorityWindowCommand_CanExecute.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">CanExecuteRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowTotalSolderingsLowAuthorityWindowCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (this._currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// ShowAboutWindowCommand_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ShowAboutWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Opens without any login or port check.
            AboutWindow aboutWindow = new AboutWindow();
            aboutWindow.ShowDialog();

            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// Close_Executed.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">ExecutedRoutedEventArgs 类型变量, 表示事件数据.</param>
        private void Close_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Close raises Closing, so the size is saved and the workers are asked to cancel, just
            // as when the window is closed from its title bar.
            this.Close();
            e.Handled = true;  // 表示此事件已完全处理，并且不应将其进一步发送。如果此处理应停止路由，请设置 true ; 否则为 false.
        }

        /// <summary>
        /// ButtonSingleHistoryChart_Clicked.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ButtonSingleHistoryChart_Clicked(object sender, RoutedEventArgs e)
        {
            // The button's Tag must hold a SolderingTs. The cast runs before the try block, so a
            // Tag of another type is not caught below.
            Button button = (Button)sender;
            SolderingTs solderingTs = (SolderingTs)button.Tag;

            try
            {
                // The chart window receives this window, the row's item and the shared temperature
                // records; any exception while it is built or shown is reported in a message box
                // and does not leave the handler.
                SingleSolderingHistoryChartWindow win = new SingleSolderingHistoryChartWindow(this, solderingTs, this._businessLogic.QuickTempRecords);
                win.ShowDialog();
            }
            catch (Exception ex)
            { 
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// ButtonRefreshConnection_Click.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ButtonRefreshConnection_Click(object sender, RoutedEventArgs e)
        {
            // If the port check fails, only its message appears and no update runs.
            this.Cursor = Cursors.AppStarting;

            // 串口可用.
            if (this.IsSerialPortOk())
            {
                // The three calls run synchronously in this order on the UI thread, so the window
                // does not respond until all of them finish.
                this._quickSolderings.Update_IsConnectStatus_SolderingsInUse();
                this._quickSolderings.Update_SerialNumber_SolderingsConnected();
                this._quickSolderings.Update_AllBytes_SolderingsConnected();
            }

            this.Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// ButtonSave_Click.
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ButtonSave_Click(object sender, RoutedEventArgs e)
        {
            this.Cursor = Cursors.AppStarting;

            // Writes the whole collection synchronously; the busy cursor is shown only around this
            // call.
            this._quickSolderings.SaveToDb_All();

            this.Cursor = Cursors.Arrow;
        }

        #region 检查/校正/更新地址 等操作

        /// <summary>
        /// 检查串口是否可用, 不可用时提示用户.
        /// </summary>
        /// <returns>串口可用时返回 true; 否则返回 false.</returns> 
        private bool IsSerialPortOk()
        {
            // The message box is a side effect, so callers need not show their own error. Example:
            // with the port not OK, both Refresh and Update stop after this single message.
            if (this._quickSerialPort.IsPortOK == false)
            {
                string msgInfo = string.Format(CultureInfo.CurrentCulture, System.Windows.Application.Current.TryFindResource("MsgAbnormalSerialPortNoConnection").ToString());
                MessageBox.Show(msgInfo);
                return false;
            }
            else
            {
                return true;
            }
        }

        #endregion

        #region 后台异步工作

        /// <summary>
        /// BackgroundWorkerReceiveSlaveAddress_DoWork
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">DoWorkEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerReceiveSlaveAddress_DoWork(object sender, DoWorkEventArgs e)
        {
            // The worker routine receives the BackgroundWorker so it can poll cancellation itself;
            // this method checks CancellationPending only after the routine returns.
            BriteTra.QuickWorker.WorkerReceiveReadSlaveAddress.DoWork(this._quickSolderings, this._backgroundWorkerReceiveSlaveAddress);

            if (this._backgroundWorkerReceiveSlaveAddress.CancellationPending)
            {
                // Setting e.Cancel makes RunWorkerCompleted report Cancelled as true.
                e.Cancel = true;
            }
        }

        /// <summary>
        /// BackgroundWorkerReceiveSlaveAddress_RunWorkerCompleted
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RunWorkerCompletedEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerReceiveSlaveAddress_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// ButtonRunAsyncReceiveSlaveAddress_Click
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ButtonRunAsyncReceiveSlaveAddress_Click(object sender, RoutedEventArgs e)
        {
            // Restarts the slave-address worker by hand; RunWorkerAsync throws
            // InvalidOperationException if the worker is still busy.
            this._backgroundWorkerReceiveSlaveAddress.RunWorkerAsync();
        }

        /// <summary>
        /// ButtonCancelAsyncReceiveSlaveAddress_Click
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RoutedEventArgs 类型变量, 表示事件数据.</param>
        private void ButtonCancelAsyncReceiveSlaveAddress_Click(object sender, RoutedEventArgs e)
        {
            // Only requests cancellation; the worker stops when its routine next checks
            // CancellationPending.
            this._backgroundWorkerReceiveSlaveAddress.CancelAsync();
        }

        /// <summary>
        /// BackgroundWorkerCheckConnection_DoWork
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">DoWorkEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerCheckConnection_DoWork(object sender, DoWorkEventArgs e)
        {
            // Follows the same pattern as the slave-address worker, using the connection-check
            // routine.
            BriteTra.QuickWorker.WorkerUpdateIsConnectedStatus.DoWork_Check_Connection(this._quickSolderings, this._backgroundWorkerCheckConnection);

            if (this._backgroundWorkerCheckConnection.CancellationPending)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// BackgroundWorkerCheckConnection_RunWorkerCompleted
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RunWorkerCompletedEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerCheckConnection_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// BackgroundWorkerCheckDisconnection_DoWork
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">DoWorkEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerCheckDisconnection_DoWork(object sender, DoWorkEventArgs e)
        {
            // This is the worker that is paused while the run window is open.
            BriteTra.QuickWorker.WorkerUpdateIsConnectedStatus.DoWork_Check_Disconnection(this._quickSolderings, this._backgroundWorkerCheckDisconnection);

            if (this._backgroundWorkerCheckDisconnection.CancellationPending)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// BackgroundWorkerCheckDisconnection_RunWorkerCompleted
        /// </summary>
        /// <param name="sender">object 类型变量, 表示事件源.</param>
        /// <param name="e">RunWorkerCompletedEventArgs 类型变量, 表示事件数据.</param>
        private void BackgroundWorkerCheckDisconnection_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }

        #endregion

        /// <summary>
        /// 切换语言。
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void MenuItem_Click_SwitchLanguage(object sender, RoutedEventArgs e)
        {
            MenuItem menuItem = sender as MenuItem;
            // Any menu item whose Name is not hdChinese selects en-US.
            if (menuItem.Name.Equals("hdChinese"))
            {
                App.Culture = "zh-CN";
            }
            else
            {
                App.Culture = "en-US";
            }

            // Applies the culture string chosen above.
            App.UpdateCulture();

            // The success message is looked up after UpdateCulture has run.
            string msgInfo = string.Format(CultureInfo.CurrentCulture, System.Windows.Application.Current.TryFindResource("MsgSuccess").ToString());
            MessageBox.Show(msgInfo);
        }
    }
}
