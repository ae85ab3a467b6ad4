/*
 * Tests the folder browser. Index must build one Section per subfolder that holds pictures and
 * follow files added later; Display must draw thumbnails on screen; the viewport's scroll range
 * must reach the last section; and the program's entry point must write and remove a folder verb
 * in the registry. Each test works in its own uniquely named temporary folder and deletes it in a
 * finally block.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using BriteTra.ObjectModel;
using Microsoft.Win32;
using Xunit;

public class BrowserTests {
    /// <summary>
    /// Writes a blank square PNG of the given side and returns its full path, so the tests have
    /// real picture files whose byte sizes differ with the side.
    /// </summary>
    static string Picture(string dir, string name, int side) {
        string path = Path.Combine(dir, name);
        using (Bitmap b = new Bitmap(side, side)) b.Save(path, ImageFormat.Png);
        return path;
    }

    [Fact]
    public void IndexShowsPictureFoldersAndPicksUpNewFiles() {
        string root = Path.Combine(Path.GetTempPath(), "browser-" + Guid.NewGuid().ToString("N"));
        string holiday = Directory.CreateDirectory(Path.Combine(root, "Holiday")).FullName;
        string garden = Directory.CreateDirectory(Path.Combine(root, "Garden")).FullName;
        // Empty holds no pictures and Text.txt is a plain file, so neither may become a section,
        // and notes.txt must not count toward Garden.
        Directory.CreateDirectory(Path.Combine(root, "Empty"));
        Picture(holiday, "a.png", 10); Picture(holiday, "b.png", 200);
        Picture(garden, "c.png", 30);
        File.WriteAllText(Path.Combine(garden, "notes.txt"), "not a picture");
        File.WriteAllText(Path.Combine(root, "Text.txt"), "a file, no folder");
        try {
            Index index = new Index();
            index.AddWatch(root);

            // Names are sorted before comparing, so the test does not depend on the order of
            // Sections.
            Assert.Equal(new[] { "Garden", "Holiday" }, index.Sections.Select(s => s.Name).OrderBy(n => n));
            Section h = index.Sections.Single(s => s.Name == "Holiday");
            Assert.Equal(2, h.FileCount);
            // TotalSize must be the sum of the two PNG files' byte lengths.
            Assert.Equal((int)(new FileInfo(Path.Combine(holiday, "a.png")).Length + new FileInfo(Path.Combine(holiday, "b.png")).Length), h.TotalSize);
            Assert.Equal(1, index.Sections.Single(s => s.Name == "Garden").FileCount);

            bool changed = false;
            index.Changed += delegate { changed = true; };
            // The picture is written outside the watched folder and then moved in, so it arrives
            // in Garden already complete.
            string added = Picture(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".png", 50);
            File.Move(added, Path.Combine(garden, "d.png"));
            // Polls up to 100 times at 100 ms, giving the watch about ten seconds to report d.png
            // before the asserts.
            for (int i = 0; i < 100 && index.Sections.Single(s => s.Name == "Garden").FileCount < 2; i++) Thread.Sleep(100);
            Section g = index.Sections.Single(s => s.Name == "Garden");
            Assert.Equal(2, g.FileCount);
            // TotalSize must equal the sum over the section's entries, so it has to grow with the
            // added file.
            Assert.Equal(g.Entries.Sum(e => (int)new FileInfo(e.FullPath).Length), g.TotalSize);
            Assert.True(changed);
        } finally {
            Directory.Delete(root, true);
        }
    }

    [Fact]
    public void DisplayDrawsTheThumbnailsOfTheFolder() {
        string root = Path.Combine(Path.GetTempPath(), "browser-" + Guid.NewGuid().ToString("N"));
        string red = Directory.CreateDirectory(Path.Combine(root, "Red")).FullName;
        // A 200-pixel solid red picture, larger than the 128-pixel thumbnail size that Display
        // sets.
        using (Bitmap b = new Bitmap(200, 200)) {
            using (Graphics g = Graphics.FromImage(b)) g.Clear(Color.Red);
            b.Save(Path.Combine(red, "red.png"), ImageFormat.Png);
        }
        try {
            using (BriteTra.Display display = new BriteTra.Display(root))
            using (Bitmap shot = new Bitmap(800, 600)) {
                display.Show();
                Color middle = Color.Empty;
                // Pumps messages, repaints the viewport and copies the window's client area from
                // the screen until the sampled pixel is red or about ten seconds pass, so
                // thumbnails that appear after several redraws still pass.
                for (int i = 0; i < 100 && middle.ToArgb() != Color.Red.ToArgb(); i++) {
                    Application.DoEvents();
                    Thread.Sleep(100);
                    display.Controls[0].Invalidate();
                    Application.DoEvents();
                    using (Graphics g = Graphics.FromImage(shot)) {
                        Point origin = display.PointToScreen(Point.Empty);
                        // CopyFromScreen reads what is actually on screen, so the window must be
                        // visible and uncovered for the pixel to match.
                        g.CopyFromScreen(origin, Point.Empty, shot.Size);
                    }
                    // The first thumbnail of the first section, below its header.
                    middle = shot.GetPixel(70, 115);
                }
                Assert.Equal(Color.Red.ToArgb(), middle.ToArgb());
            }
        } finally {
            Directory.Delete(root, true);
        }
    }

    [Fact]
    public void TheScrollBarReachesTheBottomOfTheLastFolder() {
        string root = Path.Combine(Path.GetTempPath(), "browser-" + Guid.NewGuid().ToString("N"));
        // Eight folders with one 100-pixel picture each; the assert below checks that the scroll
        // range covers all eight sections.
        for (int i = 0; i < 8; i++) Picture(Directory.CreateDirectory(Path.Combine(root, "f" + i)).FullName, "p.png", 100);
        try {
            using (BriteTra.Display display = new BriteTra.Display(root)) {
                display.Show();
                var viewport = (BriteTra.Visuals.Viewport)display.Controls[0];
                // Ten repaints with message pumping let layout settle before the scroll bar and
                // canvas are read.
                for (int i = 0; i < 10; i++) { viewport.Invalidate(); Application.DoEvents(); Thread.Sleep(50); }
                VScrollBar bar = viewport.Controls.OfType<VScrollBar>().Single();
                // The canvas is whichever child of the viewport is not the scroll bar.
                Control canvas = viewport.Controls.Cast<Control>().Single(c => c != bar);
                Section last = viewport.Index.Sections.Last();
                // The largest value a user can scroll to shows the canvas down to the last folder's end.
                Assert.True(bar.Maximum - bar.LargeChange + 1 + canvas.Height >= last.Context.Location.Y + last.Context.Size.Height);
            }
        } finally {
            Directory.Delete(root, true);
        }
    }

    [Fact]
    public void RegisterWritesTheFolderVerbAndUnregisterRemovesIt() {
        // Main is called by reflection, with /r to register and then /u to unregister.
        var main = typeof(BriteTra.Display).Assembly.EntryPoint;
        main.Invoke(null, new object[] { new[] { "/r" } });
        using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(@"Folder\Shell\BriteTra\command")) {
            // The command key's default value must contain the program assembly's own path.
            Assert.Contains(typeof(BriteTra.Display).Assembly.Location, (string)key.GetValue(null));
        }
        main.Invoke(null, new object[] { new[] { "/u" } });
        // After /u the whole BriteTra verb key is gone, not only its command subkey.
        Assert.Null(Registry.ClassesRoot.OpenSubKey(@"Folder\Shell\BriteTra"));
    }
}
