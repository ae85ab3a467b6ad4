/*
 * Lets a super administrator change one station's temperature unit and password over Modbus. Each
 * button first writes to the station through QuickSolderings and changes the bound SolderingTs
 * only when that write reports success, so the shown value follows the station. While the window
 * is open the station is marked IsReceivingWriting; closing clears the mark and saves the station
 * to the database.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using ZalriVo.Soldering;
using ZalriVo.User;
using BriteTra.ViewModel;

namespace BriteTra
{
    /// <summary>
    /// One station's temperature unit and password, for a super administrator who is logged in.
    /// </summary>
    public partial class SingleSolderingHighAuthorityWindow : Window
    {
        private QuickSolderings _quickSolderings;
        private SolderingTs _soldering;

        public SingleSolderingHighAuthorityWindow(SolderingTs soldering, QuickSolderings quickSolderings, UserLogin currentUserLogin)
        {
            _quickSolderings = quickSolderings;
            _soldering = soldering;
            DataContext = _soldering;
            InitializeComponent();

            // The tabs work only for a super administrator whose login state is on, and only while
            // the station is connected; otherwise the window shows values but its controls take no
            // input.
            TabControlHighAuthority.IsEnabled = currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthoritySuperAdministrator
                                                && currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn
                                                && _soldering.IsConnectStatus;

            Loaded += (sender, e) => _soldering.IsReceivingWriting = true;
            Closing += SingleSolderingHighAuthorityWindow_Closing;
        }

        private void SingleSolderingHighAuthorityWindow_Closing(object sender, CancelEventArgs e)
        {
            _soldering.IsReceivingWriting = false;
            _quickSolderings.SaveToDb_Single(_soldering);
        }

        private void ButtonTempUnit_Click(object sender, RoutedEventArgs e)
        {
            // Each unit button carries "True" or "False" in its Tag; bool.Parse throws on any
            // other text.
            bool isFahrenheit = bool.Parse((string)((Button)sender).Tag);
            if (_quickSolderings.ModbusWrite_IsFahrenheit(_soldering, isFahrenheit))
            {
                _soldering.IsFahrenheit = isFahrenheit;
            }
        }

        private void ButtonSetPassword_Click(object sender, RoutedEventArgs e)
        {
            int password;
            // Text that is not an integer is ignored and nothing is written.
            if (int.TryParse(TextBoxPassword.Text, out password))
            {
                WritePassword(password);
            }
        }

        private void ButtonUnlock_Click(object sender, RoutedEventArgs e)
        {
            // Unlock writes the value 0 through the same path as setting a password.
            WritePassword(0);
        }

        private void WritePassword(int password)
        {
            if (_quickSolderings.ModbusWrite_Password(_soldering, password))
            {
                _soldering.Password = password;
            }
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
