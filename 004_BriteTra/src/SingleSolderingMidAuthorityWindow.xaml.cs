/*
 * Edits one soldering station's settings from a WPF window whose DataContext is the SolderingTs
 * object passed in. The constructor mirrors the station's state into radio buttons and TextBox
 * validation rules, and it enables the tab control only for a logged-on super or normal
 * administrator while the station is connected. Each user change is sent through a QuickSolderings
 * ModbusWrite call, and most radio handlers copy the new value onto the model only when that call
 * returns true. Once loaded, a one-second timer closes the window when the connection drops. Every
 * close path ends in the Closing handler, which clears IsReceivingWriting and saves the station
 * with SaveToDb_Single.
 */
using ZalriVo.Soldering;
using ZalriVo.User;
using BriteTra.ViewModel;
using QuickWindows.ValidationRules;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;

namespace BriteTra
{
	/// <summary>
	/// SingleSolderingMidAuthorityWindow.xaml 的互動邏輯
	/// </summary>
	public partial class SingleSolderingMidAuthorityWindow : Window
	{
		/// <summary>
		/// Service that performs the Modbus writes and the database save for the station shown
		/// here.
		/// </summary>
		private QuickSolderings _quickSolderings;
		/// <summary>
		/// Station model used as DataContext; the write handlers send its current values and update
		/// its flags.
		/// </summary>
		private SolderingTs _soldering;

		/// <summary>
		/// One guard per radio-button pair. Each is set true before InitializeUIRadioButton and
		/// cleared by the first Checked event from either button of its pair, so that single event,
		/// raised while mirroring the model, causes no device write.
		/// </summary>
		private bool isInitialUpAlarmTemp;
		private bool isInitialDownAlarmTemp;
		private bool isInitialESDCheck;
		private bool isInitialAutoShutdown;
		private bool isInitialHibernateEnable;
		private bool isInitialPowerOn;
		private bool isInitialNotHibernate;
		/// <summary>
		/// Connection watchdog, created and started in the Loaded handler and stopped before the
		/// window closes.
		/// </summary>
		private DispatcherTimer _timerWindowShutdown;

		#region Initialize/Exit
		/// <summary>
		/// Requires a non-null station, service and login; all three are used without checks.
		/// DataContext is assigned before InitializeComponent so the XAML bindings resolve against
		/// the station as soon as they are created.
		/// </summary>
		public SingleSolderingMidAuthorityWindow(SolderingTs soldering, QuickSolderings quickSolderings, UserLogin currentUserLogin)
		{
			_quickSolderings = quickSolderings;
			_soldering = soldering;
			DataContext = _soldering;

			// Must run before the initializers below, which read the named controls and the
			// bindings that this call creates.
			InitializeComponent();

			// 必須放在InitializeUIRadioButton()之前使用，否則會觸發InitializeUIRadioButton()內所列的修改特性內容
			isInitialPowerOn = true;
			// Setting all seven guards before any radio button is checked ensures that every
			// handler sees its guard on the first event.
			isInitialAutoShutdown = true;
			isInitialHibernateEnable = true;
			isInitialNotHibernate = true;
			isInitialUpAlarmTemp = true;
			isInitialDownAlarmTemp = true;
			isInitialESDCheck = true;

			// 初始化元件。
			InitializeUIRadioButton();
			// Called after the radio buttons have been checked, so the hibernate time rule ends up
			// with the unit from the model either way.
			InitializeTextBoxValidationRule();

			// 對比操作權限
			if (currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthoritySuperAdministrator
				| currentUserLogin.UserAuthority == UserAuthorityLevel.UserAuthorityNormalAdministrator)
			{
				// Being an administrator is not enough; the session must also be logged on. For
				// example, a normal administrator whose state is not UserLoginOn gets a disabled
				// tab control.
				if (currentUserLogin.UserLoginState == UserLoginStateLevel.UserLoginOn)
				{
					this.TabControlMidAuthority.IsEnabled = true;
				}
				else
				{
					this.TabControlMidAuthority.IsEnabled = false;
				}
			}
			else
			{
				this.TabControlMidAuthority.IsEnabled = false;
			}

			// 對比連線狀態
			if (!_soldering.IsConnectStatus)
			{
				// Runs after the authority check, so a disconnected station disables editing even
				// for a logged-on administrator.
				this.TabControlMidAuthority.IsEnabled = false;
			}

			// 註冊視窗事件
			this.Loaded += new RoutedEventHandler(SingleSolderingMidAuthorityWindow_Loaded);
			// Closing is hooked here, so saving to the database happens on every close path: the
			// quit button, the watchdog timer and a failed force shutdown.
			this.Closing += new CancelEventHandler(SingleSolderingMidAuthorityWindow_Closing);
		}

