/*
 * SetSize restores a window's last saved width and height, and SaveSize stores them. The key is
 * built from the window's type name, so all windows of one class share one stored size.
 */
using System.Windows;

namespace QuickLibrary.RegistryKey
{
    /// <summary>
    /// Keeps a window's size in the current user's registry, one key per window class.
    /// </summary>
    public static class QuickWindowPositionHelper
    {
        private static string KeyName(Window window)
        {
            return @"Software\QuickLibrary\" + window.GetType().FullName;
        }

        public static void SetSize(Window window)
        {
            using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyName(window)))
            {
                if (key == null)
                    return;
                // A missing value falls back to the window's current size; no key at all leaves
                // the window untouched.
                window.Width = System.Convert.ToDouble(key.GetValue("Width", window.Width));
                window.Height = System.Convert.ToDouble(key.GetValue("Height", window.Height));
            }
        }

        public static void SaveSize(Window window)
        {
            // A maximized or minimized window is not saved, so only a normal size replaces the
            // stored one.
            if (window.WindowState != WindowState.Normal)
                return;
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(KeyName(window)))
            {
                key.SetValue("Width", window.ActualWidth.ToString(System.Globalization.CultureInfo.InvariantCulture));
                key.SetValue("Height", window.ActualHeight.ToString(System.Globalization.CultureInfo.InvariantCulture));
            }
        }
    }
}
