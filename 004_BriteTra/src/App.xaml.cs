/*
 * Starts the WPF application around one static BusinessLogic, created when App is first used and
 * shared through the BusinessLogic property. OnStartup shows a splash, applies the stored
 * language, loads and initializes the data, then fades the splash out. The static Culture value is
 * read from settings at start, applied by UpdateCulture, and saved again on exit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using BriteTra.ViewModel;
using System.Reflection;
using System.Windows.Controls;
using BriteTra.Properties;
using System.Threading;
using System.Globalization;


namespace BriteTra
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private static BusinessLogic _businessLogic = new BusinessLogic();
        public App()
        {
           
        }

        public static BusinessLogic BusinessLogic
        {
            get
            {
                 return App._businessLogic;
            }
        }

  
        protected override void OnStartup(StartupEventArgs e)
        {
            // Example splash screen, similar to Office 2007 (e.g. Word)
            SplashScreen start = new SplashScreen(Assembly.Load("QuickResources"), "Images/Company.jpg");
            // Passing false keeps the splash open until the explicit Close call that follows the
            // data loading.
            start.Show(false);
            

            // Change Language
            this.GetCulture();

            // Load Datas
            App._businessLogic.Load();
            // Runs after Load. It returns early without updating the solderings when the serial
            // port is not usable.
            App._businessLogic.Initialize();

  
            // fade out the splash screen over 3 seconds
            start.Close(new TimeSpan(0, 0, 3));
            base.OnStartup(e);
        }


        #region Culture

        public static string Culture { get; set; }

        private void GetCulture()
        {
            Culture = string.Empty;
            try
            {
                Culture = Settings.Default.Culture.Trim();
            }
            catch (Exception ex) { }
            // A blank setting, or a failed read that leaves the empty string, falls back to
            // "en-US".
            Culture = string.IsNullOrEmpty(Culture) ? "en-US" : Culture;
            UpdateCulture();
        }

        /// <summary>
        /// This updates the culture and data if it is necessary.
        /// </summary>
        public static void UpdateCulture()
        {
            List<ResourceDictionary> dictionaryList = new List<ResourceDictionary>();
            foreach (ResourceDictionary dictionary in App.Current.Resources.MergedDictionaries)
            {
                dictionaryList.Add(dictionary);
            }

            string requestedCulture = string.Format(@"Resources\StringResource.{0}.xaml", Culture);
            // Needs an exact text match: for example, Culture "de-DE" looks for
            // Resources\StringResource.de-DE.xaml. If no such dictionary is merged, the neutral
            // StringResource.xaml is tried instead.
            ResourceDictionary resourceDictionary = dictionaryList.FirstOrDefault(d => d.Source.OriginalString.Equals(requestedCulture));
            if (resourceDictionary == null)
            {
                requestedCulture = @"Resources\StringResource.xaml";
                resourceDictionary = dictionaryList.FirstOrDefault(d => d.Source.OriginalString.Equals(requestedCulture));
            }

            if (resourceDictionary != null)
            {
                // Removing and re-adding moves the dictionary to the end of the list. WPF searches
                // merged dictionaries from last to first, so this dictionary's strings take
                // precedence.
                App.Current.Resources.MergedDictionaries.Remove(resourceDictionary);
                App.Current.Resources.MergedDictionaries.Add(resourceDictionary);
            }
            // CreateSpecificCulture turns a neutral name such as "fr" into a specific culture for
            // number and date formatting. The UI culture keeps the name exactly as stored.
            CultureInfo cultureInfo = CultureInfo.CreateSpecificCulture(Culture);
            System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo;
            System.Threading.Thread.CurrentThread.CurrentUICulture = new CultureInfo(Culture);

            System.Windows.QuickMessageBoxManager.Unregister();
            // Read after the reorder, so the OK text comes from the newly chosen language.
            System.Windows.QuickMessageBoxManager.OK = App.Current.TryFindResource(@"BtnOK").ToString();
            System.Windows.QuickMessageBoxManager.Register();
        }

        private void SetCulture()
        {
            try
            {
                Settings.Default.Culture = Culture;
                Settings.Default.Save();
            }
            catch (Exception ex) { }
        }
        #endregion


        /// <summary>
        /// Saves Culture so the next start restores the same language.
        /// </summary>
        protected override void OnExit(ExitEventArgs e)
        {
            this.SetCulture();
            // QuickMessageBox need to unregister
            System.Windows.QuickMessageBoxManager.Unregister();
            base.OnExit(e);
        }

        // C# exception handling
        // raised by WPF
        private void App_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
        }

    }
}