		/// <summary>
		/// The flag is raised and the watchdog started only once the window is shown, not in the
		/// constructor.
		/// </summary>
		private void SingleSolderingMidAuthorityWindow_Loaded(object sender, RoutedEventArgs e)
		{
			// 與站號建立IsReceivingWriting
			_soldering.IsReceivingWriting = true;
			// Polls the connection flag once per second, so the window closes no more than about
			// one second after IsConnectStatus turns false.
			_timerWindowShutdown = new DispatcherTimer { Interval = TimeSpan.FromSeconds(1) };
			_timerWindowShutdown.Tick += Timer_Tick;
			_timerWindowShutdown.Start();
		}

		private void Timer_Tick(object sender, EventArgs e)
		{
			if (_soldering.IsConnectStatus == false)
			{
				// The timer is stopped before Close so that no further Tick can call Close again
				// while the window is shutting down.
				_timerWindowShutdown.Stop();
				this.Close();
			}
		}

		/// <summary>
		/// Order matters: the timer is stopped first, then IsReceivingWriting is cleared, and then
		/// the station is saved whether or not it is still connected.
		/// </summary>
		private void SingleSolderingMidAuthorityWindow_Closing(object sender, CancelEventArgs e)
		{
			_timerWindowShutdown.Stop();
			_soldering.IsReceivingWriting = false;
            _quickSolderings.SaveToDb_Single(_soldering);
		}
		#endregion

		#region Initialize
		/// <summary>
		/// 初始化UI元件RadioButton顯示結果.
		/// </summary>
		private void InitializeUIRadioButton()
		{
			// Initialize radio button UI
			if (this._soldering.UpAlarmTempEnable == true)
			{
				// For each pair, exactly one button is checked to match the model. That check
				// raises the Checked event that the matching guard field absorbs.
				UpAlarmTempEnableRadioButton.IsChecked = true;
			}
			else
			{
				UpAlarmTempDisableRadioButton.IsChecked = true;
			}

			if (this._soldering.DownAlarmTempEnable == true)
			{
				DownAlarmTempEnableRadioButton.IsChecked = true;
			}
			else
			{
				DownAlarmTempDisableRadioButton.IsChecked = true;
			}

			if (this._soldering.ESDCheckEnable == true)
			{
				ESDCheckEnableRadioButton.IsChecked = true;
			}
			else
			{
				ESDCheckDisableRadioButton.IsChecked = true;
			}

			if (this._soldering.AutoShutdownEnable == true)
			{
				AutoShutdownEnableRadioButton.IsChecked = true;
			}
			else
			{
				AutoShutdownDisableRadioButton.IsChecked = true;
			}

			if (this._soldering.HibernateEnable == true)
			{
				HibernateEnableRadioButton.IsChecked = true;
			}
			else
			{
				HibernateDisableRadioButton.IsChecked = true;
			}

			// Any unit other than Minute selects the seconds button. That button's handler has no
			// guard, so it runs right away and sets the unit and the validation rule.
			if (_soldering.AutoHibernateTimeUnit == TimeUnitLevel.Minute)
			{
				AutoHibernateMinuteRadioButton.IsChecked = true;
			}
			else
			{
				AutoHibernateSecondRadioButton.IsChecked = true;
			}

			if (_soldering.PowerOn == true)
			{
				PowerOnRadioButton.IsChecked = true;
			}
			else
			{
				PowerOffRadioButton.IsChecked = true;
			}

			if (_soldering.NotHibernate == true)
			{
				NotHibernateRadioButton.IsChecked = true;
			}
			else
			{
				HibernateRadioButton.IsChecked = true;
			}
		}

