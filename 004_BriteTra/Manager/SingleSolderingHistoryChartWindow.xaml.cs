/*
 * Shows one station's temperatures for the day chosen in the date picker, which starts at today.
 * On each date change it finds the day's folder and the station's file, reads the points between
 * StartTimeSeconds and EndTimeSeconds into a 1001-entry buffer, and draws them with the real-time
 * window's Draw. When either check finds nothing, n is 0 and the chart is emptied.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using ZalriVo.Soldering;
using QuickStore;
using BriteTra.ViewModel;

namespace BriteTra
{
    /// <summary>
    /// One station's temperatures of a chosen day, read from the day file between the start and
    /// end seconds of the temperature record settings.
    /// </summary>
    public partial class SingleSolderingHistoryChartWindow : Window
    {
        private QuickTempRecords _quickTempRecords;
        private SolderingTs _soldering;
        private short[] _points = new short[1001];

        public SingleSolderingHistoryChartWindow(Window owner, SolderingTs soldering, QuickTempRecords quickTempRecords)
        {
            Owner = owner;
            _soldering = soldering;
            _quickTempRecords = quickTempRecords;
            DataContext = _soldering;
            InitializeComponent();
            DatePickerDay.SelectedDate = DateTime.Today;
        }

        private void DatePickerDay_SelectedDateChanged(object sender, SelectionChangedEventArgs e)
        {
            // A cleared picker falls back to today.
            DateTime day = DatePickerDay.SelectedDate ?? DateTime.Today;
            bool isExists = false;
            string folder = _quickTempRecords.CheckDirectoryExists(ref day, ref isExists);
            string fileName = _quickTempRecords.TemperatureRecords[_soldering].CheckFileExists(folder, ref isExists);
            // isExists, set by both checks above, decides whether the file is read at all.
            int n = isExists ? new TempRecordFile().FileStream_Read_ToArray(fileName, (long)_quickTempRecords.StartTimeSeconds,
                                                                              (long)_quickTempRecords.EndTimeSeconds - 1, _points) : 0;
            SingleSolderingRealChartWindow.Draw(CanvasChart, PolylineTemperature, _points, n, _quickTempRecords);
        }
    }
}
