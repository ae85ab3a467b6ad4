/*
 * Lets any logged-in user set the channel and buzzer of the soldering stations selected in a list
 * box, with one Modbus write per connected station. As in the high-authority window, it keeps the
 * caller's station collection and QuickSolderings writer and binds its tab to the application's
 * shared TotalSolderingSetting. Every station is flagged with IsReceivingWriting while the window
 * is open. Closing clears the flags, saves the shared settings and writes the station list to the
 * database. Each action handler stops with a message when nothing is selected, skips stations that
 * are not connected, and changes a station's local property only when its write returns true.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZalriVo.Soldering;
using ZalriVo.Total;
using BriteTra.ViewModel;
using ZalriVo.User;

namespace BriteTra
{
    /// <summary>
    /// TotalSolderingsLowAuthorityWindow.xaml 的交互逻辑
    /// </summary>
    public partial class TotalSolderingsLowAuthorityWindow : Window
    {
        #region - Private Field -
        /// <summary>
        /// The caller's collection. The list box shows it, and the load and close handlers walk all
        /// of it, not just the selection.
        /// </summary>
        private ObservableCollection<SolderingTs> _solderings = null;
        /// <summary>
        /// Performs the channel and buzzer writes and the database save. Each write's bool result
        /// decides whether the local station property is updated.
        /// </summary>
        private QuickSolderings _quickSolderings = null;
        private QuickAllSolderingsSetting _quickAllSolderingsSetting = null;
        /// <summary>
        /// Shared settings from QuickAllSolderingsSetting; the tab binds to them and they are saved on close.
        /// </summary>
        private TotalSolderingSetting _totalSolderingSetting = null;
        #endregion - Private Field -

        #region - Constructor -
        public TotalSolderingsLowAuthorityWindow(QuickSolderings quickSolderings, ObservableCollection<SolderingTs> solderings, UserLogin currentUserLogin)
        {
            this._quickSolderings = quickSolderings;
            this._solderings = solderings;
            // Taken from App.BusinessLogic, so this window and the high-authority window share one
            // settings object, which Save writes on close.
            this._quickAllSolderingsSetting = App.BusinessLogic.QuickAllSolderingsSetting;
            this._totalSolderingSetting = App.BusinessLogic.QuickAllSolderingsSetting.TotalSolderingSetting;

            // The named controls used below exist only after this call, so the item source, data
            // context and enable flags must follow it.
            this.InitializeComponent();

            ListBoxSolderings.ItemsSource = _solderings;
            // The tab binds to the shared settings, but the channel and buzzer handlers here write
            // only to stations and never to _totalSolderingSetting.
            TabControlLowAuthority.DataContext = _totalSolderingSetting;

            // Any authority level may use this window, but only while logged in. Offline users also
            // lose the select buttons, while Quit stays enabled.
            if (currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
            {
                GridLowAuthorityTotalSoldering.IsEnabled = true;
            }
            else
            {
                GridLowAuthorityTotalSoldering.IsEnabled = false;
                ButtonSelectAll.IsEnabled = false;
                ButtonUnselectAll.IsEnabled = false;
            }

            // Attached whatever the login state, so a window with disabled controls still flags
            // the stations on load and saves on close.
            this.Loaded += TotalSolderingsLowAuthorityWindow_Loaded;
            this.Closing += TotalSolderingsLowAuthorityWindow_Closing;
        }
        #endregion - Constructor -


        #region - Window Event -
        private void TotalSolderingsLowAuthorityWindow_Loaded(object sender, RoutedEventArgs e)
        {   
            foreach (SolderingTs soldering in _solderings)
            {
                // Set on every station for as long as the window is open; Closing clears it on the
                // same items.
                soldering.IsReceivingWriting = true;
            }
        }

        private void TotalSolderingsLowAuthorityWindow_Closing(object sender, CancelEventArgs e)
        {
            foreach (SolderingTs soldering in _solderings)
            {
                soldering.IsReceivingWriting = false;
            }

            // The shared settings are saved before the station list. Both run on every close, even
            // when no write was made.
            _quickAllSolderingsSetting.Save();
            _quickSolderings.SaveToDb_List(_solderings);
        }
        #endregion - Window Event -


        #region - Button Event -
        #region - Button CH -
        /// <summary>
        /// The CH1, CH2 and CH3 handlers differ only in the ChannelUnitLevel they write and then
        /// store.
        /// </summary>
        private void ButtonCh1_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                // Each write runs synchronously in this handler, so the busy cursor spans the
                // whole loop.
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    // Stations that are not connected are skipped without notice, and a failed
                    // write keeps the old ChannelUnit, so the list shows only channels a station
                    // accepted.
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_Channel(_selectedSoldering, ChannelUnitLevel.CH1);
                        if (result == true)
                        {
                            _selectedSoldering.ChannelUnit = ChannelUnitLevel.CH1;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Same path as CH1, writing and storing ChannelUnitLevel.CH2.
        /// </summary>
        private void ButtonCh2_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_Channel(_selectedSoldering, ChannelUnitLevel.CH2);
                        if (result == true)
                        {
                            _selectedSoldering.ChannelUnit = ChannelUnitLevel.CH2;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Same path as CH1, writing and storing ChannelUnitLevel.CH3.
        /// </summary>
        private void ButtonCh3_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_Channel(_selectedSoldering, ChannelUnitLevel.CH3);
                        if (result == true)
                        {
                            _selectedSoldering.ChannelUnit = ChannelUnitLevel.CH3;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }
        #endregion - Button CH -


        #region - Button Buzz -
        /// <summary>
        /// Buzz on and buzz off both call ModbusWrite_BuzzOn, sending true or false, and copy that
        /// value into BuzzOn only when the write returns true.
        /// </summary>
        private void ButtonBuzzOn_Click(object sender, RoutedEventArgs e)
        {
           if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    // An unconnected station is passed over, and a failed write leaves BuzzOn as
                    // it was.
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_BuzzOn(_selectedSoldering, true);
                        if (result == true)
                        {
                            _selectedSoldering.BuzzOn = true;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Same path as buzz on, with false for both the write and the stored value.
        /// </summary>
        private void ButtonBuzzOff_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_BuzzOn(_selectedSoldering, false);
                        if (result == true)
                        {
                            _selectedSoldering.BuzzOn = false;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }
        #endregion - Button Buzz -


        /// <summary>
        /// Only the list box selection changes; the action buttons then act on every station in the
        /// list.
        /// </summary>
        private void ButtonSelectAll_Click(object sender, RoutedEventArgs e)
        {
            ListBoxSolderings.SelectAll();
        }

        private void ButtonUnselectAll_Click(object sender, RoutedEventArgs e)
        {
            ListBoxSolderings.UnselectAll();
        }

        /// <summary>
        /// Close raises Closing, which clears the flags and runs both saves.
        /// </summary>
        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
        #endregion - Button Event -
    }
}