		/// <summary>
		/// 初始化TextBox輸入規則的顯示，材料、攝、華氏範圍皆會影響。
		/// </summary>
		private void InitializeTextBoxValidationRule()
		{
			// Initialize TextBox validation rule
			// 1.0 Temperature range
			// 1.1 Warning! TS-1200 Series temperature range 200~420 c°.
			if (_soldering.Type == TS_Type.TS1200 | _soldering.Type == TS_Type.TSUnknown)
			{
				// TS1200 and unknown types get the narrower 200 to 420 °C range on all five
				// temperature boxes. For other types the rule keeps whatever limits the XAML gave
				// it.
				DoModifyTextBoxValidationRuleTS1200TempRange(setTempTextBox);
				DoModifyTextBoxValidationRuleTS1200TempRange(TextBoxTechTemperature);
				DoModifyTextBoxValidationRuleTS1200TempRange(ch1TempTextBox);
				DoModifyTextBoxValidationRuleTS1200TempRange(ch2TempTextBox);
				DoModifyTextBoxValidationRuleTS1200TempRange(ch3TempTextBox);
			}

			// 1.2 Modify temperature unit
			if (_soldering.IsFahrenheit == false)
			{
				// The unit is set on every temperature and alarm rule, so each box validates input
				// against the scale the station reports in.
				DoModifyTextBoxValidationRuleTempUnit(setTempTextBox, UnitLevel.Centigrade);
				DoModifyTextBoxValidationRuleTempUnit(TextBoxTechTemperature, UnitLevel.Centigrade);
				DoModifyTextBoxValidationRuleTempUnit(ch1TempTextBox, UnitLevel.Centigrade);
				DoModifyTextBoxValidationRuleTempUnit(ch2TempTextBox, UnitLevel.Centigrade);
				DoModifyTextBoxValidationRuleTempUnit(ch3TempTextBox, UnitLevel.Centigrade);

				DoModifyTextBoxValidationRuleAlarmTempUnit(upAlarmTemperatureTextBox, UnitLevel.Centigrade);
				DoModifyTextBoxValidationRuleAlarmTempUnit(downAlarmTemperatureTextBox, UnitLevel.Centigrade);
			}
			else
			{
				DoModifyTextBoxValidationRuleTempUnit(setTempTextBox, UnitLevel.Fahrenheit);
				DoModifyTextBoxValidationRuleTempUnit(TextBoxTechTemperature, UnitLevel.Fahrenheit);
				DoModifyTextBoxValidationRuleTempUnit(ch1TempTextBox, UnitLevel.Fahrenheit);
				DoModifyTextBoxValidationRuleTempUnit(ch2TempTextBox, UnitLevel.Fahrenheit);
				DoModifyTextBoxValidationRuleTempUnit(ch3TempTextBox, UnitLevel.Fahrenheit);

				DoModifyTextBoxValidationRuleAlarmTempUnit(upAlarmTemperatureTextBox, UnitLevel.Fahrenheit);
				DoModifyTextBoxValidationRuleAlarmTempUnit(downAlarmTemperatureTextBox, UnitLevel.Fahrenheit);
			}

			// 2.0 Hibernate Time Unit
			if (_soldering.AutoHibernateTimeUnit == TimeUnitLevel.Minute)
			{
				// Sets the initial time unit for the hibernate rule. Later changes come from the
				// Minute and Second radio handlers.
				DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Minute);
			}
			else
			{
				DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Second);
			}
		}

		#endregion

		#region UI Events
		/// <summary>
		/// Does nothing when the station is disconnected. When it is connected, ForceShutdown is
		/// set on the model before the model is handed to the write call.
		/// </summary>
		private void forceShutdownButton_Click(object sender, RoutedEventArgs e)
		{
			// 1. 避免沒有連線時會強制丟例外
			if (_soldering.IsConnectStatus == true)
			{
				try
				{
					// 1. 強制停機
					_soldering.ForceShutdown = true;
					// Any exception from this write is treated as a lost connection.
					// IsConnectStatus is set false and the window closes, which still runs the
					// database save in Closing.
					_quickSolderings.ModbusWrite_ForceShutdown(_soldering);
				}
				catch (Exception)
				{
					// 寫入失敗，視為斷線並關閉視窗。
					_soldering.IsConnectStatus = false;
					this.Close();
				}
			}
		}
		/// <summary>
		/// Same pattern for every guarded pair: the first event only clears the guard. Later events
		/// write only while the station is connected, and the model changes only if the write
		/// returns true. If the write fails or the station is offline, the button stays checked
		/// while the model keeps its old value.
		/// </summary>
		private void UpAlarmTempEnableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			// 第一次進入時isInitial == true，不進入函式，初始化為false
			if (isInitialUpAlarmTemp == true)
			{
				isInitialUpAlarmTemp = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					// The enable and disable handlers call the same write method with true or
					// false. This keeps the register and the model flag in step for both choices.
					bool result = _quickSolderings.ModbusWrite_UpAlarmTempEnable(_soldering, true);
					if (result == true)
						_soldering.UpAlarmTempEnable = true;
				}
			}
		}
		private void UpAlarmTempDisableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialUpAlarmTemp == true)
			{
				isInitialUpAlarmTemp = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_UpAlarmTempEnable(_soldering, false);
					if (result == true) _soldering.UpAlarmTempEnable = false;
				}
			}
		}
		private void DownAlarmTempEnableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialDownAlarmTemp == true)
			{
				isInitialDownAlarmTemp = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_DownAlarmTempEnable(_soldering, true);
					if (result == true) _soldering.DownAlarmTempEnable = true;
				}
			}

		}
		private void DownAlarmTempDisableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialDownAlarmTemp == true)
			{
				isInitialDownAlarmTemp = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_DownAlarmTempEnable(_soldering, false);
					if (result == true) _soldering.DownAlarmTempEnable = false;
				}
			}
		}
		private void ESDCheckEnableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialESDCheck == true)
			{
				isInitialESDCheck = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_ESDCheckEnable(_soldering, true);
					if (result == true) _soldering.ESDCheckEnable = true;
				}
			}
		}
		private void ESDCheckDisableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialESDCheck == true)
			{
				isInitialESDCheck = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_ESDCheckEnable(_soldering, false);
					if (result == true) _soldering.ESDCheckEnable = false;
				}
			}
		}
		private void AutoShutdownEnableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialAutoShutdown == true)
			{
				isInitialAutoShutdown = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_AutoShutdownEnable(_soldering, true);
					if (result == true) _soldering.AutoShutdownEnable = true;
				}
			}
		}
		private void AutoShutdownDisableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialAutoShutdown == true)
			{
				isInitialAutoShutdown = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_AutoShutdownEnable(_soldering, false);
					if (result == true) _soldering.AutoShutdownEnable = false;
				}
			}
		}
		private void HibernateEnableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialHibernateEnable == true)
			{
				isInitialHibernateEnable = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_HibernateEnable(_soldering, true);
					if (result == true) _soldering.HibernateEnable = true;
				}

			}
		}
		private void HibernateDisableRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialHibernateEnable == true)
			{
				isInitialHibernateEnable = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_HibernateEnable(_soldering, false);
					if (result == true) _soldering.HibernateEnable = false;
				}
			}
		}

		/// <summary>
		/// PowerOn and PowerOff share one guard. The first Checked event from either of them is
		/// swallowed, whichever button raised it.
		/// </summary>
		private void PowerOnRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialPowerOn == true)
			{
				isInitialPowerOn = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_PowerOn(_soldering, true);
					if (result == true) _soldering.PowerOn = true;
				}
			}

		}
		private void PowerOffRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialPowerOn == true)
			{
				isInitialPowerOn = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					bool result = _quickSolderings.ModbusWrite_PowerOn(_soldering, false);
					if (result == true) _soldering.PowerOn = false;
				}
			}

		}

		/// <summary>
		/// The logic is inverted here: checking the Hibernate button writes NotHibernate as false.
		/// </summary>
		private void HibernateRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialNotHibernate == true)
			{
				isInitialNotHibernate = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					// The model's NotHibernate is set false only after the device accepts the
					// write.
					bool result = _quickSolderings.ModbusWrite_NotHibernate(_soldering, false);
					if (result == true) _soldering.NotHibernate = false;
				}
			}

		}

		private void NotHibernateRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			if (isInitialNotHibernate == true)
			{
				isInitialNotHibernate = false;
				return;
			}
			else
			{
				// 避免未連線的狀態亦可以修改控制元件
				if (_soldering.IsConnectStatus)
				{
					// Checking NotHibernate writes true. Together with the handler above, this
					// keeps one boolean behind both buttons.
					bool result = _quickSolderings.ModbusWrite_NotHibernate(_soldering, true);
					if (result == true) _soldering.NotHibernate = true;
				}
			}
		}

		private void setTempTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			// Selecting the whole text on focus lets a typed value replace the old one. The
			// mouse-down preview handler below keeps this selection from being lost to a click.
			setTempTextBox.SelectAll();
		}

		private void writeSettingTemperatureButton_Click(object sender, RoutedEventArgs e)
		{
			// A box whose binding has a validation error blocks the write, so out-of-range text
			// never reaches the device.
			if (Validation.GetHasError(setTempTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				// Sends the temperature held on the model, not the TextBox text.
				bool result = _quickSolderings.ModbusWrite_SettingTemperature(_soldering, _soldering.SettingTemperature);
				// Only a successful write switches the active channel to CH0.
				if (result == true) _soldering.ChannelUnit = ChannelUnitLevel.CH0;
			}
		}

		private void TextBoxTechTemperature_GotFocus(object sender, RoutedEventArgs e)
		{
			TextBoxTechTemperature.SelectAll();
		}

		private void ButtonWriteTechTemperature_Click(object sender, RoutedEventArgs e)
		{
			// Validation.GetHasError reflects the last validation run on this box's binding.
			if (Validation.GetHasError(TextBoxTechTemperature) == true) return;
		}

		private void upAlarmTemperatureTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			upAlarmTemperatureTextBox.SelectAll();
		}

		private void writeUpAlarmTemperatureButton_Click(object sender, RoutedEventArgs e)
		{
			if (Validation.GetHasError(upAlarmTemperatureTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				// The return value is not used, so a failed write leaves the model unchanged and
				// the user gets no notice.
				bool result = _quickSolderings.ModbusWrite_UpAlarmTemperature(_soldering, _soldering.UpAlarmTemperature);
			}
		}

		private void downAlarmTemperatureTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			downAlarmTemperatureTextBox.SelectAll();
		}

		private void writeDownAlarmTemperatureButton_Click(object sender, RoutedEventArgs e)
		{
			if (Validation.GetHasError(downAlarmTemperatureTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				bool result = _quickSolderings.ModbusWrite_DownAlarmTemperature(_soldering, _soldering.DownAlarmTemperature);

			}
		}

		/// <summary>
		/// This handler has no guard, so it also runs while InitializeUIRadioButton mirrors the
		/// model. It sends nothing to the device; the unit reaches the station only through the
		/// hibernate time write.
		/// </summary>
		private void AutoHibernateMinuteRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			// 先更新Soldering.AutoHibernateTimeUnit
			_soldering.AutoHibernateTimeUnit = TimeUnitLevel.Minute;
			// 改變Validation Rule時間單位
			DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Minute);
			// 更新BindingExpression
			BindingExpression binding = hibernateTimeTextBox.GetBindingExpression(TextBox.TextProperty);
			// Pushing the current text back through the binding re-runs validation against the new
			// unit. A value that passed in one unit can then be flagged in the other.
			binding.UpdateSource();
		}

		/// <summary>
		/// Mirrors the Minute handler. The order is model unit, then rule unit, then re-validation,
		/// so the rule checks with the unit that was just chosen.
		/// </summary>
		private void AutoHibernateSecondRadioButton_Checked(object sender, RoutedEventArgs e)
		{
			// 先更新Soldering.AutoHibernateTimeUnit
			_soldering.AutoHibernateTimeUnit = TimeUnitLevel.Second;
			// 改變Validation Rule時間單位
			DoModifyTextBoxValidationRuleTimeUnit(hibernateTimeTextBox, TimeUnitLevel.Second);
			// 更新BindingExpression
			BindingExpression binding = hibernateTimeTextBox.GetBindingExpression(TextBox.TextProperty);
			binding.UpdateSource();
		}

		private void hibernateTimeTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			hibernateTimeTextBox.SelectAll();
		}

		private void writeHibernateTimeButton_Click(object sender, RoutedEventArgs e)
		{
			// When the box has an error, the earlier value stays on the model and nothing is
			// written.
			if (Validation.GetHasError(hibernateTimeTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				// The unit is sent together with the time, so the stored value is read in
				// whichever unit the radio buttons last selected.
				bool result = _quickSolderings.ModbusWrite_HibernateTime(_soldering, _soldering.AutoHibernateTimeUnit, _soldering.HibernateTime);
			}
		}

		private void shutdownTimeTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			shutdownTimeTextBox.SelectAll();
		}

		private void writeShutdownTimeButton_Click(object sender, RoutedEventArgs e)
		{
			// Like the other write buttons, this one is skipped when the box is invalid or the
			// station is disconnected.
			if (Validation.GetHasError(shutdownTimeTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				bool result = _quickSolderings.ModbusWrite_ShutdownTime(_soldering, _soldering.ShutdownTime);
			}
		}

		private void ch1TempTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			ch1TempTextBox.SelectAll();
		}

		private void writeCH1TempButton_Click(object sender, RoutedEventArgs e)
		{
			if (Validation.GetHasError(ch1TempTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				// The three channel writes follow the same steps, each with its own box, model
				// property and write method.
				bool result = _quickSolderings.ModbusWrite_Ch1Temperature(_soldering, _soldering.CH1Temperature);
			}
		}

		private void ch2TempTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			ch2TempTextBox.SelectAll();
		}

		private void writeCH2TempButton_Click(object sender, RoutedEventArgs e)
		{
			if (Validation.GetHasError(ch2TempTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				bool result = _quickSolderings.ModbusWrite_Ch2Temperature(_soldering, _soldering.CH2Temperature);
			}
		}

		private void ch3TempTextBox_GotFocus(object sender, RoutedEventArgs e)
		{
			ch3TempTextBox.SelectAll();
		}

		private void writeCH3TempButton_Click(object sender, RoutedEventArgs e)
		{
			if (Validation.GetHasError(ch3TempTextBox) == true) return;

			// 避免未連線的狀態亦可以修改控制元件
			if (_soldering.IsConnectStatus)
			{
				bool result = _quickSolderings.ModbusWrite_Ch3Temperature(_soldering, _soldering.CH3Temperature);
			}
		}

		/// <summary>
		/// Used as a shared handler; the sender decides which TextBox is being clicked.
		/// </summary>
		private void textBox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			var textBox = sender as TextBox;
			// Non-TextBox senders, and a box that already has focus, are ignored, so the click
			// goes through unchanged and can place the caret.
			if (textBox == null || textBox.IsKeyboardFocusWithin) return;

			// Moving focus here and marking the event handled stops the click from placing the
			// caret. The GotFocus handler's SelectAll then leaves the whole text selected.
			Keyboard.Focus(textBox);
			e.Handled = true;
		}
		#endregion

		/// <summary>
		/// Closing this way goes through the Closing handler, so the station is saved here too.
		/// </summary>
		private void quitButton_Click(object sender, RoutedEventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Each helper assumes the first validation rule on the box's Text binding is the rule type
		/// it casts to. A different first rule, or no binding, makes it throw.
		/// </summary>
		private void DoModifyTextBoxValidationRuleTempUnit(object sender, UnitLevel unit)
		{
			var binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
			TemperatureValidationRule rule = (TemperatureValidationRule)binding.ValidationRules[0];
			rule.CurrTemperatureUnit = unit;
		}

		private void DoModifyTextBoxValidationRuleTS1200TempRange(object sender)
		{
			var binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
			TemperatureValidationRule rule = (TemperatureValidationRule)binding.ValidationRules[0];
			rule.MinCentigrade = 200;
			rule.MaxCentigrade = 420;
			// The Fahrenheit limits are the Celsius ones converted as F = C × 9 / 5 + 32: 200 °C
			// gives 392 °F and 420 °C gives 788 °F.
			rule.MinFahrenheit = 392;
			rule.MaxFahrenheit = 788;
		}

		private void DoModifyTextBoxValidationRuleAlarmTempUnit(object sender, UnitLevel unit)
		{
			var binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
			AlarmTemperatureValidationRule rule = (AlarmTemperatureValidationRule)binding.ValidationRules[0];
			rule.CurrTemperatureUnit = unit;
		}

		/// <summary>
		/// Changes only the unit the hibernate rule checks against. The caller must re-validate the
		/// box for the change to take effect.
		/// </summary>
		private void DoModifyTextBoxValidationRuleTimeUnit(object sender, TimeUnitLevel unit)
		{
			var binding = BindingOperations.GetBinding((TextBox)sender, TextBox.TextProperty);
			TimeValidationRule rule = (TimeValidationRule)binding.ValidationRules[0];
			rule.TimeUnit = unit;
		}
	}
}
