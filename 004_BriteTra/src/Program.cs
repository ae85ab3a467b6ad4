/*
 * Entry point of the folder browser: it adds itself to the folder context menu, then either
 * handles a register or unregister switch or opens the main window on a folder. Register and
 * Unregister edit the Folder\Shell\BriteTra keys under HKEY_CLASSES_ROOT.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;
using Microsoft.Win32;

namespace BriteTra {
    static class Program {
        private static Guid ClsId = new Guid("bd75eace-166f-4b22-9f02-c386c90cd286");

        [STAThread]
        static void Main(string[] args) {
            // The menu entry is rewritten on every start, before any argument is read, so its
            // command follows wherever this executable now lives. Without the rights to write it
            // (an ordinary user), the browser starts with the entry as it is.
            try {
                Register();
            } catch (UnauthorizedAccessException) {
            } catch (System.Security.SecurityException) {
            }

            string dir = null;

            // The first argument is either a switch or a folder path; a path that is not an
            // existing directory is dropped, and the window opens with no folder.
            if (args.Length > 0) {
                dir = args[0];

                if (dir == "/r") {
                    // Register has already run at start; this second call repeats it, and unlike
                    // that one its exceptions are not caught.
                    Register();
                    return;
                } else if (dir == "/u") {
                    Unregister();
                    return;
                } else if (!Directory.Exists(dir))
                    dir = null;
            }

            Application.EnableVisualStyles();
            Application.Run(new Display(dir));
        }

        private static void Register() {
            // The shell replaces %L with the clicked folder's long path; both parts are quoted so
            // paths with spaces stay single arguments.
            string val = string.Format("\"{0}\" \"%L\"",
                Assembly.GetExecutingAssembly().Location);

            RegistryKey classesKey = Registry.ClassesRoot.CreateSubKey(@"Folder\Shell\");

            RegistryKey key = classesKey.OpenSubKey(@"BriteTra", true);
            if (key == null) key = classesKey.CreateSubKey(@"BriteTra");
            key.Close();
            key = classesKey.OpenSubKey(@"BriteTra\command", true);
            if (key == null) key = classesKey.CreateSubKey(@"BriteTra\command");
            // A null name writes the key's default value, which the shell runs as the menu
            // command.
            key.SetValue(null, val, RegistryValueKind.String);
            key.Close();

            classesKey.Close();

            Console.WriteLine("Registered; look in folder context menus for 'BriteTra'");
        }

        private static void Unregister() {
            RegistryKey classesKey = Registry.ClassesRoot.OpenSubKey(@"Folder\Shell\", true);
            if (classesKey != null) {
                // With false, a missing BriteTra key raises no error, so unregistering twice is
                // harmless.
                classesKey.DeleteSubKeyTree("BriteTra", false);
                classesKey.Close();
            }
            Console.WriteLine("Unregistered");
        }
    }
}
