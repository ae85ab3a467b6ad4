/*
 * Fills the about window's two text blocks from the running assembly's name and version, after
 * InitializeComponent has created them.
 */
using System.Reflection;
using System.Windows;

namespace BriteTra
{
    /// <summary>
    /// Shows the program's name and version.
    /// </summary>
    public partial class AboutWindow : Window
    {
        public AboutWindow()
        {
            InitializeComponent();
            AssemblyName name = Assembly.GetExecutingAssembly().GetName();
            TextBlockProduct.Text = name.Name;
            TextBlockVersion.Text = name.Version.ToString();
        }
    }
}
