/*
 * Pushes one set of settings to many soldering stations at once. Values typed into the form live
 * in a shared TotalSolderingSetting, and each button sends one of them to every selected,
 * connected station in lstSolderings through QuickSolderings. A station's model object is updated
 * only when its write reports success, so the list shows what each device accepted. The
 * constructor binds the controls, sets the units of the text box validation rules, clamps stored
 * temperatures into range and enables the form by the user's authority. While the window is open
 * every station is flagged as receiving writes. On closing, the flags are cleared and both the
 * global setting and the station list are saved.
 */
using System.Collections.ObjectModel;
using System.Windows;
using ZalriVo.Total;
using ZalriVo.Soldering;
using ZalriVo.User;
using BriteTra.ViewModel;
using QuickWindows.ValidationRules;
using System;
using ZalriVo;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Data;
using System.ComponentModel;

namespace BriteTra
{
    /// <summary>
    /// TotalSolderingsMidAuthorityWindow.xaml 的交互逻辑
    /// </summary>
    public partial class TotalSolderingsMidAuthorityWindow : Window
    {
        /// <summary>
        /// The station list shared with the caller. Items are edited in place, shown in
        /// lstSolderings, flagged while the window is open and written to the database on closing.
        /// </summary>
        ObservableCollection<SolderingTs> _solderings;

        /// <summary>
        /// Performs every device write and the final database save. Each ModbusWrite_ call except
        /// the forced shutdown returns a bool that decides whether the matching model property is
        /// updated.
        /// </summary>
        QuickSolderings _quickSolderings;
        /// <summary>
        /// App-wide settings object taken from App.BusinessLogic. It is saved as a whole when the
        /// window closes.
        /// </summary>
        QuickAllSolderingsSetting _quickAllSolderingsSetting;
        /// <summary>
        /// The values the form edits: temperatures, times and units. It is the grid's DataContext,
        /// so the write buttons read the bound value from here rather than from the text boxes.
        /// </summary>
        TotalSolderingSetting _totalSolderingSetting;

