using System;
using System.IO;

using BriteTra.Visuals;

namespace BriteTra.ObjectModel {
    /// <summary>
    /// One picture file of a section. Size is the file's length in bytes as last read.
    /// </summary>
    public class SectionEntry : IViewportItem {
        private Section _section;
        private FileInfo _info;
        private ViewportContext _context;
        private bool _dirty = true;

        public SectionEntry(Section section, string path) {
            _section = section;
            _info = new FileInfo(path);
        }

        public event EventHandler Changed;

        public string FullPath {
            get { return _info.FullName; }
        }

        public int Size {
            get { return _info.Exists ? (int)_info.Length : 0; }
        }

        public ViewportContext Context {
            get { return _context; }
            set { _context = value; }
        }

        public bool IsDirty {
            get { return _dirty; }
            set { _dirty = value; }
        }

        /// <summary>
        /// Reads the file's length again, after the file has changed.
        /// </summary>
        public void UpdateInfo() {
            _info.Refresh();
            OnChanged();
        }

        public void Rename(string newPath) {
            _info = new FileInfo(newPath);
            OnChanged();
        }

        private void OnChanged() {
            _dirty = true;
            if (Changed != null) Changed(this, EventArgs.Empty);
        }
    }
}
