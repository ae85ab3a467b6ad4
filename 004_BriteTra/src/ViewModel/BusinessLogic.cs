/*
 * Owns the application's data components, all built in the constructor from one QuickModel and
 * then driven in two steps. Load reads settings and database contents. Initialize opens the serial
 * port and, if it is usable, refreshes the connected solderings and writes them back. The
 * constructor also points the soldering database context at an .mdf file next to the executable.
 * Components share state by reference: QuickSolderings is given the serial port's Port, and
 * QuickTempRecords is given the QuickSolderings instance.
 */
using System;
using System.Linq;
using System.IO;
using System.Reflection;
using ZalriVo;
using System.Windows;
using System.ServiceModel;

namespace BriteTra.ViewModel
{
    public class BusinessLogic
    {

        //Fields
        private QuickStore.Model.QuickModel _quickModel;

        private QuickSerialPort _quickSerialPort;
        private QuickUsers _quickUser;
        private QuickAllSolderingsSetting _quickAllSolderingsSetting;
        private QuickSolderings _quickSolderings;
        private QuickRunWindowSetting _quickRunWindowSetting;
        private QuickTempRecords _quickTempRecords;

        //Constructor
        public BusinessLogic()
        {
            //Use QuickModel to retrieve all information 
            this._quickModel = new QuickStore.Model.QuickModel();

            //then initialize all instances from databases by quickModel!!!!
      
            this._quickSerialPort = new QuickSerialPort(this._quickModel.QuickGlobalSettingSerialPort);
            this._quickUser = new QuickUsers(this._quickModel.QuickDbUsers, this._quickModel.QuickGlobalSettingUser);
            // Receives the Port as it is at construction time; replacing QuickSerialPort later
            // does not change what QuickSolderings uses.
            this._quickSolderings = new QuickSolderings(this._quickModel.QuickDbSolderings, this._quickSerialPort.Port);
            this._quickAllSolderingsSetting = new QuickAllSolderingsSetting(this._quickModel.QuickDbAllSolderingsSetting);
            this._quickRunWindowSetting = new QuickRunWindowSetting(this._quickModel.QuickGlobalSettingRunWindow);
            this._quickTempRecords = new QuickTempRecords(this._quickSolderings,
                                                          this._quickModel.QuickGlobalSettingRecordTemp);

            //initilize data base context
            QuickContext_Initialize();
        }

        public void Load()
        {
            this._quickSerialPort.LoadFromSetting();

            //load from databases
            this._quickSolderings.Load();
            this._quickUser.Load();
            this._quickAllSolderingsSetting.Load();
            this._quickRunWindowSetting.Load();

            this._quickTempRecords.Load();
        }

        public void Initialize()
        {
            this._quickSerialPort.CheckOpen();

            // When the port is not OK, the status, serial-number and byte updates and the save
            // below are all skipped, leaving the loaded database values unchanged.
            if(this._quickSerialPort.IsPortOK == false)
                return;

            // Connection status is refreshed before the serial-number and byte updates, whose
            // names tie them to connected solderings. A single save then stores all solderings.
            this._quickSolderings.Update_IsConnectStatus_SolderingsInUse();
            this._quickSolderings.Update_SerialNumber_SolderingsConnected();
            this._quickSolderings.Update_AllBytes_SolderingsConnected();

            this._quickSolderings.SaveToDb_All();
        }

       

        /// <summary>
        /// Points the shared context at the .mdf beside the executable. This must run before any context is opened.
        /// </summary>
        private void QuickContext_Initialize()
        {
            // GetDirectoryName returns the folder without a trailing separator, which is why the
            // file name below begins with a backslash.
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            //update base context connection string
            ZalriVo.QuickContext.QuickContextSoldering.ConnectionString = string.Format(@"server=(localdb)\v11.0;Integrated Security=True;AttachDbFilename={0}{1}",
                                                                                     path, @"\ZalriVo.QuickContext.mdf");
        }

        //Properties
        public QuickStore.Model.QuickModel QuickModel{get{return this._quickModel;}}

        public QuickSerialPort QuickSerialPort
        {
            get { return this._quickSerialPort; }
            // The setter replaces only this reference; components built in the constructor keep
            // what they were given.
            set { this._quickSerialPort = value; }
        }

        public QuickUsers QuickUser
        {
            get { return this._quickUser; }
        }

        public QuickAllSolderingsSetting QuickAllSolderingsSetting
        {
            get { return this._quickAllSolderingsSetting; }
        }

        public QuickSolderings QuickSolderings
        {
            get { return this._quickSolderings; }
        }

        public QuickRunWindowSetting QuickRunWindowSetting
        {
            get { return this._quickRunWindowSetting; }
        }

        public QuickTempRecords QuickTempRecords
        {
            get { return this._quickTempRecords; }
            // Replacing this swaps only the component returned here; nothing else in this class
            // refers to it.
            set { this._quickTempRecords = value; }
        }
      
    }
  
}
