/*
 * Lets a logged-in staff user push temperature unit and password settings to the soldering
 * stations selected in a list box, with one Modbus write per connected station. The window keeps
 * the station collection and the QuickSolderings writer passed in by its caller, and binds its tab
 * to the TotalSolderingSetting held by the application's QuickAllSolderingsSetting. While the
 * window is open, every station's IsReceivingWriting flag is true. On closing, the flag is
 * cleared, the shared settings are saved and the station list is written to the database. Every
 * action button follows the same path: it stops with a message if nothing is selected, skips
 * stations that are not connected, and updates a station's local property only when its write
 * returns true.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using BriteTra.ViewModel;
using ZalriVo.Soldering;
using ZalriVo.Total;
using ZalriVo.User;

namespace BriteTra
{
    /// <summary>
    /// TotalSolderingsHighAuthorityWindow.xaml 的交互逻辑
    /// </summary>
    public partial class TotalSolderingsHighAuthorityWindow : Window
    {
        #region - Private Field -
        /// <summary>
        /// The same collection the caller holds. The list box shows it, and the load and close
        /// handlers walk every item in it, selected or not.
        /// </summary>
        private ObservableCollection<SolderingTs> _solderings = null;
        /// <summary>
        /// Performs the per-station writes and the database save on close. Each write returns a
        /// bool that decides whether the matching local station property is changed.
        /// </summary>
        private QuickSolderings _quickSolderings = null;
        private QuickAllSolderingsSetting _quickAllSolderingsSetting = null;
        /// <summary>
        /// Shared settings from QuickAllSolderingsSetting; the tab binds to them and they are saved on close.
        /// </summary>
        private TotalSolderingSetting _totalSolderingSetting = null;
        #endregion - Private Field -


        #region - Constructor -
        public TotalSolderingsHighAuthorityWindow(QuickSolderings quickSolderings, ObservableCollection<SolderingTs> solderings, UserLogin currentUserLogin)
        {
            this._quickSolderings = quickSolderings;
            this._solderings = solderings;
            // Both settings fields come from App.BusinessLogic rather than the constructor, so
            // this window and the low-authority window share one settings object, and Save on
            // close writes it.
            this._quickAllSolderingsSetting = App.BusinessLogic.QuickAllSolderingsSetting;
            this._totalSolderingSetting = App.BusinessLogic.QuickAllSolderingsSetting.TotalSolderingSetting;

            // The named controls used below exist only after this call, so the item source, data
            // context and enable flags must be set after it.
            this.InitializeComponent();

            ListBoxSolderings.ItemsSource = _solderings;
            // The Set Password handler sends _totalSolderingSetting.Password, which is the object
            // bound here, so the tab and the handlers work on the same value.
            TabControlHighAuthority.DataContext = _totalSolderingSetting;

            // Only a logged-in staff user gets the controls; any other user or state disables
            // them and the select buttons. Quit always stays enabled.
            if (currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthorityStaff)
            {
                if (currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
                {
                    GridHighAuthorityTotalSoldering.IsEnabled = true;
                }
                else
                {
                    GridHighAuthorityTotalSoldering.IsEnabled = false;
                    ButtonSelectAll.IsEnabled = false;
                    ButtonUnselectAll.IsEnabled = false;
                }
            }
            else
            {
                GridHighAuthorityTotalSoldering.IsEnabled = false;
                ButtonSelectAll.IsEnabled = false;
                ButtonUnselectAll.IsEnabled = false;
            }
            
            // The handlers are attached whatever the login state, so even a window with disabled
            // controls flags the stations on load and saves on close.
            this.Loaded += TotalSolderingsHighAuthorityWindow_Loaded;
            this.Closing += TotalSolderingsHighAuthorityWindow_Closing;
        }
        #endregion - Constructor -


        #region - Window Event -
        private void TotalSolderingsHighAuthorityWindow_Loaded(object sender, RoutedEventArgs e)
        {   
            foreach (SolderingTs soldering in _solderings)
            {
                // Set on every station for as long as the window is open; Closing clears the same
                // flag on the same items.
                soldering.IsReceivingWriting = true;
            }
        }

        private void TotalSolderingsHighAuthorityWindow_Closing(object sender, CancelEventArgs e)
        {
            foreach (SolderingTs soldering in _solderings)
            {
                soldering.IsReceivingWriting = false;
            }

            // The shared settings are saved before the station list. Both saves run on every
            // close, including when nothing changed or the controls were disabled.
            _quickAllSolderingsSetting.Save();
            _quickSolderings.SaveToDb_List(_solderings);
        }
        #endregion - Window Event -


        #region - Button Event -
        private void ButtonTempUnitCentigrade_Click(object sender, RoutedEventArgs e)
        {
            // The shared unit setting changes before the selection check, so it is updated even
            // when nothing is selected and no station is written.
            _totalSolderingSetting.IsFahrenheit = false;
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                // Each write runs synchronously inside this handler, so the busy cursor covers the
                // whole loop over the selection.
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    // Stations that are not connected are skipped without notice, and a failed
                    // write leaves IsFahrenheit unchanged, so the list shows only values a station
                    // accepted.
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_IsFahrenheit(_selectedSoldering, false);
                        if (result == true)
                        {
                            _selectedSoldering.IsFahrenheit = false;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        private void ButtonTempUnitFahrenheit_Click(object sender, RoutedEventArgs e)
        {
            // Same steps as the centigrade handler, with true in place of false for both the
            // shared setting and each station.
            _totalSolderingSetting.IsFahrenheit = true;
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
                        bool result = _quickSolderings.ModbusWrite_IsFahrenheit(_selectedSoldering, true);
                        if (result == true)
                        {
                            _selectedSoldering.IsFahrenheit = true;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        private void ButtonLock_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                // A fresh random value is drawn until it differs from the stored shared password,
                // so each Lock press changes the stored value.
                int password = CreateRandomPassword();
                while (password == _totalSolderingSetting.Password)
                {
                    password = CreateRandomPassword();
                }
                _totalSolderingSetting.Password = password;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        // If the new value equals a station's current password, it is lowered by
                        // one so that station's password still changes. For example, a shared
                        // value of 5000 on a station already at 5000 writes 4999. Because
                        // CreateRandomPassword never returns less than 2, the result is at least 1
                        // and never the 0 that Unlock writes. This per-station value is not copied
                        // back into _totalSolderingSetting.
                        int newPassword = password;
                        if (newPassword == _selectedSoldering.Password)
                        {
                            newPassword--;
                        }

                        bool result = _quickSolderings.ModbusWrite_Password(_selectedSoldering, newPassword);
                        if (result == true)
                        {
                            _selectedSoldering.Password = newPassword;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        private static int CreateRandomPassword()
        {
            byte[] bytes = new byte[4];
            // Four bytes from the cryptographic generator are read as one uint.
            using (RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider())
            {
                rng.GetBytes(bytes);
            }
            // A uint modulo 999998 lies in 0..999997, so adding 2 gives 2..999999, and the cast to
            // int cannot overflow.
            return 2 + (int)(BitConverter.ToUInt32(bytes, 0) % 999998u);
        }

        private void ButtonUnlock_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {
                this.Cursor = Cursors.AppStarting;
                // Zero is stored in the shared setting before any write. A connected station whose
                // write fails keeps its old Password, so stations and the shared value can then
                // disagree.
                _totalSolderingSetting.Password = 0;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        bool result = _quickSolderings.ModbusWrite_Password(_selectedSoldering, 0);
                        if (result == true)
                        {
                            _selectedSoldering.Password = 0;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }


        private void ButtonSetPassword_Click(object sender, RoutedEventArgs e)
        {
            if (ListBoxSolderings.SelectedItems.Count == 0)
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
                return;
            }
            else
            {   
                // A validation error on the password box stops the handler here, after the
                // selection check and before the cursor changes, so an invalid entry sends
                // nothing.
                if (Validation.GetHasError(TextBoxSetPassword) == true)
                    return;
                
                this.Cursor = Cursors.AppStarting;
                foreach (var item in ListBoxSolderings.SelectedItems)
                {
                    SolderingTs _selectedSoldering = item as SolderingTs;
                    if (_selectedSoldering.IsConnectStatus == true)
                    {
                        // Every connected selected station gets the same shared password, unlike
                        // Lock, which adjusts a duplicate value per station.
                        bool result = _quickSolderings.ModbusWrite_Password(_selectedSoldering, _totalSolderingSetting.Password);
                        if (result == true)
                        {
                            _selectedSoldering.Password = _totalSolderingSetting.Password;
                        }
                    }
                }
                this.Cursor = Cursors.Arrow;
            }
        }

        private void TextBox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            TextBox tb = (sender as TextBox);
            // A box that already has focus takes the click as usual, to place the caret.
            if (tb == null || tb.IsKeyboardFocusWithin)
            {
                return;
            }
            // Focusing the box and marking the click handled keeps this first click from placing
            // the caret, so the SelectAll in TextBoxSetPassword_GotFocus stays in effect.
            Keyboard.Focus(tb);
            e.Handled = true;
        }

        private void ButtonSelectAll_Click(object sender, RoutedEventArgs e)
        {
            // Only the list box selection changes; the action buttons then act on every station in
            // the list.
            ListBoxSolderings.SelectAll();
        }

        private void ButtonUnselectAll_Click(object sender, RoutedEventArgs e)
        {
            ListBoxSolderings.UnselectAll();
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            // Close raises Closing, which clears the flags and runs both saves.
            this.Close();
        }
        #endregion - Button Event -

        private void TextBoxSetPassword_GotFocus(object sender, RoutedEventArgs e)
        {
            // Selecting the whole text on focus lets a new password be typed over the old one.
            // Together with the mouse handler above, this also works when the box is entered by a
            // click.
            TextBoxSetPassword.SelectAll();
        }
    }
}
