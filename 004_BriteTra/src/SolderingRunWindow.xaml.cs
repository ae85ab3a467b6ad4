/*
 * Runs the main monitoring window for the soldering stations. It binds a DataGrid to the shared
 * station collection from App.BusinessLogic, filters it live to stations in use, and greys out
 * rows for stations that are not connected. When the window loads it starts three
 * BackgroundWorkers defined as XAML resources, which update the stations, record temperatures and
 * check alarms; closing the window cancels them and clears the grid's filter. Commands and row
 * buttons open modal dialogs, either for all connected stations or for one station. A refresh
 * button checks the serial port and then re-reads connection status and station data.
 */
using Quick.ToolsManager.Ts.Services.ServiceContract;
using ZalriVo.Soldering;
using ZalriVo.User;
using QuickLibrary.RegistryKey;
using QuickMessageBoxManager;
using QuickStore;
using BriteTra.QuickWorker;
using BriteTra.Services;
using BriteTra.ViewModel;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace BriteTra
{
    public partial class SolderingRunWindow : Window
    {
        // 仿核心Business Logic类
        private BusinessLogic _businessLogic;

        // 快捷访问Business Logic的 “用户登录” 单例
        private UserLogin _currentUserLogin;

        // 快捷访问Business Logic的 “串口” 单类实例
        private QuickSerialPort _quickSerialPort;

        // 快捷访问Business Logic的 “焊机总观” 单类实例
        private QuickSolderings _quickSolderings;

        // 快捷访问Business Logic的 “主界面运行比如Show or Hide列” 单例
        private QuickRunWindowSetting _quickRunWindowSetting;

        // 快捷访问Business Logic的 “温度记录” 单类实例
        private QuickTempRecords _quickTempRecords;

        // 后台任务：实时更新运行主界面焊机
        private BackgroundWorker _backgroundWorkerUpdateDataGrid;

        // 后台任务：记录实时温度
        private BackgroundWorker _backgroundWorkerRecordTemp;

        // 后台任务：检测报警
        private BackgroundWorker _backgroundWorkerCheckAlarm;

        // 后台服务
        private SolderingTsService service;

        // 后台服务主门
        private ServiceHost host;

        /// <summary>
        /// Takes the shared objects from App.BusinessLogic before InitializeComponent, then looks
        /// up the three BackgroundWorkers by key. FindResource can only find them after
        /// InitializeComponent has loaded the XAML resources, and it throws if a key is missing.
        /// The Loaded and Closing handlers are attached last.
        /// </summary>
        public SolderingRunWindow()
        {
            // 快捷访问Business Logic实例
            _businessLogic = App.BusinessLogic;

            // 快捷访问Business Logic的 “串口” 单类实例
            _quickSerialPort = _businessLogic.QuickSerialPort;

            // 快捷访问Business Logic的 “用户登录” 单例
            _currentUserLogin = _businessLogic.QuickUser.CurrentUserLogin;

            // 快捷访问Business Logic的 “焊机总观” 单类实例
            _quickSolderings = _businessLogic.QuickSolderings;

            // 快捷访问Business Logic的 “主界面运行比如Show or Hide列” 单例
            _quickRunWindowSetting = _businessLogic.QuickRunWindowSetting;

            // 快捷访问Business Logic的 “温度记录” 单类实例
            _quickTempRecords = _businessLogic.QuickTempRecords;

            // 组件初始化
            InitializeComponent();

            // 快捷访问资源：后台更新焊机
            _backgroundWorkerUpdateDataGrid = (BackgroundWorker)FindResource("BackgroundWorkerUpdateDataGrid");

            // 快捷访问资源：后台记录温度
            _backgroundWorkerRecordTemp = (BackgroundWorker)FindResource("BackgroundWorkerRecordTemp");

            // 快捷访问资源：后台检测报警
            _backgroundWorkerCheckAlarm = (BackgroundWorker)FindResource("BackgroundWorkerCheckAlarm");

            // 设置Windows系统的Registry表里的Show or Hide列
            QuickWindowPositionHelper.SetSize(this);

            // 绑定DataContext
            CheckBoxIsShowRowDetail.DataContext = _quickRunWindowSetting;
            // Both check boxes bind to the same run-window settings object, so their checked state
            // follows its properties; the user panel below binds to the current login.
            CheckBoxIsShowChannel.DataContext = _quickRunWindowSetting;
            StackPanelCurrentUserLogin.DataContext = _currentUserLogin;

            // 窗体事件触发
            Loaded += SolderingMainWindow_Loaded;
            // Closing is raised before the window closes and could be cancelled through
            // CancelEventArgs; the handler here never cancels it.
            Closing += SolderingMainWindow_Closing;
        }

        /// <summary>
        /// The grid is bound first and filtered second, because the filter method does nothing
        /// while ItemsSource is null. The workers start only after the grid has its data.
        /// </summary>
        private void SolderingMainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // 绑定DataGrid的 “焊机数据列表”
            DataGridSolderingsInUse.ItemsSource = _quickSolderings.Solderings;

            // 更新DataGrid的 “排序”
            DataGrid_UpdateUI_Sort();

            // 更新DataGrid的 “过滤SolderingInUse”
            DataGrid_UpdateUI_Filter_SolderingInUse();

            // 是否显示行展开(Row Details)
            if (_quickRunWindowSetting.IsShowRowDetails == false)
            {
                // When the setting is true, the details mode set in XAML is kept.
                DataGridSolderingsInUse.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.Collapsed;
            }

            // 启动后台任务：实时更新界面焊机
            _backgroundWorkerUpdateDataGrid.RunWorkerAsync();

            // 启动后台任务：记录实时温度
            _backgroundWorkerRecordTemp.RunWorkerAsync();

            // 启动后台任务：检测报警
            _backgroundWorkerCheckAlarm.RunWorkerAsync();
        }

        /// <summary>
        /// CancelAsync only sets CancellationPending. The workers stop when their DoWork code
        /// notices it, so their completed handlers run later, with Cancelled set.
        /// </summary>
        private void SolderingMainWindow_Closing(object sender, CancelEventArgs e)
        {
            // 说明: 窗口关闭时，要停止窗口里的后台工人

            // 停止后台任务：实时更新界面焊机
            _backgroundWorkerUpdateDataGrid.CancelAsync();

            // 停止后台任务：记录实时温度
            _backgroundWorkerRecordTemp.CancelAsync();

            // 停止后台任务：检测报警
            _backgroundWorkerCheckAlarm.CancelAsync();

            // 关闭DataGrid数据过滤器 IsInUse==false
            ListCollectionView icv = CollectionViewSource
                                    .GetDefaultView(DataGridSolderingsInUse.ItemsSource)
                                    as ListCollectionView;
            // GetDefaultView returns the view that belongs to the collection, not to this grid.
            // Without this line, the IsInUse filter would stay on any other control that shows the
            // same station collection.
            icv.Filter = null;
        }

        // 后台服务器上场
        [Conditional("QUICK_SOLDERING_TS_SERVICE_WCF")]
        private void Quick_SolderingTsService_Open()
        {
            service = new SolderingTsService();

            host = new ServiceHost(service);

            host.Open();
        }

        // 后台服务器下场
        [Conditional("QUICK_SOLDERING_TS_SERVICE_WCF")]
        private void Quick_SolderingTsService_Close()
        {
            host.Close();
        }

        // 更新：排序
        private void DataGrid_UpdateUI_Sort()
        {
            var soldering = DataGridSolderingsInUse.ItemsSource;
        }

        // 更新：过滤
        private void DataGrid_UpdateUI_Filter_SolderingInUse()
        {
            // Without an ItemsSource there is no view to filter, so nothing is set.
            if (DataGridSolderingsInUse.ItemsSource != null)
            {
                ListCollectionView icv = CollectionViewSource
                                        .GetDefaultView(DataGridSolderingsInUse.ItemsSource)
                                        as ListCollectionView;
                // Live filtering on "IsInUse" makes the view re-run the filter for an item
                // whenever that property changes. A station switched into or out of use then
                // appears or disappears without a manual Refresh, provided the items raise
                // property-change notifications.
                icv.IsLiveFiltering = true;

                //LiveFilteringProperty
                icv.LiveFilteringProperties.Add("IsInUse");

                // Filter the Data to Products 
                icv.Filter = (item) =>
                {
                    // Items are cast straight to SolderingTs, so the collection must hold only
                    // that type. For example, with three stations whose IsInUse is true, false and
                    // true, the grid shows two rows.
                    SolderingTs st = (SolderingTs)item;
                    return st.IsInUse;
                };
            }
        }

        // 更新：过滤
        private int DataGrid_UpdateUI_Filter_SolderingConnected_GetCount()
        {
            // Replaces the grid's IsInUse filter with one that also requires IsConnectStatus and
            // returns how many items pass; the new filter stays on the view afterwards, so the
            // grid then lists only connected stations in use. Returns 0 when no ItemsSource is
            // set.
            if (DataGridSolderingsInUse.ItemsSource != null)
            {
                ListCollectionView icv = CollectionViewSource
                                        .GetDefaultView(DataGridSolderingsInUse.ItemsSource)
                                        as ListCollectionView;

                // Filter the Data to Products 
                icv.Filter = (item) =>
                {
                    SolderingTs st = (SolderingTs)item;
                    return st.IsInUse == true && st.IsConnectStatus == true;
                };

                // Get the Count
                return icv.Count;
            }

            return 0;
        }

        private void DataGridSolderingsInUse_LoadingRow(object sender, DataGridRowEventArgs e)
        {
            // Row enabling is decided when a row is loaded; refreshing the connection reloads the
            // rows, so a row whose station has connected since is enabled again.
            SolderingTs curSoldering = (SolderingTs)e.Row.DataContext;

            // 当焊机未连接时，此行禁用一片灰色
            e.Row.IsEnabled = curSoldering.IsConnectStatus;
        }

        /// <summary>
        /// Row details are built separately from the row, so they get their own enabling from the
        /// same connection status, read once when the details load.
        /// </summary>
        private void DataGridSolderingsInUse_LoadingRowDetails(object sender, DataGridRowDetailsEventArgs e)
        {
            SolderingTs curSoldering = (SolderingTs)e.Row.DataContext;

            // 当焊机未连接时，展开行禁用一片灰色
            e.DetailsElement.IsEnabled = curSoldering.IsConnectStatus;
        }

        /// <summary>
        /// Selects stations that are both in use and connected, copies them into a new
        /// ObservableCollection and shows the high-authority dialog modally. e.Handled is set only
        /// after the dialog closes and stays unset when no station qualifies. For example, with
        /// four stations of which two are in use and one of those is connected, the dialog receives
        /// one station.
        /// </summary>
        private void ShowTotalSolderingsHighAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Linq: 焊机总台数 >= 1
            List<SolderingTs> solderingTss = _quickSolderings.Solderings.Where(soldering =>
            {
                return soldering.IsInUse && soldering.IsConnectStatus;
            }).ToList();

            // The copy is a snapshot: stations that connect or disconnect while the dialog is open
            // are neither added to it nor removed from it.
            ObservableCollection<SolderingTs> selectedSolderingTss = new ObservableCollection<SolderingTs>(solderingTss);

            int nCntSelectedSolderingTss = selectedSolderingTss.Count;

            // 断开连接 0台
            if (nCntSelectedSolderingTss == 0)
            {
                // Shows the localized no-connection text from the application resources and
                // returns without opening any window.
                System.Windows.MessageBox.Show(string.Format(CultureInfo.CurrentCulture,
                                               Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString()));
                return;
            }

            TotalSolderingsHighAuthorityWindow win = new TotalSolderingsHighAuthorityWindow
                                                        (
                                                            _quickSolderings,
                                                            selectedSolderingTss,
                                                            _currentUserLogin
                                                        );

            // ShowDialog blocks here until the dialog is closed.
            win.ShowDialog();

            // 关联命令: 窗口成功加载
            e.Handled = true;
        }

        /// <summary>
        /// Uses the same selection, snapshot and zero check as the high-authority command, but
        /// opens the mid-authority dialog.
        /// </summary>
        private void ShowTotalSolderingsMidAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Linq: 焊机总台数 >= 1
            List<SolderingTs> solderingTss = _quickSolderings.Solderings.Where(soldering =>
            {
                return soldering.IsInUse && soldering.IsConnectStatus;
            }).ToList();

            ObservableCollection<SolderingTs> selectedSolderingTss
                = new ObservableCollection<SolderingTs>(solderingTss);

            int nCntSelectedSolderingTss = selectedSolderingTss.Count;

            // 断开连接 0台
            if (nCntSelectedSolderingTss == 0)
            {
                System.Windows.MessageBox.Show(string.Format(CultureInfo.CurrentCulture,
                                               Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString()));
                return;
            }

            // Show Window
            TotalSolderingsMidAuthorityWindow win
                = new TotalSolderingsMidAuthorityWindow(_quickSolderings, selectedSolderingTss, _currentUserLogin);
            win.ShowDialog();

            // 关联命令: 窗口成功加载
            e.Handled = true;
        }

        /// <summary>
        /// Uses the same selection, snapshot and zero check again, but opens the low-authority
        /// dialog.
        /// </summary>
        private void ShowTotalSolderingsLowAuthorityWindowCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Linq: 焊机总台数 >= 1
            List<SolderingTs> solderingTss = _quickSolderings.Solderings.Where(soldering =>
            {
                return soldering.IsInUse && soldering.IsConnectStatus;
            }).ToList();

            ObservableCollection<SolderingTs> selectedSolderingTss = new ObservableCollection<SolderingTs>(solderingTss);

            int nCntSelectedSolderingTss = selectedSolderingTss.Count;

            // 断开连接 0台
            if (nCntSelectedSolderingTss == 0)
            {
                System.Windows.MessageBox.Show(string.Format(CultureInfo.CurrentCulture,
                                               Application.Current.TryFindResource("MsgNoConnectionSoldering").ToString()));
                return;
            }

            TotalSolderingsLowAuthorityWindow win = new TotalSolderingsLowAuthorityWindow
                                                    (
                                                        _quickSolderings,
                                                        selectedSolderingTss,
                                                        _currentUserLogin
                                                    );

            win.ShowDialog();

            // 关联命令: 窗口成功加载
            e.Handled = true;
        }

        // 单类命令：高等权限
        private void ButtonSingleSolderingHighAuthority_Clicked(object sender, RoutedEventArgs e)
        {
            // 焊机
            Button btn = (Button)sender;
            // The button's Tag carries the row's SolderingTs; a Tag of any other type makes this
            // cast throw.
            SolderingTs curSoldering = (SolderingTs)btn.Tag;

            // 弹出新窗口：高等权限
            SingleSolderingHighAuthorityWindow win = new SingleSolderingHighAuthorityWindow(curSoldering, _quickSolderings, _currentUserLogin);
            win.ShowDialog();
        }

        // 单类命令：中等权限
        private void ButtonSingleSolderingMidAuthority_Clicked(object sender, RoutedEventArgs e)
        {
            // 获取焊机
            Button btn = (Button)sender;
            // Follows the same pattern as the high-authority button: the station from Tag, the
            // shared collection and the login go to the mid-authority window.
            SolderingTs curSoldering = (SolderingTs)btn.Tag;

            // 新窗口：中级权限
            SingleSolderingMidAuthorityWindow win = new SingleSolderingMidAuthorityWindow(curSoldering, _quickSolderings, _currentUserLogin);
            win.ShowDialog();
        }

        // 单类命令：低等权限
        private void ButtonSingleSolderingLowAuthority_Clicked(object sender, RoutedEventArgs e)
        {
            // 获取焊机
            Button btn = (Button)sender;
            SolderingTs curSoldering = (SolderingTs)btn.Tag;

            // 新窗口：低等权限
            SingleSolderingLowAuthorityWindow win = new SingleSolderingLowAuthorityWindow(curSoldering, _quickSolderings, _currentUserLogin);
            win.ShowDialog();
        }

        // 单类命令：实时
        private void ButtonSingleRealChart_Clicked(object sender, RoutedEventArgs e)
        {
            // 获取焊机
            Button btn = (Button)sender;
            // The chart windows receive the shared temperature records rather than the station
            // collection.
            SolderingTs curSoldering = (SolderingTs)btn.Tag;

            // Any exception from building or showing the chart window is shown and goes no
            // further, so a failing chart does not take down the main window.
            try
            {
                //新窗口：实时
                SingleSolderingRealChartWindow win = new SingleSolderingRealChartWindow(curSoldering, _quickTempRecords);
                win.ShowDialog();
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message);
            }
        }

        // 单类命令：历史
        private void ButtonSingleHistoryChart_Clicked(object sender, RoutedEventArgs e)
        {
            // 获取焊机
            Button btn = (Button)sender;
            SolderingTs curSoldering = (SolderingTs)btn.Tag;

            // As with the real-time chart, failures are shown in a message box and go no further;
            // this window also receives the main window itself as its first argument.
            try
            {
                //新窗口：历史
                SingleSolderingHistoryChartWindow win = new SingleSolderingHistoryChartWindow(this, curSoldering, _quickTempRecords);
                win.ShowDialog();
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message);
            }
        }

        // 刷新焊机连接
        private void ButtonRefreshConnection_Click(object sender, RoutedEventArgs e)
        {
            // Mouse: Busy Status ON
            Cursor = Cursors.AppStarting;

            // 在使用前检查 “串口的状态”
            if (IsSerialPortOk())
            {
                // 刷新焊机的 “连接状态”
                _quickSolderings.Update_IsConnectStatus_SolderingsInUse();

                // 更新已连接焊机的序列号
                _quickSolderings.Update_SerialNumber_SolderingsConnected();

                // 更新已连接焊机的全部数据
                _quickSolderings.Update_AllBytes_SolderingsConnected();

                // Reloads the rows, so their enabling follows the new connection status.
                DataGridSolderingsInUse.Items.Refresh();
            }

            // Mouse: Busy Status OFF
            Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Shows the localized serial-port message and returns false when the port is not OK, so
        /// the caller skips all station updates.
        /// </summary>
        private bool IsSerialPortOk()
        {
            // 串口
            if (_quickSerialPort.IsPortOK == false)
            {
                System.Windows.MessageBox.Show(string.Format(CultureInfo.CurrentCulture,
                                               Application.Current.TryFindResource("MsgAbnormalSerialPortNoConnection").ToString()));

                return false;
            }

            // 串口状态良好
            return true;
        }

        private void CheckBoxIsShowChannel_Checked(object sender, RoutedEventArgs e)
        {
            // 流道选择框-已选中
        }

        private void CheckBoxIsShowChannel_Unchecked(object sender, RoutedEventArgs e)
        {
            // 流道选择框-已取消
        }

        private void CheckBoxIsShowRowDetail_Checked(object sender, RoutedEventArgs e)
        {
            // VisibleWhenSelected shows the details only under the selected row, not under every
            // row.
            DataGridSolderingsInUse.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.VisibleWhenSelected;
        }

        private void CheckBoxIsShowRowDetail_Unchecked(object sender, RoutedEventArgs e)
        {
            DataGridSolderingsInUse.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.Collapsed;
        }

        // 【开始】刷新焊机后台任务
        private void BackgroundWorkerUpdateDataGrid_DoWork(object sender, DoWorkEventArgs e)
        {
            // 后台任务: 更新焊机
            WorkerUpdateSolderings.DoWork(_quickSolderings, _backgroundWorkerUpdateDataGrid);

            // Checked after WorkerUpdateSolderings.DoWork returns. Setting e.Cancel makes
            // RunWorkerCompleted see Cancelled, so a stop requested on closing is not reported as
            // an error. An exception thrown by DoWork reaches the completed handler as e.Error.
            if (_backgroundWorkerUpdateDataGrid.CancellationPending)
            {
                e.Cancel = true;
            }
        }

        // 【结束】刷新焊机后台任务
        private void BackgroundWorkerUpdateDataGrid_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A cancelled run shows nothing, an error is shown, and a run that ends with neither
            // does nothing. RunWorkerCompleted runs on the thread that called RunWorkerAsync, here
            // the UI thread, so a MessageBox can be shown.
            if (e.Cancelled)
            {
                return;
            }

            var error = e.Error;
            if (error != null) System.Windows.MessageBox.Show(error.Message);
        }

        // 【开始】记录焊机温度后台任务
        private void BackgroundWorkerRecordTemp_DoWork(object sender, DoWorkEventArgs e)
        {
            // 后台记录温度
            WorkerRecordTemp.DoWork(_quickTempRecords, _backgroundWorkerRecordTemp);

            // Marks cancellation the same way as the grid worker; here Cancelled is what triggers
            // writing the records in the completed handler.
            if (_backgroundWorkerRecordTemp.CancellationPending)
            {
                e.Cancel = true;
            }
        }

        // 【结束】记录焊机温度后台任务: 将实时温度信息写入文件
        private void BackgroundWorkerRecordTemp_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Temperature records are written to file when the worker was cancelled, which
            // happens on window closing, or when it ended with an error, which is then shown; a
            // worker that ends by itself writes nothing.
            if (e.Error != null) System.Windows.MessageBox.Show(e.Error.Message);
            if (e.Cancelled || e.Error != null)
            {
                // Each entry pairs a station key with its record object; only stations still in
                // use have their recorded points written.
                var temperatureRecords = _quickTempRecords.TemperatureRecords;

                // “并行”处理可适当增加效率
                Parallel.ForEach(temperatureRecords, things =>
                {
                    if (things.Key.IsInUse)
                    {
                        things.Value.WriteFile_FromRecordPoints();
                    }
                });
            }
            else
            {
                var error = e.Error;
            }
        }

        // 【开始】检测报警后台任务
        private void BackgroundWorkerCheckAlarm_DoWork(object sender, DoWorkEventArgs e)
        {
            // 后台任务：检测报警
            WorkerCheckAlarm.DoWork(_quickSolderings, _backgroundWorkerCheckAlarm);

            // Marks cancellation the same way as the other workers; WorkerCheckAlarm receives the
            // shared station collection and this worker.
            if (_backgroundWorkerCheckAlarm.CancellationPending)
            {
                e.Cancel = true;
            }
        }

        // 【结束】检测报警后台任务
        private void BackgroundWorkerCheckAlarm_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Handles completion the same way as the grid worker: cancellation is silent and an
            // error is shown.
            if (e.Cancelled)
            {
                return;
            }

            var error = e.Error;
            if (error != null) System.Windows.MessageBox.Show(error.Message);
        }
    }
}
