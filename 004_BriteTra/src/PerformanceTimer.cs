/*
 * Measures seconds elapsed since construction using Stopwatch timestamps, behind helpers shaped
 * like the Win32 counter calls.
 */
using System;
using System.Runtime.InteropServices;

namespace BriteTra {
    [CLSCompliant(false)]
    public class PerformanceTimer {
        private double m_dStartTime;
        private double m_dRate;

        private static bool QueryPerformanceCounter(
            out long lpPerformanceCount) {
            lpPerformanceCount = System.Diagnostics.Stopwatch.GetTimestamp();
            return true;
        }

        private static bool QueryPerformanceFrequency(out long lpFrequency) {
            lpFrequency = System.Diagnostics.Stopwatch.Frequency;
            return true;
        }

        public PerformanceTimer() {
            long nTime;
            if (QueryPerformanceFrequency(out nTime) == false) {
                throw new InvalidOperationException(
                    "Error querying the frequency of the timer");
            }

            if (nTime == 0) {
                throw new InvalidOperationException(
                    "Error querying the frequency of the timer");
            }

            // Seconds per tick; at a frequency of 10,000,000 this is 0.0000001.
            m_dRate = 1.0 / nTime;

            nTime = 0;

            if (QueryPerformanceCounter(out nTime) == false) {
                throw new InvalidOperationException(
                    "Error querying the frequency of the timer");
            }
            m_dStartTime = nTime;
        }

        public double Elapsed {
            get {
                long nTime = 0;
                QueryPerformanceCounter(out nTime);
                // Tick difference times seconds per tick: 25,000,000 ticks later at that frequency
                // gives 2.5. The start point is fixed, so readings keep growing.
                return (nTime - m_dStartTime) * m_dRate;
            }
        }
    }
}
