/*
 * Setup window whose button seeds the soldering database. The click runs
 * QuickContextSoldering_Create, which first sets the static connection string and then saves three
 * user accounts, followed by a category of 99 stations and one settings row. Both context types
 * read their connection string from a static property in their constructor, so each
 * ConnectionString helper must run before any context of that type is built. Users and stations
 * are saved through two separate contexts and SaveChanges calls, so a failure in the second leaves
 * the accounts already written.
 */
namespace ZalriVo
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Shapes;
    using System.Reflection;
    using System.Data.Entity;
    using ZalriVo.Soldering;
    using ZalriVo.User;
    using System.IO;
    using QuickLibrary.Utility;
    using ZalriVo.QuickContext;
    using ZalriVo.Total;
    using QuickLibrary;

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        #region Events

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }

        #endregion

        #region QuickContextTempRecord methods

        /// <summary>
        /// Points the temp-record context at a second .mdf in the same QuickDatabase folder,
        /// resolved the same way as for the soldering context.
        /// </summary>
        private void QuickContextTempRecord_ConnectionString()
        {
            string path = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // Climbs three directories from the executable's folder. For
            // C:\S\App\bin\Debug\App.exe, GetDirectoryName gives C:\S\App\bin\Debug, GetParent
            // gives C:\S\App\bin, and the two Parent steps give C:\S, so the file becomes
            // C:\S\QuickDatabase\ZalriVo.QuickTempRecordContext.mdf.
            path = Directory.GetParent(path).Parent.Parent.FullName;

            // The relative part is appended directly after the folder, so it has to begin with a
            // backslash.
            QuickContextTempRecord.ConnectionString
                = string.Format("server=(localdb)\\v11.0;Integrated Security=True;AttachDbFilename={0}{1}",
                    path, @"\QuickDatabase\ZalriVo.QuickTempRecordContext.mdf");
        }
        /// <summary>
        /// Saves one category with id 1 into the temp-record database, with no products in it.
        /// </summary>
        private void QuickContextTempRecord_Create()
        {
            QuickContextTempRecord_ConnectionString();

            Category category;
            category = new Category() { CategoryId = 1, CategoryName = "Soldering" };
            using (var quickContext = new QuickContextTempRecord())
            {
                quickContext.Categories.Add(category);
                quickContext.SaveChanges();
            }
        }

        #endregion

        #region QuickContextSoldering methods

        /// <summary>
        /// Same path logic as the temp-record helper, but pointing at ZalriVo.QuickContext.mdf;
        /// it must run before any QuickContextSoldering is constructed.
        /// </summary>
        private void QuickContextSoldering_ConnectionString()
        {
            string path = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            path = Directory.GetParent(path).Parent.Parent.FullName;

            QuickContextSoldering.ConnectionString
                = string.Format("server=(localdb)\\v11.0;Integrated Security=True;AttachDbFilename={0}{1}",
                    path, @"\QuickDatabase\ZalriVo.QuickContext.mdf");
        }
        /// <summary>
        /// The connection string is set first, then users are saved, then stations, and each step
        /// opens its own context.
        /// </summary>
        private void QuickContextSoldering_Create()
        {
            QuickContextSoldering_ConnectionString();
            QuickContextSoldering_Create_UserLogin();
            QuickContextSoldering_Create_SolderingTs();
        }

        /// <summary>
        /// Builds three accounts that share one default password but each get their own salt from
        /// CreateSalt. The salt is stored in UserSalt next to the EncryptPwd result, so the same
        /// pair can be combined again to check a login. All accounts start logged off, with
        /// LoginOnTime set to the moment of seeding.
        /// </summary>
        private void QuickContextSoldering_Create_UserLogin()
        {
            string salt;
            UserLogin userLoginAdmin, userLoginManager, userLoginOperator;

            salt = QuickEncryptPassWord.CreateSalt();
            userLoginAdmin = new UserLogin
                {
                    UserLoginId = 1,
                    UserName = "Admin",
                    UserNumber = 0,
                    UserSalt = salt,
                    UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt),
                    UserLoginState = ZalriVo.User.UserLoginStateLevel.UserLoginOff,
                    UserAuthority = ZalriVo.User.UserAuthorityLevel.UserAuthoritySuperAdministrator,
                    LoginOnTime = DateTime.Now,
                };
            salt = QuickEncryptPassWord.CreateSalt();
            userLoginManager = new UserLogin
            {
                UserLoginId = 2,
                UserName = "Manager",
                UserNumber = 111111,
                UserSalt = salt,
                UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt),
                UserLoginState = ZalriVo.User.UserLoginStateLevel.UserLoginOff,
                UserAuthority = ZalriVo.User.UserAuthorityLevel.UserAuthorityNormalAdministrator,
                LoginOnTime = DateTime.Now,
            };
            salt = QuickEncryptPassWord.CreateSalt();
            userLoginOperator = new UserLogin
            {
                UserLoginId = 3,
                UserName = "Operator",
                UserNumber = 222222,
                UserSalt = salt,
                UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt),
                UserLoginState = ZalriVo.User.UserLoginStateLevel.UserLoginOff,
                UserAuthority = ZalriVo.User.UserAuthorityLevel.UserAuthorityStaff,
                LoginOnTime = DateTime.Now,
            };

            // A single SaveChanges writes all three accounts, so they are saved together or not at
            // all.
            using (var quickContext = new QuickContextSoldering())
            {
                quickContext.UserLogins.Add(userLoginAdmin);
                quickContext.UserLogins.Add(userLoginManager);
                quickContext.UserLogins.Add(userLoginOperator);
                quickContext.SaveChanges();
            }
        }

        /// <summary>
        /// Builds the category, 99 stations and one TotalSolderingSetting in memory and saves them
        /// in one context. The range literals repeat the values of TSUnknown_TemperatureRange and
        /// TS_AlarmTemperatureRange, so changing those enums does not change the seeded rows.
        /// </summary>
        private void QuickContextSoldering_Create_SolderingTs()
        {
            Category category;
            category = new Category() { CategoryId = 1, CategoryName = "Soldering" };

            // The settings row is tied to the category by its id and named with
            // TS_Type.TSUnknown.ToString(), which is the text TSUnknown. Its hibernate unit is
            // Second, while the stations below use Minute.
            TotalSolderingSetting totalSolderingSetting = new TotalSolderingSetting(
                totalSolderingSettingId: 1,
                categoryId: category.CategoryId,
                productName: TS_Type.TSUnknown.ToString())
                {
                    ProductNumber = 1,
                    IsFahrenheit = false,
                    SettingTemperature = 200,
                    TechTemperature = 200,
                    Password = 0,
                    UpAlarmTemperature = 20,
                    DownAlarmTemperature = 20,
                    CH1Temperature = 210, CH2Temperature = 220, CH3Temperature = 230,
                    TemperatureMinCentigrade = 200, TemperatureMaxCentigrade = 420, TemperatureMinFahrenheit = 392, TemperatureMaxFahrenheit = 788,
                    AlarmTemperatureMinCentigrade = 2, AlarmTemperatureMaxCentigrade = 99, AlarmTemperatureMinFahrenheit = 4, AlarmTemperatureMaxFahrenheit = 198,
                    AutoHibernateTimeUnit = TimeUnitLevel.Second,
                    HibernateTime = 5,
                    ShutdownTime = 240,
                    IsShowPowerStatusCheck = false,
                    IsShowAutoshutdownEnableCheck = false,
                    IsShowAutoshutdownTimeCheck = false,
                    IsShowHibernateEnableCheck = false,
                    IsShowHibernateStatusCheck = false,
                    IsShowHibernateTimeCheck = false,
                    IsShowESDCheck = false,
                    IsShowSettingTemperatueCheck = true,
                    IsShowTechTemperatueCheck = true,
                    IsShowCH1TemperatueCheck = true,
                    IsShowCH2TemperatueCheck = true,
                    IsShowCH3TemperatueCheck = true,
                    IsShowUpAlarmTemperatueCheck = true,
                    IsShowDownAlarmTemperatueCheck = true,
                };

            #region SolderingWorkStatusDetail
            SolderingWorkStatusDetail solderingWorkStatusDetail;
            // A byte counter from 1 to 99 inclusive gives 99 stations. The same value becomes the
            // detail id, ProductId and SlaveAddress, so station 7 gets slave address 7 and the
            // description Line1: 7.
            for (byte i = 1; i < 100; i++)
            {
                // A new detail object is made on each pass, so no two stations share one.
                solderingWorkStatusDetail = new SolderingWorkStatusDetail
                {
                    SolderingWorkStatusDetailId = i,
                    HandleTypeError = false,
                    HandleInsertError = false,
                    EsdAlarmError = true,
                    SensorOpenCircuitError = false,
                    SensorShortCircuitError = false,
                    HeaterOpenCircuitError = false,
                    HeaterShortCircuitError = false,
                    IsTempHigherError = false,
                    IsTempLowerError = false,
                    IsTempHotProtectError = false,
                    HasError = false,
                };
            #endregion

                // HasError is copied from the detail's getter, so every seeded station gets true,
                // as its EsdAlarmError is true.
                SolderingTs soldering = new SolderingTs
                {
                    ProductId = i,
                    ProductName = TS_Type.TSUnknown.ToString(),
                    ProductNumber = 0,
                    CategoryId = category.CategoryId,
                    CategoryName = category.CategoryName,
                    Description = string.Format("Line1: {0}", i),
                    SerialNumber = null,
                    HasSerialNumber = false,
                    SlaveAddress = i,
                    IsInUse = false,
                    IsConnectStatus = false,
                    ConnectLostCount = 0,
                    HasError = solderingWorkStatusDetail.HasError,
                    PowerOn = false,
                    NotHibernate = true,
                    SolderingWorkStatusDetail = solderingWorkStatusDetail,
                    CurrentTemperature = 0,
                    SettingTemperature = 200,
                    Password = 0,
                    UpAlarmTemperature = 20,
                    DownAlarmTemperature = 20,
                    AutoHibernateTimeUnit = TimeUnitLevel.Minute,
                    HibernateTime = 5,
                    ShutdownTime = 240,
                    TechTemperature = 200,
                    TempCalibration = 200,
                    TempCalibrationStatus = 0,
                    IsAlarmTechTemp = false,
                    IsReceivingWriting = false,
                    TemperatureMinCentigrade = 200, TemperatureMaxCentigrade = 420, TemperatureMinFahrenheit = 392, TemperatureMaxFahrenheit = 788,
                    AlarmTemperatureMinCentigrade = 2, AlarmTemperatureMaxCentigrade = 99, AlarmTemperatureMinFahrenheit = 4, AlarmTemperatureMaxFahrenheit = 198,
                    ForceShutdown = false,
                    UpAlarmTempEnable = true,
                    DownAlarmTempEnable = true,
                    IsFahrenheit = false,
                    ESDCheckEnable = true,
                    AutoShutdownEnable = true,
                    HibernateEnable = true,
                    BuzzOn = true,
                    ChannelUnit = ChannelUnitLevel.CH0,
                    CH1Temperature = 200, CH2Temperature = 200, CH3Temperature = 200,
                    Type = TS_Type.TSUnknown,
                };
                // Stations reach the database only through this collection: adding the category to
                // the context below adds every station and its detail with it.
                category.Products.Add(soldering);
            }
            // One SaveChanges writes the category, its 99 stations with their details, and the
            // settings row.
            using (var quickContext = new QuickContextSoldering())
            {
                quickContext.Categories.Add(category);
                quickContext.TotalSolderingSettings.Add(totalSolderingSetting);
                quickContext.SaveChanges();
            }
        }

        #endregion

        #region Button handlers

        /// <summary>
        /// Runs the whole seeding on the UI thread, so the window does not respond until the saves
        /// return, and any exception propagates out of the handler.
        /// </summary>
        private void ButtonQuickContextCreateSolderingTs_Click(object sender, RoutedEventArgs e)
        {
            QuickContextSoldering_Create();
        }

        #endregion
    }
}
