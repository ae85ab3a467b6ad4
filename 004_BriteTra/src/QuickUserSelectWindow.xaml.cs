/*
 * Lets the user choose one login from the quick-users list. The constructor preselects the entry
 * whose id matches the stored UserLoginId, and each selection change rebinds the name label and
 * info panel. Confirming a different login stores its id and saves it before closing.
 */
using System.Windows;
using System.Windows.Controls;

namespace BriteTra
{
    /// <summary>
    /// QuickUserSelectWindow.xaml 的交互逻辑
    /// </summary>
    public partial class QuickUserSelectWindow : Window
    {
        private ViewModel.QuickUsers _quickUsers = null;
        private ZalriVo.User.UserLogin _selectUser = null;
        public QuickUserSelectWindow(ViewModel.QuickUsers quickUsers)
        {
            _quickUsers = quickUsers;

            // If no entry matches, _selectUser stays null and nothing is preselected. If several
            // match, the last one wins.
            foreach (var user in _quickUsers.UserLogins)
            {
                if (_quickUsers.UserLoginId == user.UserLoginId)
                {
                    _selectUser = user;
                }
            }

            InitializeComponent();

            ListBoxSelectUsers.ItemsSource = _quickUsers.UserLogins;
            // When a match was found, this selection change raises SelectionChanged, which fills
            // the detail panels on first display.
            ListBoxSelectUsers.SelectedItem = _selectUser;
        }

        private void ListBoxSelectUsers_SelectionChanged(object sender, SelectionChangedEventArgs args)
        {
            _selectUser = (ZalriVo.User.UserLogin)ListBoxSelectUsers.SelectedItem;
            LabelHeadUserName.DataContext = _selectUser;
            StackPanelUserInfo.DataContext = _selectUser;
        }

        private void ButtonSure_Click(object sender, RoutedEventArgs e)
        {
            // Confirming nothing, or the login already active, leaves the setting untouched and
            // DialogResult unset, so ShowDialog returns false.
            if (_selectUser != null && _quickUsers.UserLoginId != _selectUser.UserLoginId)
            {
                _quickUsers.UserLoginId = _selectUser.UserLoginId;
                _quickUsers.SaveToSetting_UserLoginId();
                DialogResult = true;
            }
            Close();
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
