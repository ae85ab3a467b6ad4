/*
 * Holds one instance each of the four global-setting objects and the three Db objects, all created
 * together in the constructor. Callers reach them only through the read-only properties below.
 * Each property hands back the instance built at construction, and no setter exists to replace it,
 * so every holder of the same QuickModel works with the same set of objects for its whole
 * lifetime.
 */
using System;
using ZalriVo;
using ZalriVo.Soldering;
using QuickStore.GlobalSettings;
using System.Data.Entity;

namespace QuickStore.Model
{
    /// <summary>
    /// 提供资料(软件设定/烙铁设定/使用者/烙铁参数表/烙铁状态/出货检查表/实验表/使用者动作记录/烙铁动作记录)存取服务
    /// </summary>
    public class QuickModel
    {
        #region 变数宣告

        private QuickGlobalSettingSerialPort _quickGlobalSettingSerialPort;
        private QuickGlobalSettingUser _quickGlobalSettingUser;  
        private QuickGlobalSettingRunWindow _quickGlobalSettingRunWindow;
        private QuickGlobalSettingRecordTemp _quickGlobalSettingRecordTemp;
      
        //Database
        private QuickDbSolderings _quickDbSolderings;
        private QuickDbUsers _quickDbUsers;
        private QuickDbAllSolderingsSetting _quickDbAllSolderingsSetting;

        private Object _lockObj = new Object();
                
        #endregion

        #region 建构式

        /// <summary>
        /// Builds every member eagerly, so no property below returns null once construction has
        /// finished.
        /// </summary>
        public QuickModel()
        {
            _quickGlobalSettingSerialPort = new QuickGlobalSettingSerialPort();
            _quickGlobalSettingUser = new QuickGlobalSettingUser();
            _quickGlobalSettingRunWindow = new QuickGlobalSettingRunWindow();
            _quickGlobalSettingRecordTemp = new QuickGlobalSettingRecordTemp();
            
            // The Db holders are created here too, once per QuickModel; a second QuickModel gets
            // its own separate set.
            _quickDbSolderings = new QuickDbSolderings();
            _quickDbUsers = new QuickDbUsers();
            _quickDbAllSolderingsSetting = new QuickDbAllSolderingsSetting();
        }


        #endregion

        /// <summary>
        /// 软件设定 - Serial Port 
        /// </summary>
        public QuickGlobalSettingSerialPort QuickGlobalSettingSerialPort
        {
            // Returns the instance built in the constructor; the same one comes back on every
            // call.
            get { return _quickGlobalSettingSerialPort; }
        }

        
        /// <summary>
        /// 软件设定 - 使用者
        /// </summary>
        public QuickGlobalSettingUser QuickGlobalSettingUser
        {
            get { return _quickGlobalSettingUser; }
        }
        
        /// <summary>
        /// 软件设定 - 执行画面
        /// </summary>
        public QuickGlobalSettingRunWindow QuickGlobalSettingRunWindow
        {
            get { return _quickGlobalSettingRunWindow; }
        }

        /// <summary>
        /// 软件设定 - 纪录温度
        /// </summary>
        public QuickGlobalSettingRecordTemp QuickGlobalSettingRecordTemp
        {
            get { return _quickGlobalSettingRecordTemp; }
        }

        /// <summary>
        /// XML - Solderings
        /// </summary>
        public QuickDbSolderings QuickDbSolderings
        {
            // Like the settings properties, the Db properties only return what the constructor
            // created.
            get { return _quickDbSolderings; }
        }

        /// <summary>
        /// XML - users
        /// </summary>
        public QuickDbUsers QuickDbUsers
        {
            get { return _quickDbUsers; }
        }


        /// <summary>
        /// XML - AllSolderingsSetting
        /// </summary>
        public QuickDbAllSolderingsSetting QuickDbAllSolderingsSetting
        {
            get { return _quickDbAllSolderingsSetting; }
        }
    }
}
