/*
 * Lets any logged-in user switch one station's channel and buzzer over Modbus. As in the
 * high-authority window, each button writes through QuickSolderings and updates the bound
 * SolderingTs only on a successful write. The station is marked IsReceivingWriting while the
 * window is open and is saved to the database on closing.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using ZalriVo.Soldering;
using ZalriVo.User;
using BriteTra.ViewModel;

namespace BriteTra
{
    /// <summary>
    /// One station's channel and buzzer, for any user who is logged in.
    /// </summary>
    public partial class SingleSolderingLowAuthorityWindow : Window
    {
        private QuickSolderings _quickSolderings;
        private SolderingTs _soldering;

        public SingleSolderingLowAuthorityWindow(SolderingTs soldering, QuickSolderings quickSolderings, UserLogin currentUserLogin)
        {
            _quickSolderings = quickSolderings;
            _soldering = soldering;
            DataContext = _soldering;
            InitializeComponent();

            // No authority level is checked here: a logged-in user and a connected station are
            // enough to enable the tabs.
            TabControlLowAuthority.IsEnabled = currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn
                                               && _soldering.IsConnectStatus;

            Loaded += (sender, e) => _soldering.IsReceivingWriting = true;
            Closing += SingleSolderingLowAuthorityWindow_Closing;
        }

        private void SingleSolderingLowAuthorityWindow_Closing(object sender, CancelEventArgs e)
        {
            _soldering.IsReceivingWriting = false;
            _quickSolderings.SaveToDb_Single(_soldering);
        }

        private void ButtonChannel_Click(object sender, RoutedEventArgs e)
        {
            // Each channel button's Tag must name a ChannelUnitLevel member; Enum.Parse throws on
            // any other text.
            ChannelUnitLevel ch = (ChannelUnitLevel)Enum.Parse(typeof(ChannelUnitLevel), (string)((Button)sender).Tag);
            if (_quickSolderings.ModbusWrite_Channel(_soldering, ch))
            {
                _soldering.ChannelUnit = ch;
            }
        }

        private void ButtonBuzz_Click(object sender, RoutedEventArgs e)
        {
            // Buzzer buttons carry "True" or "False" in their Tag; bool.Parse throws on anything
            // else.
            bool isOn = bool.Parse((string)((Button)sender).Tag);
            if (_quickSolderings.ModbusWrite_BuzzOn(_soldering, isOn))
            {
                _soldering.BuzzOn = isOn;
            }
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