        /// <summary>
        /// Builds the window for the given stations. currentUserLogin decides whether the settings
        /// grid and the select buttons are usable; the constructor reads its UserAuthority and
        /// UserLoginState directly, so it must not be null.
        /// </summary>
        public TotalSolderingsMidAuthorityWindow(QuickSolderings quickSolderings, ObservableCollection<SolderingTs> solderings, UserLogin currentUserLogin)
        {
            _quickSolderings = quickSolderings;
            _solderings = solderings;
            // Both fields come from App.BusinessLogic, and _totalSolderingSetting is the setting
            // nested inside _quickAllSolderingsSetting. That is why a single Save on the outer
            // object at closing persists the edits made to the inner one.
            _quickAllSolderingsSetting = App.BusinessLogic.QuickAllSolderingsSetting;
            _totalSolderingSetting = App.BusinessLogic.QuickAllSolderingsSetting.TotalSolderingSetting;
            // Controls named in XAML exist only after InitializeComponent. Every assignment below
            // to lstSolderings, the grid, the radio buttons and the text box rules must therefore
            // follow this call.
            InitializeComponent();
            
            // The list shows the caller's collection itself, not a copy. Selected items are the
            // very SolderingTs objects the caller holds, so model updates made here are visible to
            // the caller.
            lstSolderings.ItemsSource = _solderings;
            // Values typed in the form flow through the bindings straight into
            // _totalSolderingSetting, which the write handlers then read. A value that fails its
            // validation rule is not pushed to the source by WPF.
            gridGlobalSoldering.DataContext = _totalSolderingSetting;

            // The radio buttons are set from the stored unit first, so the checked button matches
            // the unit the hibernate time rule is given next.
            InitializeUIRadioButton();
            // Sets the unit of each validation rule and clamps the stored temperatures into range.
            // It relies on each affected text box having a binding on Text whose rule at index 0
            // is of the expected type.
            InitializeTextBoxValidationRule();
            //按照权限加载用户可操作的数据
            if (currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthoritySuperAdministrator || currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthorityNormalAdministrator)
            {
                //已登录允许操作
                if (currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
                {
                    // The settings area and the selection buttons are enabled only for a
                    // super or normal administrator who is logged in. Quit
                    // always stays enabled, so the window can still be closed and saved.
                    midAuthorityTotalSolderingGrid.IsEnabled = true;
                    selectAllButton.IsEnabled = true;
                    unselectAllButton.IsEnabled = true;
                }
                else
                {
                    // A logged-out administrator gets the same disabled settings grid and select
                    // buttons as a user without administrator authority.
                    midAuthorityTotalSolderingGrid.IsEnabled = false;
                    selectAllButton.IsEnabled = false;
                    unselectAllButton.IsEnabled = false;
                }
            }
            else
            {
                //以上权限没有则不允许操作
                midAuthorityTotalSolderingGrid.IsEnabled = false;
                selectAllButton.IsEnabled = false;
                unselectAllButton.IsEnabled = false;
            }
            // Loaded and Closing bracket the window's lifetime. Every station is flagged while the
            // window is shown, and on closing the flags are cleared and the data is saved.
            this.Loaded += TotalSolderingsMidAuthorityWindow_Loaded;
            this.Closing += TotalSolderingsMidAuthorityWindow_Closing;
            
        }

        /// <summary>
        /// Sets IsReceivingWriting on every station in the shared collection, not only the selected
        /// ones, once the window is displayed.
        /// </summary>
        private void TotalSolderingsMidAuthorityWindow_Loaded(object sender, RoutedEventArgs e)
        {
            foreach (var solderingView in _solderings)
            {
                // The flag is set for each station regardless of IsConnectStatus; an empty
                // collection simply leaves nothing to flag.
                solderingView.IsReceivingWriting = true;
            }
        }

        /// <summary>
        /// Runs on every close path, including Quit, the title bar and the close that follows a
        /// forced shutdown. The flags are cleared first, then the global setting and the whole
        /// station list are saved. The close is never cancelled here.
        /// </summary>
        private void TotalSolderingsMidAuthorityWindow_Closing(object sender, CancelEventArgs e)
        {
            foreach (var solderingView in _solderings)
            {
                solderingView.IsReceivingWriting = false;
            }
            //关闭窗口时保存总体界面设置
            _quickAllSolderingsSetting.Save();
            //关闭窗口时保存所有焊台界面设置
            _quickSolderings.SaveToDb_List(_solderings);
        }

        #region 私有函数
        /// <summary>
        /// Checks the minute button when the stored unit is Minute. Any other value checks the
        /// second button.
        /// </summary>
        private void InitializeUIRadioButton()
        {
            if (_totalSolderingSetting.AutoHibernateTimeUnit == TimeUnitLevel.Minute)
            {
                AutoHibernateMinuteRadioButton.IsChecked = true;
            }
            else
            {
                AutoHibernateSecondRadioButton.IsChecked = true;
            }
        }
        /// <summary>
        /// Matches each validation rule to the units in use, then clamps the stored values into the
        /// limits of that same unit. Nothing is converted between Celsius and Fahrenheit here;
        /// values are only pulled into range.
        /// </summary>
        private void InitializeTextBoxValidationRule()
        {
            //时间验证
            if (_totalSolderingSetting.AutoHibernateTimeUnit == TimeUnitLevel.Minute)
            {
                // Any unit other than Minute is handled as Second, the same split
                // InitializeUIRadioButton uses.
                DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Minute);
            }
            else
            {
                DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Second);
            }

