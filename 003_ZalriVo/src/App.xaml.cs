namespace ZalriVo
{
    using System.Windows;
    using System.Data.Entity;
    using ZalriVo.Soldering;
    using ZalriVo.User;
    using QuickLibrary;
    using QuickLibrary.Utility;
    using ZalriVo.QuickContext;
    using ZalriVo.Total;

    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {

    }
}
