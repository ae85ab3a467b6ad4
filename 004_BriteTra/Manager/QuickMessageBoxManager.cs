/*
 * STAND-IN for the message-box caption library that the manager's windows import; not part of the
 * product. It keeps the OK caption and the registered state only and installs no window hook, so
 * WPF message boxes keep the system caption.
 */
namespace System.Windows
{
    /// <summary>
    /// Holds the caption that the program's message boxes show on their OK button, in the
    /// language App.UpdateCulture chose. Register and Unregister bracket the time the caption is
    /// in force; WPF's MessageBox keeps its system caption, so no window hook is installed.
    /// </summary>
    public static class QuickMessageBoxManager
    {
        public static string OK = "OK";

        public static bool IsRegistered { get; private set; }

        public static void Register()
        {
            IsRegistered = true;
        }

        public static void Unregister()
        {
            IsRegistered = false;
        }
    }
}

// The windows import this namespace beside the class above.
namespace QuickMessageBoxManager
{
}
