/*
 * Builds a live list of sections from the immediate subdirectories of one or more watched folders
 * and keeps it current from file system events. AddWatch scans a folder once, then hands updates
 * to a FileSystemWatcher whose create, delete, rename and change handlers edit the shared
 * name-keyed dictionary and the ordered section list together. Every change, including ones raised
 * by a section itself, sets the dirty flag the viewport reads and raises Changed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using BriteTra.ObjectModel;
using IO = System.IO;

namespace BriteTra.ObjectModel {
    public class Index : Visuals.IViewportItem {
        private Visuals.ViewportContext _context;
        /// <summary>
        /// Keyed by the path exactly as passed to AddWatch, so the same folder given in another
        /// spelling is watched twice.
        /// </summary>
        private Dictionary<String, IO.FileSystemWatcher> _watchers = new Dictionary<string, IO.FileSystemWatcher>();
        /// <summary>
        /// Keyed by bare directory name, which matches FileSystemEventArgs.Name because watchers
        /// are not recursive; Dictionary.Add throws if two watched folders hold subfolders with the
        /// same name.
        /// </summary>
        private Dictionary<String, Section> _sections = new Dictionary<string, Section>();
        /// <summary>
        /// Holds the same sections as _sections in the order they were added, which a dictionary
        /// does not keep.
        /// </summary>
        private List<Section> _sectionList = new List<Section>();
        /// <summary>
        /// Starts true so the viewport draws the index at least once.
        /// </summary>
        private bool _dirty = true;


        /// <summary>
        /// Called when for example a section changes.
        /// </summary>
        public event EventHandler Changed;


        /// <summary>
        /// When set, the watchers of the index and its sections raise their events on this
        /// object's thread.
        /// </summary>
        public System.ComponentModel.ISynchronizeInvoke SynchronizingObject { get; set; }

        public IList<String> WatchedPaths {
            // Returns a copy of the keys, so later watches do not show up in a list already handed
            // out.
            get { return (new List<String>(_watchers.Keys)).AsReadOnly(); }
        }

        public IList<Section> Sections {
            // A read-only wrapper over the live list, so callers see sections added or removed
            // afterwards.
            get { return _sectionList.AsReadOnly(); }
        }

        #region IViewportItem Members

        public Visuals.ViewportContext Context {
            get { return _context; }
            set { _context = value; }
        }

        public bool IsDirty {
            get { return _dirty; }
            set { _dirty = value; }
        }
        #endregion

        public void AddWatch(String path) {
            if (_watchers.ContainsKey(path))
                return;

            // Only directories with at least one file become sections here.
            foreach (String dir in IO.Directory.GetDirectories(path)) {
                Section s = new Section(this, dir);
                if(s.FileCount != 0) { //Ignore empty directories.
                    s.Changed += new EventHandler(SectionChanged);
                    _sections.Add(IO.Path.GetFileName(dir), s);
                    _sectionList.Add(s);
                }
            }
            

            IO.FileSystemWatcher watcher = new IO.FileSystemWatcher(path);
            watcher.NotifyFilter = IO.NotifyFilters.DirectoryName |
                                   IO.NotifyFilters.Size |
                                   IO.NotifyFilters.LastWrite;
            watcher.IncludeSubdirectories = false;
            // The value is read once here, so setting SynchronizingObject after AddWatch does not
            // affect this watcher.
            watcher.SynchronizingObject = SynchronizingObject;

            watcher.Changed += new IO.FileSystemEventHandler(WatcherChanged);
            watcher.Created += new IO.FileSystemEventHandler(WatcherCreated);
            watcher.Deleted += new IO.FileSystemEventHandler(WatcherDeleted);
            watcher.Renamed += new IO.RenamedEventHandler(WatcherRenamed);

            watcher.EnableRaisingEvents = true;
            _watchers.Add(path, watcher);
            _dirty = true;
            if (this.Changed != null)
                this.Changed(this, EventArgs.Empty);
        }

        private void WatcherChanged(object sender, IO.FileSystemEventArgs e) {
            // Events for names that are not sections, such as files in the watched folder or
            // skipped empty directories, are ignored.
            if (_sections.ContainsKey(e.Name)) {
                //Section was already present, but it's contents changed.
                Section s = _sections[e.Name];

                _dirty = true;
                if (this.Changed != null)
                    this.Changed(this, EventArgs.Empty);
            }
        }

        private void WatcherCreated(object sender, IO.FileSystemEventArgs e) {
            // Unlike AddWatch, a new entry is added without checking its file count.
            Section s= new Section(this, e.FullPath);
            s.Changed += new EventHandler(SectionChanged);
            _sections.Add(e.Name, s);
            _sectionList.Add(s);

            _dirty = true;
            if (this.Changed != null)
                this.Changed(this, EventArgs.Empty);
        }

        private void WatcherDeleted(object sender, IO.FileSystemEventArgs e) {
            if (_sections.ContainsKey(e.Name)) {
                //Section already present.
                Section s = _sections[e.Name];
                _sections.Remove(e.Name);
                _sectionList.Remove(s);

                _dirty = true;
                if (this.Changed != null)
                    this.Changed(this, EventArgs.Empty);
            }
        }

        private void WatcherRenamed(object sender, IO.RenamedEventArgs e) {
            if (_sections.ContainsKey(e.OldName)) {
                //Section already present.
                Section s = _sections[e.OldName];
                _sections.Remove(e.OldName);
                // Only the dictionary key changes; the object stays at its place in _sectionList,
                // so display order is kept.
                _sections.Add(e.Name, s);
                s.Rename(e.FullPath);

                _dirty = true;
                if (this.Changed != null)
                    this.Changed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Passes a section's own change up as a change of the whole index.
        /// </summary>
        private void SectionChanged(object sender, EventArgs e) {
            _dirty = true;
            if (this.Changed != null)
                this.Changed(this, EventArgs.Empty);
        }
    }
}
