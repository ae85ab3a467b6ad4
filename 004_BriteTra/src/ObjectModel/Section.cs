/*
 * Keeps an in-memory list of the picture files (png, gif, jpg, bmp) that sit directly inside one
 * directory, and keeps that list current with a FileSystemWatcher. Rename builds the list and the
 * watcher. The watcher handlers then add, remove, resize or rename entries, and each time they set
 * the dirty flag and raise Changed. Entries are held twice: in a dictionary keyed by bare file
 * name, for lookups from watcher events, and in a list that keeps display order. Both collections
 * and the running size total must change together.
 */
using System;
using System.Collections.Generic;
using System.IO;

using BriteTra.Visuals;

namespace BriteTra.ObjectModel {
    public class Section: IViewportItem {
        private Index _index;

        private FileSystemWatcher _watcher;
        private DirectoryInfo _info;

        /// <summary>
        /// Extensions are lowercased before this lookup, so "Photo.JPG" is included.
        /// </summary>
        private static List<string> _supportedExtensions = SetupSupportedExtensions();

        /// <summary>
        /// Keyed by file name without its directory, which matches FileSystemEventArgs.Name because
        /// the watcher does not include subdirectories.
        /// </summary>
        private Dictionary<string, SectionEntry> _entries = new Dictionary<string, SectionEntry>();
        private List<SectionEntry> _entryList = new List<SectionEntry>();

        /// <summary>
        /// Running sum of entry sizes; every add, remove or change adjusts it instead of
        /// recomputing it.
        /// </summary>
        private int _totalSize;

        private bool _dirty = true;
        private ViewportContext _context;

        internal Section(Index index, string path) {
            _index = index;
            _info = new DirectoryInfo(path);

            // Rename does the first scan and starts the watcher, so a new section is already
            // populated.
            this.Rename(path);
        }

        public event EventHandler Changed;

        internal Index Index {
            get { return _index; }
        }
        
        public string Name {
            get { return _info.Name; }
        }
        public string FullPath {
            get { return _info.FullName; }
        }
        public DateTime Timestamp {
            get { return _info.CreationTime; }
        }
        public DirectoryInfo Info {
            get { return _info; }
        }
        public int FileCount {
            get { return _entries.Count; }
        }
        public int TotalSize {
            get { return _totalSize; }
        }

        /// <summary>
        /// A read-only wrapper over the live list, so callers see later watcher changes but cannot
        /// add or remove entries.
        /// </summary>
        public IList<SectionEntry> Entries {
            get { return _entryList.AsReadOnly(); }
        }

        public ViewportContext Context {
            get { return _context; }
            set { _context = value; }
        }

        /// <summary>
        /// Set by every change below and cleared by SectionRenderer.Layout once positions are
        /// recomputed.
        /// </summary>
        public bool IsDirty {
            get { return _dirty; }
            set { _dirty = value; }
        }

        internal void Rename(string newPath) {
            // The old watcher is stopped first so it raises no events into the collections while
            // they are cleared and refilled.
            if (_watcher != null) {
                _watcher.EnableRaisingEvents = false;
                _watcher.Dispose();
            }
            _info = new DirectoryInfo(newPath);

            _entries.Clear();
            _entryList.Clear();
            _totalSize = 0;

            foreach (string file in Directory.GetFiles(newPath)) {
                string ext = Path.GetExtension(file).ToLowerInvariant();
                if (!_supportedExtensions.Contains(ext)) continue;

                SectionEntry entry = new SectionEntry(this, file);
                entry.Changed += new EventHandler(EntryChanged);
                _entries.Add(Path.GetFileName(file), entry);
                _entryList.Add(entry);
                _totalSize += entry.Size;
            }

            _dirty = true;
            if (Changed != null) Changed(this, EventArgs.Empty);

            _watcher = new FileSystemWatcher(newPath);
            _watcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite;
            _watcher.IncludeSubdirectories = false;
            // When the index supplies a synchronizing object, events are delivered through it, so
            // the handlers run on that object's thread instead of a thread-pool thread.
            _watcher.SynchronizingObject = _index.SynchronizingObject;
            _watcher.Changed += new FileSystemEventHandler(WatcherChanged);
            _watcher.Created += new FileSystemEventHandler(WatcherCreated);
            _watcher.Deleted += new FileSystemEventHandler(WatcherDeleted);
            _watcher.Renamed += new RenamedEventHandler(WatcherRenamed);
            _watcher.EnableRaisingEvents = true;

        }

        private void WatcherChanged(object sender, FileSystemEventArgs e) {
            if (!_entries.ContainsKey(e.Name)) return;

            SectionEntry entry = _entries[e.Name];
            // The old size is subtracted before refreshing: a total of 300 with an entry going
            // from 100 to 150 becomes 300 - 100 + 150 = 350.
            _totalSize -= entry.Size;
            entry.UpdateInfo();
            _totalSize += entry.Size;
            _dirty = true;

            if (Changed != null) Changed(this, EventArgs.Empty);
        }

        private void WatcherCreated(object sender, FileSystemEventArgs e) {
            string ext = Path.GetExtension(e.Name).ToLowerInvariant();
            if (!_supportedExtensions.Contains(ext)) return;

            SectionEntry entry = new SectionEntry(this, e.FullPath);
            entry.Changed += new EventHandler(EntryChanged);
            _entries.Add(e.Name, entry);
            _entryList.Add(entry);
            _totalSize += entry.Size;
            _dirty = true;

            if (Changed != null) Changed(this, EventArgs.Empty);
        }

        private void WatcherDeleted(object sender, FileSystemEventArgs e) {
            if (!_entries.ContainsKey(e.Name)) return;

            SectionEntry entry = _entries[e.Name];
            _entries.Remove(e.Name);
            _entryList.Remove(entry);
            _totalSize -= entry.Size;
            _dirty = true;

            if (Changed != null) Changed(this, EventArgs.Empty);
        }

        private void WatcherRenamed(object sender, RenamedEventArgs e) {
            // A file renamed from an untracked name, such as an editor's temporary file saved
            // under a picture's name, counts as created.
            if (!_entries.ContainsKey(e.OldName)) {
                WatcherCreated(sender, e);
                return;
            }

            SectionEntry entry = _entries[e.OldName];
            _entries.Remove(e.OldName);
            // The same entry object moves to its new key; its list position, and so its display
            // order, stays unchanged.
            _entries.Add(e.Name, entry);
            entry.Rename(e.FullPath);
            _dirty = true;

            if (Changed != null) Changed(this, EventArgs.Empty);
        }

        private static List<string> SetupSupportedExtensions() {
            List<string> supportedExtensions = new List<string>();
            supportedExtensions.Add(".png");
            supportedExtensions.Add(".gif");
            supportedExtensions.Add(".jpg");
            supportedExtensions.Add(".bmp");
            return supportedExtensions;
        }

        /// <summary>
        /// Forwards a change reported by one entry as a change of the whole section.
        /// </summary>
        private void EntryChanged(object sender, EventArgs e) {
            _dirty = true;
            if (Changed!=null)
                Changed(this, EventArgs.Empty);
        }
    }
}
