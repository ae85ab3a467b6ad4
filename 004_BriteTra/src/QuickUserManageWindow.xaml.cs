/*
 * Lists the users from the shared QuickUsers and lets the operator add users, delete any user who
 * is not a super administrator, and reset a user's password. The list box, the header label, the
 * delete button and the reset button all work on _selectUser. The user whose id matches
 * QuickUsers.UserLoginId at construction is kept as the selection to return to after a delete. New
 * passwords are salted and hashed here before reaching QuickUsers.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using ZalriVo.User;
using QuickLibrary.Utility;
using BriteTra.ViewModel;

namespace BriteTra
{
    public partial class QuickUserManageWindow
    {
        private readonly QuickUsers _quickUser;
        private ObservableCollection<UserLogin> _users;
        private UserLogin _selectUser;
        private readonly UserLogin _InitialUser;

        public QuickUserManageWindow(QuickUsers quickUser)
        {
            _quickUser = quickUser;
            _users = _quickUser.UserLogins;

            // Finds the user whose id matches QuickUsers.UserLoginId. If none matches, both fields
            // stay null and the list opens with nothing selected. If several match, the last one
            // wins.
            foreach (var user in _users)
            {
                if (_quickUser.UserLoginId == user.UserLoginId)
                {
                    _InitialUser = user;
                    _selectUser = user;
                }
            }

            InitializeComponent();

            ListBoxSelectUsers.ItemsSource = _users;
            ListBoxSelectUsers.SelectedItem = _selectUser;

        }

        #region 窗口命令
        private void ListBoxSelectUsers_SelectionChanged(object sender, SelectionChangedEventArgs args)

        {

            // The cast accepts null, which occurs when the selection is cleared, for example after
            // the selected user is deleted.
            _selectUser = (UserLogin)ListBoxSelectUsers.SelectedItem;
            LabelHeaderUserName.DataContext = _selectUser;
        }

        private void ButtonAddUser_Click(object sender, RoutedEventArgs e)
        {

            var addWindow = new QuickUserAddWindow();
            var result = addWindow.ShowDialog();
            if (result.HasValue && result.Value)
            {
                var userName = addWindow.UserName;
                var userNumber = addWindow.UserNumber;
                // Each new user gets a fresh salt. The plain password from the dialog is hashed
                // with it, and only the salt and the hash are passed to QuickUsers.
                var salt = QuickEncryptPassWord.CreateSalt();
                var password = QuickEncryptPassWord.EncryptPwd(addWindow.OriginalPassword, salt);
                var userAuthorityLevel = addWindow.UserAuthorityLevel;
                _quickUser.Add(userName, userNumber, salt, password, userAuthorityLevel);
            }

        }

        private void ButtonDeleteUser_Click(object sender, RoutedEventArgs e)
        {
            if (_selectUser == null) return;
            // Super administrators cannot be deleted here, and this check runs before any
            // confirmation is shown.
            if (_selectUser.UserAuthority == UserAuthorityLevel.UserAuthoritySuperAdministrator)
            {
                MessageBox.Show(App.Current.TryFindResource("MsgNoDeleteSuperAdmin").ToString());
                return;
            }

            // The confirmation text joins resource strings with the selected user's name, and OK
            // is the default button.
            var messageBoxText = $"{App.Current.TryFindResource("MsgIsDeleteUser")}\n{App.Current.TryFindResource("UlwUserName")}{_selectUser.UserName}\n" ;
            var caption = App.Current.TryFindResource("MsgDeleteUser").ToString();
            var button = MessageBoxButton.OKCancel;
            var icon = MessageBoxImage.Warning;
            var defaultResult = MessageBoxResult.OK;
            var result = MessageBox.Show(messageBoxText, caption, button, icon, defaultResult);

            if (result == MessageBoxResult.OK)
            {
                _quickUser.Delete(_selectUser);
                // After a delete, the selection goes back to the user who opened the window,
                // unless that user was the one deleted.
                _selectUser = _users.Contains(_InitialUser) ? _InitialUser : null;

                ListBoxSelectUsers.SelectedItem = _selectUser;
                LabelHeaderUserName.DataContext = _selectUser;
            }
        }

        private void ButtonUsingDefaultPassword_Click(object sender, RoutedEventArgs e)
        {
            if (_selectUser == null) return;
            var salt = QuickEncryptPassWord.CreateSalt();
            _selectUser.UserSalt = salt;
            // Resets the password to the fixed value "000000" under a new salt. The save is
            // synchronous, unlike the background saves in the login window.
            _selectUser.UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt);

            _quickUser.SaveToDb(_selectUser);

        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        #endregion



    }
}
