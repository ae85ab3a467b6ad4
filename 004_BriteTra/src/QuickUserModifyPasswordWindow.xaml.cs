/*
 * Changes one user's password in a modal dialog. The old password must hash, with the stored salt,
 * to the stored value, and the two new entries must match. On success the salt and hash on the
 * passed UserLogin are replaced and the dialog closes with DialogResult true. Saving is left to
 * the caller.
 */
using ZalriVo.User;
using System.Windows;
using QuickLibrary.Utility;

namespace BriteTra
{
    public partial class QuickUserModifyPasswordWindow
    {
        private readonly UserLogin _currUser;

        public QuickUserModifyPasswordWindow(UserLogin currUser)
        {
            _currUser = currUser;
            InitializeComponent();
            Activated += QuickUserLoginWindow_Actived;

            DataContext = _currUser;

        }

        private void QuickUserLoginWindow_Actived(object sender, System.EventArgs e)
        {
            PasswordBoxOldPassword.Focus();
        }


        #region 窗口命令
        private void ButtonModifyPassword_Click(object sender, RoutedEventArgs e)
        {
            // All three boxes must be non-empty, checked in screen order, before any hashing is
            // done.
            if (string.IsNullOrEmpty(PasswordBoxOldPassword.Password))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgOldPasswordNoNull").ToString());
                return;
            }
            if (string.IsNullOrEmpty(PasswordBoxNewPassword.Password))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgNewPasswordNoNull").ToString());
                return;
            }
            if (string.IsNullOrEmpty(PasswordBoxSureNewPassword.Password))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgNewAgainPasswordNoNull").ToString());
                return;
            }

            var salt = _currUser.UserSalt;
            // A wrong old password is reported before the two new entries are compared.
            if (QuickEncryptPassWord.EncryptPwd(PasswordBoxOldPassword.Password, salt) == _currUser.UserPassword)
            {
                if (PasswordBoxNewPassword.Password == PasswordBoxSureNewPassword.Password)
                {
                    // Every change gets a new salt, so the same new password gives a different
                    // stored hash each time.
                    var newSalt = QuickEncryptPassWord.CreateSalt();
                    var newPassword = QuickEncryptPassWord.EncryptPwd(PasswordBoxNewPassword.Password, newSalt);

                    _currUser.UserSalt = newSalt;
                    _currUser.UserPassword = newPassword;
                    // Setting DialogResult on a modal dialog already closes it, so the Close call
                    // that follows ends it the same way.
                    DialogResult = true;
                    Close();
                }
                else
                {
                    MessageBox.Show(App.Current.TryFindResource("MsgPasswordInputAgain").ToString());
                }
            }
            else
            {
                MessageBox.Show(App.Current.TryFindResource("MsgOldPasswordError").ToString());
            }
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        #endregion

    }
}