            //温度验证
            //默认界面为摄氏度显示时
            if (!_totalSolderingSetting.IsFahrenheit)
            {
                // The set, CH1, CH2 and CH3 boxes share TemperatureValidationRule. The two alarm
                // boxes use AlarmTemperatureValidationRule, which has its own limits.
                DoModifyTextBoxValidationRuleTempUnit(setTempTextBox, UnitLevel.Centigrade);
                DoModifyTextBoxValidationRuleTempUnit(ch1TempTextBox, UnitLevel.Centigrade);
                DoModifyTextBoxValidationRuleTempUnit(ch2TempTextBox, UnitLevel.Centigrade);
                DoModifyTextBoxValidationRuleTempUnit(ch3TempTextBox, UnitLevel.Centigrade);

                DoModifyTextBoxValidationRuleAlarmTempUnit(upAlarmTemperatureTextBox, UnitLevel.Centigrade);
                DoModifyTextBoxValidationRuleAlarmTempUnit(downAlarmTemperatureTextBox, UnitLevel.Centigrade);

                // Each value is clamped to the Celsius limits. For example, with
                // TemperatureMinCentigrade at 100 and a stored 50, SettingTemperature becomes 100;
                // a value already inside the range is left as it is.
                if (_totalSolderingSetting.SettingTemperature < _totalSolderingSetting.TemperatureMinCentigrade)
                {
                    _totalSolderingSetting.SettingTemperature = _totalSolderingSetting.TemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.SettingTemperature > _totalSolderingSetting.TemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.SettingTemperature = _totalSolderingSetting.TemperatureMaxCentigrade;
                }

                // The three channel presets use the same Celsius limits as the set temperature.
                if (_totalSolderingSetting.CH1Temperature < _totalSolderingSetting.TemperatureMinCentigrade)
                {
                    _totalSolderingSetting.CH1Temperature = _totalSolderingSetting.TemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.CH1Temperature > _totalSolderingSetting.TemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.CH1Temperature = _totalSolderingSetting.TemperatureMaxCentigrade;
                }

                if (_totalSolderingSetting.CH2Temperature < _totalSolderingSetting.TemperatureMinCentigrade)
                {
                    _totalSolderingSetting.CH2Temperature = _totalSolderingSetting.TemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.CH2Temperature > _totalSolderingSetting.TemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.CH2Temperature = _totalSolderingSetting.TemperatureMaxCentigrade;
                }

                if (_totalSolderingSetting.CH3Temperature < _totalSolderingSetting.TemperatureMinCentigrade)
                {
                    _totalSolderingSetting.CH3Temperature = _totalSolderingSetting.TemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.CH3Temperature > _totalSolderingSetting.TemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.CH3Temperature = _totalSolderingSetting.TemperatureMaxCentigrade;
                }

                // Alarm temperatures are held to their own pair of limits,
                // AlarmTemperatureMinCentigrade and AlarmTemperatureMaxCentigrade, not to the set
                // temperature limits.
                if (_totalSolderingSetting.UpAlarmTemperature < _totalSolderingSetting.AlarmTemperatureMinCentigrade)
                {
                    _totalSolderingSetting.UpAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.UpAlarmTemperature > _totalSolderingSetting.AlarmTemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.UpAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMaxCentigrade;
                }

                // The lower alarm value is clamped independently of the upper one. No check here
                // keeps it below UpAlarmTemperature.
                if (_totalSolderingSetting.DownAlarmTemperature < _totalSolderingSetting.AlarmTemperatureMinCentigrade)
                {
                    _totalSolderingSetting.DownAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMinCentigrade;
                }
                else if (_totalSolderingSetting.DownAlarmTemperature > _totalSolderingSetting.AlarmTemperatureMaxCentigrade)
                {
                    _totalSolderingSetting.DownAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMaxCentigrade;
                }
            }
            else
            {
                // The Fahrenheit branch mirrors the Celsius one, using the Fahrenheit unit for the
                // rules and the Fahrenheit limits for clamping.
                DoModifyTextBoxValidationRuleTempUnit(setTempTextBox, UnitLevel.Fahrenheit);
                DoModifyTextBoxValidationRuleTempUnit(ch1TempTextBox, UnitLevel.Fahrenheit);
                DoModifyTextBoxValidationRuleTempUnit(ch2TempTextBox, UnitLevel.Fahrenheit);
                DoModifyTextBoxValidationRuleTempUnit(ch3TempTextBox, UnitLevel.Fahrenheit);

                DoModifyTextBoxValidationRuleAlarmTempUnit(upAlarmTemperatureTextBox, UnitLevel.Fahrenheit);
                DoModifyTextBoxValidationRuleAlarmTempUnit(downAlarmTemperatureTextBox, UnitLevel.Fahrenheit);

                // For example, with TemperatureMaxFahrenheit at 800 and a stored 900,
                // SettingTemperature becomes 800.
                if (_totalSolderingSetting.SettingTemperature < _totalSolderingSetting.TemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.SettingTemperature = _totalSolderingSetting.TemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.SettingTemperature > _totalSolderingSetting.TemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.SettingTemperature = _totalSolderingSetting.TemperatureMaxFahrenheit;
                }

                // The channel presets follow the same Fahrenheit limits as the set temperature.
                if (_totalSolderingSetting.CH1Temperature < _totalSolderingSetting.TemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.CH1Temperature = _totalSolderingSetting.TemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.CH1Temperature > _totalSolderingSetting.TemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.CH1Temperature = _totalSolderingSetting.TemperatureMaxFahrenheit;
                }

                if (_totalSolderingSetting.CH2Temperature < _totalSolderingSetting.TemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.CH2Temperature = _totalSolderingSetting.TemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.CH2Temperature > _totalSolderingSetting.TemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.CH2Temperature = _totalSolderingSetting.TemperatureMaxFahrenheit;
                }

                if (_totalSolderingSetting.CH3Temperature < _totalSolderingSetting.TemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.CH3Temperature = _totalSolderingSetting.TemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.CH3Temperature > _totalSolderingSetting.TemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.CH3Temperature = _totalSolderingSetting.TemperatureMaxFahrenheit;
                }

                // Alarm values are clamped to the Fahrenheit alarm limits.
                if (_totalSolderingSetting.UpAlarmTemperature < _totalSolderingSetting.AlarmTemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.UpAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.UpAlarmTemperature > _totalSolderingSetting.AlarmTemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.UpAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMaxFahrenheit;
                }

                if (_totalSolderingSetting.DownAlarmTemperature < _totalSolderingSetting.AlarmTemperatureMinFahrenheit)
                {
                    _totalSolderingSetting.DownAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMinFahrenheit;
                }
                else if (_totalSolderingSetting.DownAlarmTemperature > _totalSolderingSetting.AlarmTemperatureMaxFahrenheit)
                {
                    _totalSolderingSetting.DownAlarmTemperature = _totalSolderingSetting.AlarmTemperatureMaxFahrenheit;
                }
            }
        }
        #endregion

