/*
 * Lets the current user log on or off with a password, switch to another user, change their
 * password and, for a super administrator, open user management. One QuickUsers instance is shared
 * with the child dialogs, and _currUser tracks its CurrentUserLogin. Button enablement and
 * visibility are set by hand in the constructor and in each handler to mirror the login state. The
 * password change and the "close after login" setting are saved on background tasks.
 */
using System.Threading.Tasks;
using System.Windows;
using QuickLibrary.Utility;
using BriteTra.ViewModel;

namespace BriteTra
{
    public partial class QuickUserLoginWindow
    {
        /// <summary>
        /// Shared user list from the caller, also handed to the select and manage dialogs.
        /// </summary>
        private readonly QuickUsers _quickUsers;
        /// <summary>
        /// Replaced when another user is picked, and the two data contexts are rebound at that
        /// point.
        /// </summary>
        private ZalriVo.User.UserLogin _currUser;
        public QuickUserLoginWindow(QuickUsers quickUsers)
        {
            _quickUsers = quickUsers;
            _currUser = _quickUsers.CurrentUserLogin;

            InitializeComponent();
            Activated += QuickUserLoginWindow_Actived;

            LabelHeaderUserName.DataContext = _currUser;
            GroupBoxUserLogin.DataContext = _currUser;
            CheckBoxIsLoginOkQuit.DataContext = _quickUsers;

            // The initial buttons follow the stored login state. When logged on, Log On is
            // disabled and user selection is hidden. User management is shown only for a super
            // administrator.
            if (_currUser.UserLoginState == ZalriVo.User.UserLoginStateLevel.UserLoginOn)
            {

                ButtonLoginOn.IsEnabled = false;
                ButtonLoginOff.IsEnabled = true;
                ButtonSelectUser.Visibility = Visibility.Hidden;

                if (_currUser.UserAuthority == ZalriVo.User.UserAuthorityLevel.UserAuthoritySuperAdministrator)
                {
                    ButtonUserManage.Visibility = Visibility.Visible;
                }
                else
                {
                    ButtonUserManage.Visibility = Visibility.Hidden;
                }

            }
            else
            {
                ButtonLoginOn.IsEnabled = true;
                ButtonLoginOff.IsEnabled = false;
                ButtonSelectUser.Visibility = Visibility.Visible;
                ButtonUserManage.Visibility = Visibility.Hidden;
            }
        }

        private void QuickUserLoginWindow_Actived(object sender, System.EventArgs e)
        {
            PasswordBoxUserPassword.Focus();
        }

        #region 窗口命令
        private void ButtonLoginOn_Click(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrEmpty(PasswordBoxUserPassword.Password))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgPasswordNoNull").ToString());
                return;
            }

            // The typed password is hashed with the user's stored salt and compared with the
            // stored hash. The plain text is not kept.
            var salt = _currUser.UserSalt;
            if (QuickEncryptPassWord.EncryptPwd(PasswordBoxUserPassword.Password, salt) == _currUser.UserPassword)
            {
                _currUser.UserLoginState = ZalriVo.User.UserLoginStateLevel.UserLoginOn;
                ButtonLoginOn.IsEnabled = false;
                ButtonLoginOff.IsEnabled = true;
                ButtonSelectUser.Visibility = Visibility.Hidden;

                // ButtonUserManage is already hidden in every logged-off state, so only the
                // super-administrator case has to change it here.
                if (_currUser.UserAuthority == ZalriVo.User.UserAuthorityLevel.UserAuthoritySuperAdministrator)
                {
                    ButtonUserManage.Visibility = Visibility.Visible;
                }
                // Clears the typed password from the control once the log on has succeeded.
                PasswordBoxUserPassword.Clear();

                // When the box is ticked, a successful log on also closes the window, which runs
                // the Closed handler that saves this setting.
                if (CheckBoxIsLoginOkQuit.IsChecked == true)
                {
                    Close();
                }

            }
            else
            {
                MessageBox.Show(App.Current.TryFindResource("MsgPasswordErrorInputAgain").ToString());
            }
        }

        private void ButtonLoginOff_Click(object sender, RoutedEventArgs e)
        {
            // Logging off changes only the in-memory state and the buttons; nothing is saved here.
            _currUser.UserLoginState = ZalriVo.User.UserLoginStateLevel.UserLoginOff;
            ButtonLoginOn.IsEnabled = true;
            ButtonLoginOff.IsEnabled = false;
            ButtonSelectUser.Visibility = Visibility.Visible;
            ButtonUserManage.Visibility = Visibility.Hidden;
            PasswordBoxUserPassword.Focus();

        }

        private void ButtonModifyPassword_Click(object sender, RoutedEventArgs e)
        {
            var modifyPasswordWindow = new QuickUserModifyPasswordWindow(_currUser);
            var result = modifyPasswordWindow.ShowDialog();
            // ShowDialog returns a nullable bool. Only an explicit true leads to the save, and by
            // then the dialog has already replaced _currUser's salt and hash.
            if (result.HasValue && result.Value)
            {
                // The save runs on a thread-pool task, so the success message appears without
                // waiting for the write to finish.
                Task.Run(() => _quickUsers.SaveToDb(_currUser));
                MessageBox.Show(App.Current.TryFindResource("MsgPasswordSuccessChanged").ToString());
            }
        }

        private void ButtonSelectUser_Click(object sender, RoutedEventArgs e)
        {
            var selectUser = new QuickUserSelectWindow(_quickUsers);
            var result = selectUser.ShowDialog();
            if (result.HasValue && result.Value)
            {
                // QuickUsers is asked to refresh its current user. The window then re-reads
                // CurrentUserLogin and rebinds the header and the login group to it.
                _quickUsers.GetCurrentUserLogin();

                _currUser = _quickUsers.CurrentUserLogin;
                LabelHeaderUserName.DataContext = _currUser;
                GroupBoxUserLogin.DataContext = _currUser;

            }
        }

        private void ButtonUserManage_Click(object sender, RoutedEventArgs e)
        {
            var userManage = new QuickUserManageWindow(_quickUsers);
            // Modal; nothing in this window is refreshed after it closes.
            userManage.ShowDialog();
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        #endregion

        private void QuickUserLoginWindow_Closed(object sender, System.EventArgs e)
        {
            // Runs whichever way the window was closed, saving the setting on a background task.
            Task.Run(() => _quickUsers.SaveToSetting_IsLoginOKQuit());

        }
    }
}
