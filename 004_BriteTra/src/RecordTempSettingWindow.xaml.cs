/*
 * Edits the temperature recording settings held in a shared QuickTempRecords object: the save
 * directory, the start and end times, and the Y axis limits. The grid binds to that object. The
 * two time pickers convert between a time of day and a count of seconds since midnight. The
 * directory controls switch CurrentDirectory between the default and a chosen folder, and closing
 * the window by any route calls SaveToSetting.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace BriteTra
{
    public partial class RecordTempSettingWindow : Window
    {
        private ViewModel.QuickTempRecords _quickTempRecords;

        public RecordTempSettingWindow(ViewModel.QuickTempRecords quickTempRecords)
        {
            _quickTempRecords = quickTempRecords;
            InitializeComponent();
            GridTempRecordSetting.DataContext = _quickTempRecords;
            this.Closing += SolderingMainWindow_Closing;

            //根据保存的时间生成日期数据
            this.DateTimePickerStartTimeSpan.Value = System.DateTime.Today.AddSeconds(_quickTempRecords.StartTimeSeconds);
            // Stored seconds become today's date plus that offset, e.g. 30615 s shows as 08:30:15,
            // and only the time part is used.
            this.DateTimePickerEndTimeSpan.Value = System.DateTime.Today.AddSeconds(_quickTempRecords.EndTimeSeconds);
        }

        //在关闭之前保存配置文件
        private void SolderingMainWindow_Closing(object sender, CancelEventArgs e)
        {
            // The busy cursor covers the save, and since this handler never sets e.Cancel, the
            // window always closes afterwards.
            this.Cursor = System.Windows.Input.Cursors.AppStarting;
            _quickTempRecords.SaveToSetting();
            this.Cursor = System.Windows.Input.Cursors.Arrow;
        }

        private void ButtonSure_Click(object sender, RoutedEventArgs e)
        {

        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void IsUseDefaultDirectory_Checked(object sender, RoutedEventArgs e)
        {
            this.ButtonCurrentDirectory.IsEnabled = false;
            // Checking the box sets CurrentDirectory to the default and locks the folder button;
            // unchecking restores the last chosen folder.
            _quickTempRecords.CurrentDirectory = _quickTempRecords.DefaultDirectory;
        }

        private void IsUseDefaultDirectory_Unchecked(object sender, RoutedEventArgs e)
        {
            this.ButtonCurrentDirectory.IsEnabled = true;
            _quickTempRecords.CurrentDirectory = _quickTempRecords.SelectDirectory;
        }

        private void ButtonCurrentDirectory_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            //获取或设置文件对话框显示的初始目录
            folderBrowserDialog1.SelectedPath = _quickTempRecords.SelectDirectory;
            //显示文件夹浏览器对话框
            folderBrowserDialog1.ShowDialog();
            //把选项的目录放入EditTextBox中，并把textbox设为不可编辑
            _quickTempRecords.SelectDirectory = folderBrowserDialog1.SelectedPath;
            // The result of ShowDialog is not checked; on Cancel, SelectedPath keeps the initial
            // value set above, so the directory stays the same.
            _quickTempRecords.CurrentDirectory = _quickTempRecords.SelectDirectory;
        }

        private void ButtonRecordTempHistory_Click(object sender, RoutedEventArgs e)
        {
            RecordTempHistoryWindow recordTempHistoryWindow = new RecordTempHistoryWindow(_quickTempRecords);
            recordTempHistoryWindow.ShowDialog();
        }

        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            //这一句保证为在相应的文本框中输入数字立即刷新画布，而不必移动鼠标按“刷新”按钮
            BindingGroupAxisY.CommitEdit();
        }

        private void ButtonUpdate_Click(object sender, RoutedEventArgs e)
        {
            // Moving focus to the button makes the edited text box lose focus, which runs
            // TextBox_LostFocus and commits the axis bindings.
            System.Windows.Input.FocusManager.SetFocusedElement(this, (Button)sender);
        }

        private void TextBoxAxisYMinimum_GotFocus(object sender, RoutedEventArgs e)
        {
            TextBoxAxisYMinimum.SelectAll();
        }

        private void TextBoxAxisYMaximum_GotFocus(object sender, RoutedEventArgs e)
        {
            TextBoxAxisYMaximum.SelectAll();
        }

        /// <summary>
        /// Together with the GotFocus handlers, the first click only focuses the box and is
        /// swallowed, so the click placing the caret does not undo the select-all.
        /// </summary>
        private void TextBox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            TextBox textBox = sender as TextBox;
            // A box that already has focus takes the click as usual, to place the caret.
            if (textBox == null || textBox.IsKeyboardFocusWithin)
                return;

            Keyboard.Focus(textBox);//仅点击TextBox时，不能编辑，Keyboard使能编辑
            e.Handled = true;//并中断传播
        }

        private void DateTimePickerStartTimeSpan_OnValueChanged(object sender, System.EventArgs e)
        {
            System.DateTime dateTime = this.DateTimePickerStartTimeSpan.Value;
            // Dividing ticks by TicksPerSecond drops fractions of a second, e.g. 08:30:15.7 gives
            // 30615; the date part is ignored.
            long temp = dateTime.TimeOfDay.Ticks / System.TimeSpan.TicksPerSecond;
            _quickTempRecords.StartTimeSeconds = temp;
        }

        private void DateTimePickerEndTimeSpan_OnValueChanged(object sender, System.EventArgs e)
        {
            System.DateTime dateTime = this.DateTimePickerEndTimeSpan.Value;
            long temp = dateTime.TimeOfDay.Ticks / System.TimeSpan.TicksPerSecond;
            _quickTempRecords.EndTimeSeconds = temp;
        }
    }
}