        #region 温度时间设置区域
        /// <summary>
        /// Switches on every selected, connected station. A station that is not connected, or whose
        /// write returns false, is skipped without a message and keeps its PowerOn value.
        /// </summary>
        private void powerOnButton_Click(object sender, RoutedEventArgs e)
        {
            // Every bulk handler starts with this check. An empty selection only shows the
            // MsgSelectSoldering text from the application resources.
            if (lstSolderings.SelectedItems.Count > 0)
            {
                // The busy cursor is shown while the writes run one after another on the UI
                // thread. It is reset once the loop ends.
                Cursor = Cursors.AppStarting;
                // A foreach with an explicit SolderingTs type casts each selected item, so the
                // list must hold only SolderingTs objects.
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_PowerOn(solderingView, true);
                        if (result)
                        {
                            // The model follows the device only on success, so the displayed
                            // PowerOn reflects writes the station accepted.
                            solderingView.PowerOn = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Same flow as power on, with false written. PowerOn is cleared only after a successful
        /// write.
        /// </summary>
        private void powerOffButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_PowerOn(solderingView, false);
                        if (result)
                        {
                            solderingView.PowerOn = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Unlike the other handlers, this one sets the model flag before the write and ignores any
        /// result. A write that throws marks the station as disconnected, and the loop moves on to
        /// the next station.
        /// </summary>
        private void forceShutdownButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        try
                        {
                            // ForceShutdown is set before the write, so it stays true even when
                            // the write below throws.
                            solderingView.ForceShutdown = true;
                            _quickSolderings.ModbusWrite_ForceShutdown(solderingView);
                        }
                        catch (Exception)
                        {
                            // Clearing IsConnectStatus makes the other handlers in this window
                            // skip the station, since each of them checks it before writing.
                            solderingView.IsConnectStatus = false;
                            //捕获线圈写入异常
                        }
                    }
                }
                Cursor = Cursors.Arrow;
                // The window closes once the loop ends, which runs the Closing handler: flags are
                // cleared and the settings and station list are saved. With nothing selected, the
                // window stays open.
                this.Close();
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        #region 自动关机区域
        /// <summary>
        /// Enables auto shutdown on the selected, connected stations. The model flag changes only
        /// after a successful write.
        /// </summary>
        private void AutoShutdownEnableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_AutoShutdownEnable(solderingView, true);
                        if (result)
                        {
                            solderingView.AutoShutdownEnable = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Mirror of the enable handler, writing false.
        /// </summary>
        private void AutoShutdownDisableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_AutoShutdownEnable(solderingView, false);
                        if (result)
                        {
                            solderingView.AutoShutdownEnable = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Selects the whole text on focus, so a typed value replaces the old one. The mouse case
        /// is covered by textBox_PreviewMouseLeftButtonDown.
        /// </summary>
        private void shutdownTimeTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            shutdownTimeTextBox.SelectAll();
        }
        /// <summary>
        /// Writes the bound ShutdownTime to the selected stations. A validation error on the box
        /// stops the handler silently before the selection check, so no message appears even when
        /// nothing is selected.
        /// </summary>
        private void writeShutdownTimeButton_Click(object sender, RoutedEventArgs e)
        {
            if (Validation.GetHasError(shutdownTimeTextBox))
            {
                return;
            }
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        // The value comes from _totalSolderingSetting, which holds the last text
                        // that passed validation. The same number is sent to every station.
                        bool result = _quickSolderings.ModbusWrite_ShutdownTime(solderingView, _totalSolderingSetting.ShutdownTime);
                        if (result)
                        {
                            solderingView.ShutdownTime = _totalSolderingSetting.ShutdownTime;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        #region 自动休眠区域
        /// <summary>
        /// Enables hibernation on the selected, connected stations. HibernateEnable changes only
        /// after a successful write.
        /// </summary>
        private void hibernateEnableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_HibernateEnable(solderingView, true);
                        if (result)
                        {
                            solderingView.HibernateEnable = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Mirror of the enable handler, writing false.
        /// </summary>
        private void hibernateDisableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_HibernateEnable(solderingView, false);
                        if (result)
                        {
                            solderingView.HibernateEnable = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Puts the selected stations into hibernation by writing NotHibernate false. A station
        /// whose model shows hibernation disabled first gets HibernateEnable written true. The
        /// NotHibernate write is sent only if that first write succeeds.
        /// </summary>
        private void hibernateButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        // This reads the model's HibernateEnable, not the device. The enable write
                        // is skipped whenever the list already shows hibernation enabled.
                        if (!solderingView.HibernateEnable)
                        {

                            bool result = _quickSolderings.ModbusWrite_HibernateEnable(solderingView, true);
                            if (result)
                            {
                                result = _quickSolderings.ModbusWrite_NotHibernate(solderingView, false);
                                if (result)
                                {
                                    // Both model flags are set together, and only when both writes
                                    // return true.
                                    solderingView.HibernateEnable = true;
                                    solderingView.NotHibernate = false;
                                }
                            }

                        }
                        else
                        {
                            // With hibernation already enabled, only the NotHibernate write is
                            // needed.
                            bool result = _quickSolderings.ModbusWrite_NotHibernate(solderingView, false);
                            if (result)
                            {
                                solderingView.NotHibernate = false;
                            }
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Wakes the selected stations by writing NotHibernate true. HibernateEnable is neither
        /// checked nor changed.
        /// </summary>
        private void awakeButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_NotHibernate(solderingView, true);
                        if (result)
                        {
                            solderingView.NotHibernate = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Switching the unit updates the shared setting and the rule. UpdateSource then pushes the
        /// current text through the binding again, so it is validated against the new unit and the
        /// error state is refreshed at once.
        /// </summary>
        private void AutoHibernateMinuteRadioButton_Checked(object sender, RoutedEventArgs e)
        {
            _totalSolderingSetting.AutoHibernateTimeUnit = TimeUnitLevel.Minute;
            DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Minute);
            // GetBindingExpression returns null if the box has no binding on Text. The next line
            // needs the XAML binding to exist.
            BindingExpression be = hibernateTimeTextBox.GetBindingExpression(TextBox.TextProperty);
            be.UpdateSource();
        }
        /// <summary>
        /// Same as the minute handler, for seconds.
        /// </summary>
        private void AutoHibernateSecondRadioButton_Checked(object sender, RoutedEventArgs e)
        {
            _totalSolderingSetting.AutoHibernateTimeUnit = TimeUnitLevel.Second;
            DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Second);
            BindingExpression be = hibernateTimeTextBox.GetBindingExpression(TextBox.TextProperty);
            be.UpdateSource();
        }
        /// <summary>
        /// Selects the text on focus, like the other value boxes.
        /// </summary>
        private void hibernateTimeTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            hibernateTimeTextBox.SelectAll();
        }
        /// <summary>
        /// Writes the unit and the hibernate time in one call. On success both are copied to the
        /// model, so a station's model gets the new time and its unit together.
        /// </summary>
        private void writeHibernateTimeButton_Click(object sender, RoutedEventArgs e)
        {
            // The error state reflects the unit last chosen, because the radio handlers re-run
            // validation when the unit changes.
            if (Validation.GetHasError(hibernateTimeTextBox))
            {
                return;
            }
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_HibernateTime(solderingView, _totalSolderingSetting.AutoHibernateTimeUnit, _totalSolderingSetting.HibernateTime);
                        if (result)
                        {
                            solderingView.AutoHibernateTimeUnit = _totalSolderingSetting.AutoHibernateTimeUnit;
                            solderingView.HibernateTime = _totalSolderingSetting.HibernateTime;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        #region ESD区域
        /// <summary>
        /// Turns ESD checking on for the selected, connected stations, updating the model only
        /// after a successful write.
        /// </summary>
        private void esdCheckEnableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_ESDCheckEnable(solderingView, true);
                        if (result)
                        {
                            solderingView.ESDCheckEnable = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Turns ESD checking off, with the same success rule.
        /// </summary>
        private void esdCheckDisableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_ESDCheckEnable(solderingView, false);
                        if (result)
                        {
                            solderingView.ESDCheckEnable = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        #region 温度区域
        /// <summary>
        /// Selects the text on focus.
        /// </summary>
        private void setTempTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            setTempTextBox.SelectAll();
        }
        /// <summary>
        /// Writes the set temperature. The unit check comes first: if any selected station's unit
        /// differs from the form's, the whole write is refused with a message. Only then is the
        /// text box validation checked, and a failure there returns silently.
        /// </summary>
        private void writeSettingTemperatureButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    // Only the IsFahrenheit flags are compared. No conversion is done, so a mixed
                    // selection is refused rather than sent a value in the wrong unit.
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                // The cursor is changed only after these early returns, so leaving here never
                // strands the busy cursor.
                if (Validation.GetHasError(setTempTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                // If any selected station is a TS1200, the narrower range
                // below applies.
                bool isTS1200 = false;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200)
                    {
                        isTS1200 = true;
                        break;
                    }
                }
                // Example: in Celsius, with 450 entered and one TS1200 selected, 450 > 420 sets
                // isOverRange. The TS1200 is skipped and the other stations are written. The
                // Fahrenheit bounds 392 and 788 equal 200 and 420 °C.
                bool isOverRange = false;
                if (isTS1200)
                {
                    if (!_totalSolderingSetting.IsFahrenheit)
                    {
                        if (_totalSolderingSetting.SettingTemperature < 200 || _totalSolderingSetting.SettingTemperature > 420)
                        {
                            isOverRange = true;
                        }
                    }
                    else
                    {
                        if (_totalSolderingSetting.SettingTemperature < 392 || _totalSolderingSetting.SettingTemperature > 788)
                        {
                            isOverRange = true;
                        }
                    }
                }
                // When the value is out of range, only the TS1200 stations are
                // skipped. Other selected stations still receive the value, and the message
                // afterwards reports the skip.
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    // TS1200 stations are skipped only when the entered value is out of range.
                    // When isOverRange is false, every connected station is written, TS1200
                    // included.
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if ((solderingView.Type == TS_Type.TS1200) && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_SettingTemperature(solderingView, _totalSolderingSetting.SettingTemperature);
                        if (result)
                        {
                            solderingView.SettingTemperature = _totalSolderingSetting.SettingTemperature;
                            // A successful write also sets ChannelUnit to CH0 in the model. Among
                            // these handlers, only this one changes ChannelUnit; the channel
                            // writes leave it as it is.
                            solderingView.ChannelUnit = ChannelUnitLevel.CH0;
                        }
                    }
                }
                // The message appears whenever the range check failed, even if the selected TS1200
                // was not connected and so would not have been written anyway.
                if (isOverRange)
                {
                    MessageBox.Show(Application.Current.TryFindResource("SawMsgSettingTempOverTs1200Range").ToString());
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }

        /// <summary>
        /// Selects the text on focus.
        /// </summary>
        private void TextBoxTechTemperature_GotFocus(object sender, RoutedEventArgs e)
        {
            TextBoxTechTemperature.SelectAll();
        }

        /// <summary>
        /// Applies the bound TechTemperature with the same unit check, validation and TS1200 range
        /// rule as the set temperature, but sends nothing to the device. Connected stations only
        /// get their model TechTemperature assigned.
        /// </summary>
        private void ButtonWriteTechTemperature_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(TextBoxTechTemperature))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                bool isTS1200 = false;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200)
                    {
                        isTS1200 = true;
                        break;
                    }
                }
                bool isOverRange = false;
                if (isTS1200)
                {
                    if (!_totalSolderingSetting.IsFahrenheit)
                    {
                        if (_totalSolderingSetting.TechTemperature < 200 || _totalSolderingSetting.TechTemperature > 420)
                        {
                            isOverRange = true;
                        }
                    }
                    else
                    {
                        if (_totalSolderingSetting.TechTemperature < 392 || _totalSolderingSetting.TechTemperature > 788)
                        {
                            isOverRange = true;
                        }
                    }
                }
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if ((solderingView.Type == TS_Type.TS1200) && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.IsConnectStatus)
                    {
                        // With no write result to check, every connected station that was not
                        // skipped takes the value.
                        solderingView.TechTemperature = _totalSolderingSetting.TechTemperature;
                    }
                }
                if (isOverRange)
                {
                    // The tech temperature has its own out-of-range message key.
                    MessageBox.Show(Application.Current.TryFindResource("SawMsgTechTempOverTs1200Range").ToString());
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }

        private void ch1TempTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            ch1TempTextBox.SelectAll();
        }
        /// <summary>
        /// CH1 preset write: the same unit check, validation and TS1200 range rule as the set
        /// temperature, sent through ModbusWrite_Ch1Temperature. ChannelUnit is left unchanged.
        /// </summary>
        private void writeCH1TempButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(ch1TempTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                bool isTS1200 = false;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200)
                    {
                        isTS1200 = true;
                        break;
                    }
                }
                // Example in Fahrenheit: a CH1Temperature of 800 is above 788, so TS1200 stations
                // keep their CH1 value and the channel range message follows the loop.
                bool isOverRange = false;
                if (isTS1200)
                {
                    if (!_totalSolderingSetting.IsFahrenheit)
                    {
                        if (_totalSolderingSetting.CH1Temperature < 200 || _totalSolderingSetting.CH1Temperature > 420)
                        {
                            isOverRange = true;
                        }
                    }
                    else
                    {
                        if (_totalSolderingSetting.CH1Temperature < 392 || _totalSolderingSetting.CH1Temperature > 788)
                        {
                            isOverRange = true;
                        }
                    }
                }
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_Ch1Temperature(solderingView, _totalSolderingSetting.CH1Temperature);
                        if (result)
                        {
                            solderingView.CH1Temperature = _totalSolderingSetting.CH1Temperature;
                        }
                    }
                }
                if (isOverRange)
                {
                    // All three channel handlers share this message key.
                    MessageBox.Show(Application.Current.TryFindResource("SawMsgChTempOverTs1200Range").ToString());
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        private void ch2TempTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            ch2TempTextBox.SelectAll();
        }
        /// <summary>
        /// Same flow as CH1, for the CH2 preset through ModbusWrite_Ch2Temperature.
        /// </summary>
        private void writeCH2TempButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(ch2TempTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                bool isTS1200 = false;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200)
                    {
                        isTS1200 = true;
                        break;
                    }
                }
                bool isOverRange = false;
                if (isTS1200)
                {
                    if (!_totalSolderingSetting.IsFahrenheit)
                    {
                        if (_totalSolderingSetting.CH2Temperature < 200 || _totalSolderingSetting.CH2Temperature > 420)
                        {
                            isOverRange = true;
                        }
                    }
                    else
                    {
                        if (_totalSolderingSetting.CH2Temperature < 392 || _totalSolderingSetting.CH2Temperature > 788)
                        {
                            isOverRange = true;
                        }
                    }
                }
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_Ch2Temperature(solderingView, _totalSolderingSetting.CH2Temperature);
                        if (result)
                        {
                            solderingView.CH2Temperature = _totalSolderingSetting.CH2Temperature;
                        }
                    }
                }
                if (isOverRange)
                {
                    MessageBox.Show(Application.Current.TryFindResource("SawMsgChTempOverTs1200Range").ToString());
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        private void ch3TempTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            ch3TempTextBox.SelectAll();
        }
        /// <summary>
        /// Same flow as CH1, for the CH3 preset through ModbusWrite_Ch3Temperature.
        /// </summary>
        private void writeCH3TempButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(ch3TempTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                bool isTS1200 = false;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200)
                    {
                        isTS1200 = true;
                        break;
                    }
                }
                bool isOverRange = false;
                if (isTS1200)
                {
                    if (!_totalSolderingSetting.IsFahrenheit)
                    {
                        if (_totalSolderingSetting.CH3Temperature < 200 || _totalSolderingSetting.CH3Temperature > 420)
                        {
                            isOverRange = true;
                        }
                    }
                    else
                    {
                        if (_totalSolderingSetting.CH3Temperature < 392 || _totalSolderingSetting.CH3Temperature > 788)
                        {
                            isOverRange = true;
                        }
                    }
                }
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.Type == TS_Type.TS1200 && isOverRange)
                    {
                        continue;
                    }
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_Ch3Temperature(solderingView, _totalSolderingSetting.CH3Temperature);
                        if (result)
                        {
                            solderingView.CH3Temperature = _totalSolderingSetting.CH3Temperature;
                        }
                    }
                }
                if (isOverRange)
                {
                    MessageBox.Show(Application.Current.TryFindResource("SawMsgChTempOverTs1200Range").ToString());
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        #region 温度保护区
        /// <summary>
        /// Enables the upper alarm on the selected, connected stations. The model changes only
        /// after a successful write.
        /// </summary>
        private void upAlarmTemperatureEnableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_UpAlarmTempEnable(solderingView, true);
                        if (result)
                        {
                            solderingView.UpAlarmTempEnable = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Mirror of the enable handler, writing false.
        /// </summary>
        private void upAlarmTemperatureDisableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_UpAlarmTempEnable(solderingView, false);
                        if (result)
                        {
                            solderingView.UpAlarmTempEnable = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        private void upAlarmTemperatureTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            upAlarmTemperatureTextBox.SelectAll();
        }
        /// <summary>
        /// Writes the upper alarm temperature after the unit and validation checks. There is no
        /// TS1200 range check here; the box's AlarmTemperatureValidationRule is the only limit
        /// applied.
        /// </summary>
        private void writeUpAlarmTempButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(upAlarmTemperatureTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        // The upper value is sent without comparing it to the stations' lower
                        // alarm temperature.
                        bool result = _quickSolderings.ModbusWrite_UpAlarmTemperature(solderingView, _totalSolderingSetting.UpAlarmTemperature);
                        if (result)
                        {
                            solderingView.UpAlarmTemperature = _totalSolderingSetting.UpAlarmTemperature;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Enables the lower alarm on the selected, connected stations, updating the model only
        /// after a successful write.
        /// </summary>
        private void downAlarmTemperatureEnableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_DownAlarmTempEnable(solderingView, true);
                        if (result)
                        {
                            solderingView.DownAlarmTempEnable = true;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        /// <summary>
        /// Mirror of the enable handler, writing false.
        /// </summary>
        private void downAlarmTemperatureDisableButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_DownAlarmTempEnable(solderingView, false);
                        if (result)
                        {
                            solderingView.DownAlarmTempEnable = false;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        private void downAlarmTemperatureTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            downAlarmTemperatureTextBox.SelectAll();
        }
        /// <summary>
        /// Same flow as the upper alarm write, for DownAlarmTemperature.
        /// </summary>
        private void writeDownAlarmTempButton_Click(object sender, RoutedEventArgs e)
        {
            if (lstSolderings.SelectedItems.Count > 0)
            {
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsFahrenheit != _totalSolderingSetting.IsFahrenheit)
                    {
                        MessageBox.Show(Application.Current.TryFindResource("SawMsgTempUnitNoConsistent").ToString());
                        return;
                    }
                }
                if (Validation.GetHasError(downAlarmTemperatureTextBox))
                {
                    return;
                }
                Cursor = Cursors.AppStarting;
                foreach (SolderingTs solderingView in lstSolderings.SelectedItems)
                {
                    if (solderingView.IsConnectStatus)
                    {
                        bool result = _quickSolderings.ModbusWrite_DownAlarmTemperature(solderingView, _totalSolderingSetting.DownAlarmTemperature);
                        if (result)
                        {
                            solderingView.DownAlarmTemperature = _totalSolderingSetting.DownAlarmTemperature;
                        }
                    }
                }
                Cursor = Cursors.Arrow;
            }
            else
            {
                MessageBox.Show(Application.Current.TryFindResource("MsgSelectSoldering").ToString());
            }
        }
        #endregion

        /// <summary>
        /// Makes the first click into an unfocused value box give it focus without placing the
        /// caret. Together with the GotFocus handlers, which call SelectAll, that first click
        /// leaves the whole text selected.
        /// </summary>
        void textBox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            var tb = sender as TextBox;
            // A box that already has focus takes the click as usual, to place the caret.
            if (tb == null || tb.IsKeyboardFocusWithin)
                return;
            // Keyboard.Focus raises GotFocus, which runs that box's SelectAll handler.
            Keyboard.Focus(tb);
            // Marking the event handled stops the TextBox from processing this click, so the caret
            // is not placed and the selection stays.
            e.Handled = true;
        }

        /// <summary>
        /// Selection drives every bulk write, so selecting all makes the next button act on every
        /// listed station.
        /// </summary>
        private void selectAllButton_Click(object sender, RoutedEventArgs e)
        {
            lstSolderings.SelectAll();
        }

        /// <summary>
        /// After this, each write button only shows the select-a-station message until something is
        /// selected again.
        /// </summary>
        private void unselectAllButton_Click(object sender, RoutedEventArgs e)
        {
            lstSolderings.UnselectAll();
        }

        /// <summary>
        /// Closing runs the Closing handler, which clears the flags and saves the settings and the
        /// station list.
        /// </summary>
        private void quitButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        #region ValidationRule
        /// <summary>
        /// Finds the Binding on the box's Text and changes the unit of its first validation rule.
        /// The rule instance lives in the binding, so the new unit applies from the next validation
        /// on. The casts throw if sender is not a TextBox or if index 0 holds another rule type.
        /// </summary>
        private void DoModifyTextBoxValidationRuleTimeUnit(object sender, TimeUnitLevel unit)
        {
            Binding binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
            TimeValidationRule rule = (TimeValidationRule)binding.ValidationRules[0];
            rule.TimeUnit = unit;
        }
        /// <summary>
        /// Used for the set and channel temperature boxes, whose first rule must be a
        /// TemperatureValidationRule.
        /// </summary>
        private void DoModifyTextBoxValidationRuleTempUnit(object sender, UnitLevel unit)
        {
            Binding binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
            TemperatureValidationRule rule = (TemperatureValidationRule)binding.ValidationRules[0];
            rule.CurrTemperatureUnit = unit;
        }
        /// <summary>
        /// Used for the two alarm boxes. Their first rule must be an
        /// AlarmTemperatureValidationRule, a different type from the other temperature rule.
        /// </summary>
        private void DoModifyTextBoxValidationRuleAlarmTempUnit(object sender, UnitLevel unit)
        {
            Binding binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
            AlarmTemperatureValidationRule rule = (AlarmTemperatureValidationRule)binding.ValidationRules[0];
            rule.CurrTemperatureUnit = unit;
        }
        #endregion
    }
}
