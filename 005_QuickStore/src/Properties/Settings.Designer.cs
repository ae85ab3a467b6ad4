namespace QuickStore.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("COM1")]
        public string PortName {
            get {
                return ((string)(this["PortName"]));
            }
            set {
                this["PortName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("9600")]
        public int PortBaudRate {
            get {
                return ((int)(this["PortBaudRate"]));
            }
            set {
                this["PortBaudRate"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("500")]
        public int Timeout {
            get {
                return ((int)(this["Timeout"]));
            }
            set {
                this["Timeout"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IsUserLogined {
            get {
                return ((bool)(this["IsUserLogined"]));
            }
            set {
                this["IsUserLogined"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int CurrentUserLoginId {
            get {
                return ((int)(this["CurrentUserLoginId"]));
            }
            set {
                this["CurrentUserLoginId"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IsLoginOKQuit {
            get {
                return ((bool)(this["IsLoginOKQuit"]));
            }
            set {
                this["IsLoginOKQuit"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DataGridIsShowRowDetail {
            get {
                return ((bool)(this["DataGridIsShowRowDetail"]));
            }
            set {
                this["DataGridIsShowRowDetail"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DataGridIsShowChannel {
            get {
                return ((bool)(this["DataGridIsShowChannel"]));
            }
            set {
                this["DataGridIsShowChannel"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool RecordTempIsStopRecording {
            get {
                return ((bool)(this["RecordTempIsStopRecording"]));
            }
            set {
                this["RecordTempIsStopRecording"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool RecordTempIsUseDafaultDirectory {
            get {
                return ((bool)(this["RecordTempIsUseDafaultDirectory"]));
            }
            set {
                this["RecordTempIsUseDafaultDirectory"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string RecordTempDirectory {
            get {
                return ((string)(this["RecordTempDirectory"]));
            }
            set {
                this["RecordTempDirectory"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int RecordTempAxisYMinimum {
            get {
                return ((int)(this["RecordTempAxisYMinimum"]));
            }
            set {
                this["RecordTempAxisYMinimum"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("500")]
        public int RecordTempAxisYMaximum {
            get {
                return ((int)(this["RecordTempAxisYMaximum"]));
            }
            set {
                this["RecordTempAxisYMaximum"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double StartTimeSeconds {
            get {
                return ((double)(this["StartTimeSeconds"]));
            }
            set {
                this["StartTimeSeconds"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("86399")]
        public double EndTimeSeconds {
            get {
                return ((double)(this["EndTimeSeconds"]));
            }
            set {
                this["EndTimeSeconds"] = value;
            }
        }
    }
}
