using System;
using System.Drawing;
using System.Windows.Forms;

namespace BriteTra {
    /// <summary>
    /// The browser window: a viewport filling it, showing the sections of the folder it was
    /// started with. Without a folder it says so and closes.
    /// </summary>
    public class Display : Form {
        private Visuals.Viewport _viewport;
        private ObjectModel.Index _index;

        public Display(string dir) {
            Text = dir ?? "BriteTra";
            ClientSize = new Size(800, 600);
            _viewport = new Visuals.Viewport();
            _viewport.Dock = DockStyle.Fill;
            _viewport.ThumbnailSize = 128;
            Controls.Add(_viewport);

            _index = new ObjectModel.Index();
            // Folder changes are reported on this window's thread, where the viewport draws.
            _index.SynchronizingObject = this;
            if (dir != null)
                _index.AddWatch(dir);
            _viewport.Index = _index;
        }

        protected override void OnLoad(EventArgs e) {
            base.OnLoad(e);
            if (_index.WatchedPaths.Count == 0) {
                MessageBox.Show("Start BriteTra with a folder that exists.", "BriteTra");
                Close();
            }
        }
    }
}
