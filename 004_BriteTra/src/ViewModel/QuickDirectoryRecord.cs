/*
 * Wraps a DirectoryInfo as a tree node for binding. Files and Directories query the file system on
 * every read, and each child directory is wrapped in a new record. IsExpanded is the only state
 * kept, and it raises PropertyChanged only when its value actually changes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;

namespace BriteTra.ViewModel
{
    public class QuickDirectoryRecord : INotifyPropertyChanged
    {
        public DirectoryInfo Info { get; set; }
        public IEnumerable<FileInfo> Files{ get{ return Info.GetFiles();} }
        public IEnumerable<QuickDirectoryRecord> Directories
        {
            // Select is lazy, so each enumeration wraps the subdirectories again in fresh records
            // whose IsExpanded starts false.
            get{return Info.GetDirectories().Select((info =>new QuickDirectoryRecord(){Info = info}));}
        }
        private bool _isExpanded;
        public bool IsExpanded
        {
            get{ return _isExpanded;}
            set
            {
                if (value != _isExpanded)
                {
                    _isExpanded = value;
                    NotifyPropertyChanged("IsExpanded");
                }
            }
        }
        #region INotifyPropertyChanged 成员

        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged(string info)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        #endregion
    }
}
