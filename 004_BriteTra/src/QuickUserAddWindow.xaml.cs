/*
 * Collects a new user's name, plain-text password and authority level in a modal dialog. The Add
 * button checks the inputs, copies them into fields and closes with DialogResult true, and the
 * caller then reads them back through the public properties. Hashing and storing happen in the
 * caller, not here.
 */
using System.Windows;
using System.Windows.Controls;
using ZalriVo.User;

namespace BriteTra
{
    public partial class QuickUserAddWindow : Window
    {
        private string _userName;
        private int _userNumber;
        private string _originalPassword;

        private UserAuthorityLevel _userAuthorityLevel;

        public QuickUserAddWindow()
        {
            InitializeComponent();
            // Each time the window becomes active, focus goes to the user-name box so typing can
            // start at once.
            Activated += QuickUserLoginWindow_Actived;
        }
        private void QuickUserLoginWindow_Actived(object sender, System.EventArgs e)
        {
            TextBoxUserName.Focus();
        }

        #region 窗口命令
        /// <summary>
        /// Maps the combo box position to a level: index 0 is staff and index 1 is normal
        /// administrator. Any other index keeps the previous value. If the selection never changes,
        /// the field keeps the enum's default.
        /// </summary>
        private void ComboBoxUserAuthorityLevel_SelectionChanged(object sender, SelectionChangedEventArgs e)

        {
            if (ComboBoxUserAuthorityLevel.SelectedIndex == 0)
            {
                _userAuthorityLevel = UserAuthorityLevel.UserAuthorityStaff;
            }
            else if (ComboBoxUserAuthorityLevel.SelectedIndex == 1)
            {
                _userAuthorityLevel = UserAuthorityLevel.UserAuthorityNormalAdministrator;
            }
        }

        private void ButtonAddNewUser_Click(object sender, RoutedEventArgs e)
        {
            // The name must contain a non-whitespace character, while the password below only has
            // to be non-empty, so a password made of spaces passes.
            if (string.IsNullOrWhiteSpace(TextBoxUserName.Text))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgUserNameNoNull").ToString());
                return;
            }
            if (string.IsNullOrEmpty(TextBoxOriginalPassword.Text))
            {
                MessageBox.Show(App.Current.TryFindResource("MsgPasswordNoNull").ToString());
                return;
            }


            // Values are copied only after both checks pass, so the properties stay unset when the
            // dialog is left any other way.
            _userName = TextBoxUserName.Text;
            _originalPassword = TextBoxOriginalPassword.Text;
            
            DialogResult = true;
            Close();
        }

        /// <summary>
        /// Closing without setting DialogResult makes ShowDialog return false, so the caller adds
        /// nothing.
        /// </summary>
        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        #endregion

        public string UserName
        {

            get
            {
                return _userName;
            }

            set
            {
                _userName = value;
            }
        }

        public int UserNumber
        {
            get
            {
                return _userNumber;
            }

            set
            {
                _userNumber = value;
            }
        }

        public string OriginalPassword
        {
            get
            {
                return _originalPassword;
            }

            set
            {
                _originalPassword = value;
            }
        }

        public UserAuthorityLevel UserAuthorityLevel
        {
            get
            {
                return _userAuthorityLevel;
            }

            set
            {
                _userAuthorityLevel = value;
            }
        }
    }
}
