/*
 * Both tests work on throwaway temp paths. One sends a five-second slice of a day-long per-second
 * array through TempRecordFile. The other checks StoreXml's default stations and that a saved
 * change is read by a fresh instance.
 */
using System;
using System.IO;
using System.Linq;
using QuickStore;
using Xunit;

namespace QuickStoreTests
{
    public class StoreFileTests
    {
        [Fact]
        public void TempRecordFileRoundTripsAndRefusesBadRanges()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tmp");
            // One entry per second of a day; only indices 100 to 104 are set, to the values 300 to
            // 304.
            var points = new Int16[24 * 60 * 60];
            for (int i = 100; i <= 104; i++) points[i] = (Int16)(200 + i);
            var record = new TempRecordFile();

            Assert.True(record.FileStream_Write_FromArray(file, points, 100, 104));
            var read = new Int16[5];
            // The count returned is 4, end minus start, though five values from 100 to 104 are
            // filled.
            Assert.Equal(4, record.FileStream_Read_ToArray(file, 100, 104, read));
            Assert.Equal(new Int16[] { 300, 301, 302, 303, 304 }, read);

            Assert.False(record.FileStream_Write_FromArray(file, points, 104, 100));
            // Index 86400 is one past the last second, so this range is refused like the reversed
            // one above.
            Assert.False(record.FileStream_Write_FromArray(file, points, 0, 24 * 60 * 60));
            Assert.Equal(0, record.FileStream_Read_ToArray(file + ".missing", 100, 104, read));
            File.Delete(file);
        }

        [Fact]
        public void StoreXmlDefaultsToFourteenStationsAndReadsBackWhatItSaved()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            string old = Environment.CurrentDirectory;
            // An empty working directory makes StoreXml start from its defaults; the old directory
            // is restored in finally.
            Environment.CurrentDirectory = dir;
            try
            {
                var store = new StoreXml();
                var solderings = store.ReadSolderings();
                Assert.Equal(Enumerable.Range(1, 14), solderings.Select(s => (int)s.SlaveAddress));
                store.ReadSoldering(3).Description = "Line1: 4";
                store.SaveSoldering();

                var again = new StoreXml();
                Assert.Equal(14, again.ReadSolderings().Count);
                Assert.Equal("Line1: 4", again.ReadSoldering(3).Description);
            }
            finally
            {
                Environment.CurrentDirectory = old;
            }
        }
    }
}
