/*
 * Draws one station's last ten minutes of temperatures from its in-memory record, once on load and
 * then every second from a DispatcherTimer that stops when the window closes. Draw is shared with
 * the history window: it sizes the canvas from the point count and the Y axis range and turns each
 * point into a polyline vertex.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Threading;
using ZalriVo.Soldering;
using BriteTra.ViewModel;

namespace BriteTra
{
    /// <summary>
    /// The last ten minutes of one station's recorded temperatures, redrawn every second.
    /// </summary>
    public partial class SingleSolderingRealChartWindow : Window
    {
        private QuickTempRecords _quickTempRecords;
        private SolderingTs _soldering;
        private short[] _points = new short[601];
        private DispatcherTimer _timer;

        public SingleSolderingRealChartWindow(SolderingTs soldering, QuickTempRecords quickTempRecords)
        {
            _soldering = soldering;
            _quickTempRecords = quickTempRecords;
            DataContext = _soldering;
            InitializeComponent();

            _timer = new DispatcherTimer { Interval = TimeSpan.FromSeconds(1) };
            _timer.Tick += (sender, e) => Redraw();
            Loaded += (sender, e) => { Redraw(); _timer.Start(); };
            Closed += (sender, e) => _timer.Stop();
        }

        private void Redraw()
        {
            // Seconds since midnight; at 00:05:00 now is 300, so the range starts at 0 and covers
            // only the five minutes since midnight.
            long now = DateTime.Now.TimeOfDay.Ticks / TimeSpan.TicksPerSecond;
            int n = _quickTempRecords.TemperatureRecords[_soldering].ReadRam(Math.Max(0, now - 600), now, _points);
            Draw(CanvasChart, PolylineTemperature, _points, n, _quickTempRecords);
        }

        /// <summary>
        /// Puts points[0..n] on the canvas, one unit per point, between the Y axis limits of the
        /// temperature record settings.
        /// </summary>
        internal static void Draw(Canvas canvas, Polyline polyline, short[] points, int n, QuickTempRecords quickTempRecords)
        {
            int min = quickTempRecords.RecordTempAxisYMinimum;
            int max = quickTempRecords.RecordTempAxisYMaximum;
            // The canvas is n units wide, and at least 1 so an empty chart keeps a nonzero size.
            canvas.Width = Math.Max(n, 1);
            canvas.Height = Math.Max(max - min, 1);
            PointCollection line = new PointCollection();
            // When n is 0 no point is added and the polyline is cleared.
            for (int i = 0; i <= n && n > 0; i++)
            {
                // Values are clamped to [min, max] and flipped so higher temperatures sit higher:
                // with min 100 and max 500, a reading of 350 lands at y 150 and a reading of 600
                // at y 0.
                line.Add(new Point(i, max - Math.Min(Math.Max((int)points[i], min), max)));
            }
            polyline.Points = line;
        }
    }
}
