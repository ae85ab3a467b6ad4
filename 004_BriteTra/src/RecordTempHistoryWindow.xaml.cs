/*
 * Shows the temperature record directory as a tree and lets the user delete folders from it. The
 * tree has one expanded root, built from the CurrentDirectory of the shared QuickTempRecords. The
 * data grid keeps only the Name, Length and LastWriteTime columns, each with a localized header. A
 * right click first focuses the tree item under the mouse, which in WPF also selects it, so the
 * context menu's delete acts on that item. After the user confirms, the folder is cleared or
 * removed and the tree is rebuilt.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.IO;

namespace BriteTra
{
    public partial class RecordTempHistoryWindow : Window
    {
        private ViewModel.QuickTempRecords _quickTempRecords;

        public RecordTempHistoryWindow(ViewModel.QuickTempRecords quickTempRecords)
        {
            _quickTempRecords = quickTempRecords;
            InitializeComponent();
            BuildTree();
            this.DataGridFilesInfo.AutoGeneratingColumn += DataGridFilesInfoColumn_AutoGeneratingColumn;
        }

        private void BuildTree()
        {
            // Rebuilding replaces the whole source with a fresh root, which is how the tree comes
            // to show a deletion.
            ViewModel.QuickDirectoryRecord directoryRepository = new ViewModel.QuickDirectoryRecord();
            directoryRepository.Info = new DirectoryInfo(_quickTempRecords.CurrentDirectory);
            directoryRepository.IsExpanded = true;
            ObservableCollection<ViewModel.QuickDirectoryRecord> observableCollection = new ObservableCollection<ViewModel.QuickDirectoryRecord>();
            observableCollection.Add(directoryRepository);

            TreeViewDirectory.ItemsSource = observableCollection;
        }

        private void DataGridFilesInfoColumn_AutoGeneratingColumn(object sender, DataGridAutoGeneratingColumnEventArgs e)
        {
            //设置或修改你的列，设置中英文列名，如果为arr中没有的则取消列生成
            List<string> arr = new List<string>() { "Name", "Length", "LastWriteTime" };
            if (!arr.Contains(e.PropertyName))
            {
                e.Cancel = true;
                return;
            }

            if (e.PropertyName == "Name")
            {
                // TryFindResource returns null for a missing key, which leaves the header empty
                // instead of throwing.
                e.Column.Header = Application.Current.TryFindResource("RtswFileName");
                e.Column.MinWidth = 100;
            }
            if (e.PropertyName == "Length")
            {
                e.Column.Header = Application.Current.TryFindResource("RtswLength");
                e.Column.MinWidth = 100;
            }
            if (e.PropertyName == "LastWriteTime")
            {
                e.Column.Header = Application.Current.TryFindResource("RtswLastWriteTime");
                e.Column.MinWidth = 100;
            }
        }

        private void ButtonQuit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        //右击并换下次时重新选择
        private void TreeViewItem_PreviewMouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            TreeViewItem item = VisualUpwardSearch<TreeViewItem>(e.OriginalSource as DependencyObject) as TreeViewItem;

            // The result is null when the click was not inside a tree item, and the event then
            // goes on as usual.
            if (item != null)
            {
                item.Focus();
                e.Handled = true;
            }
        }

        static DependencyObject VisualUpwardSearch<T>(DependencyObject source)
        {
            // Matches the exact type only, not a subclass, and walks up the visual parents to the
            // root, where GetParent gives null.
            while (source != null && source.GetType() != typeof(T))
                source = System.Windows.Media.VisualTreeHelper.GetParent(source);

            return source;
        }

        private void MenuItemDeleteSubDirectory_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.QuickDirectoryRecord selectedItem = (ViewModel.QuickDirectoryRecord)this.TreeViewDirectory.SelectedItem;
            DirectoryInfo directoryInfo = selectedItem.Info;
            object deleteText = Application.Current.TryFindResource("RtswMsgDelete");
            object subDirFileText = Application.Current.TryFindResource("RtswMsgSubDirFile");
            string content = string.Format("{0}{1}{2}", deleteText, directoryInfo.Name, subDirFileText);
            string title = Application.Current.TryFindResource("RtswMsgDeleteDirectory").ToString();
            MessageBoxResult result = MessageBox.Show(content, title, MessageBoxButton.YesNo);
            if (result == MessageBoxResult.Yes)
            {
                // A folder named HistoryTemp keeps its place and loses only its contents; any
                // other selected folder is removed along with everything in it.
                if (directoryInfo.Name == "HistoryTemp")
                {
                    DeleteSubFolders(directoryInfo.FullName);
                }
                else
                {
                    DeleteFolders(directoryInfo.FullName);
                }
                //重新更新界面
                this.BuildTree();
            }
        }

        /// <summary>
        /// Empties the folder without removing it: each subfolder is deleted recursively, and each
        /// file at the top level is deleted.
        /// </summary>
        private void DeleteSubFolders(string folder)
        {
            if (Directory.GetDirectories(folder).Length > 0)
            {
                foreach (string d in Directory.GetDirectories(folder))
                {
                    Directory.Delete(d, true);
                }
            }
            if (Directory.GetFiles(folder).Length > 0)
            {
                foreach (string d in Directory.GetFiles(folder))
                {
                    System.IO.File.Delete(d);
                }
            }
        }

        public void DeleteFolders(string folder)
        {
            // A path that does not exist is skipped without any error.
            if (Directory.Exists(folder))
            {
                // Works depth first: files are deleted and subfolders recurse, so the folder is
                // empty by the time the non-recursive Directory.Delete below runs.
                foreach (string c in Directory.GetFileSystemEntries(folder))
                {
                    if (File.Exists(c))
                    {
                        File.Delete(c);
                    }
                    else
                    {
                        DeleteFolders(c);
                    }
                }
                Directory.Delete(folder);
            }
        }

    }
}
