using System.Runtime.Serialization;

namespace Quick.ToolsManager.Ts.Services.DataContract
{
    /// <summary>
    /// 数据传输对象
    /// </summary>
    public class SolderingTsDTO
    {
        /// <summary>
        /// 从设备地址
        /// </summary>
        [DataMember]
        public byte SlaveAddress { get; set; }

        /// <summary>
        /// 产品名称
        /// </summary>
        [DataMember]
        public string ProductName { get; set; }

        /// <summary>
        /// 效果描述
        /// </summary>
        [DataMember]
        public string Description { get; set; }

        /// <summary>
        /// 当前温度
        /// </summary>
        [DataMember]
        public short CurrentTemperature { get; set; }

        /// <summary>
        /// 温度最小值，摄氏度
        /// </summary>
        [DataMember]
        public short TemperatureMinCentigrade { get; set; }

        /// <summary>
        /// 温度最高值，摄氏度
        /// </summary>
        [DataMember]
        public short TemperatureMaxCentigrade { get; set; }

        /// <summary>
        /// 温度最小值，华氏度
        /// </summary>
        [DataMember]
        public short TemperatureMinFahrenheit { get; set; }

        /// <summary>
        /// 温度最高值，华氏度
        /// </summary>
        [DataMember]
        public short TemperatureMaxFahrenheit { get; set; }

        /// <summary>
        /// 设置温度
        /// </summary>
        [DataMember]
        public short SettingTemperature { get; set; }

        /// <summary>
        /// 技术温度
        /// </summary>
        [DataMember]
        public short TechTemperature { get; set; }

        /// <summary>
        /// 技术温度告警
        /// </summary>
        [DataMember]
        public bool IsAlarmTechTemp { get; set; }

        /// <summary>
        /// 超温告警值
        /// </summary>
        [DataMember]
        public byte UpAlarmTemperature { get; set; }

        /// <summary>
        /// 低温告警值
        /// </summary>
        [DataMember]
        public byte DownAlarmTemperature { get; set; }

        /// <summary>
        /// 是否正在使用
        /// </summary>
        [DataMember]
        public bool IsInUse { get; set; }

        /// <summary>
        /// 本机器与从设备是否建立了连接
        /// </summary>
        [DataMember]
        public bool IsConnectStatus { get; set; }

        /// <summary>
        /// 开关机
        /// </summary>
        [DataMember]
        public bool PowerOn { get; set; }

        /// <summary>
        /// 焊台的睡眠唤醒状态
        /// </summary>
        [DataMember]
        public bool NotHibernate { get; set; }

        /// <summary>
        /// 机器运行的通道管理
        /// </summary>
        [DataMember]
        public int ChannelUnit { get; set; }

        /// <summary>
        /// CH1温度，摄氏度
        /// </summary>
        [DataMember]
        public short CH1Temperature { get; set; }

        /// <summary>
        /// CH2温度，摄氏度
        /// </summary>
        [DataMember]
        public short CH2Temperature { get; set; }

        /// <summary>
        /// CH3温度，摄氏度
        /// </summary>
        [DataMember]
        public short CH3Temperature { get; set; }

        /// <summary>
        /// 是否是工作在华氏度单位上
        /// </summary>
        [DataMember]
        public bool IsFahrenheit { get; set; }

        /// <summary>
        /// 高温报警使能
        /// </summary>
        [DataMember]
        public bool UpAlarmTempEnable { get; set; }

        /// <summary>
        /// 低温报警使能
        /// </summary>
        [DataMember]
        public bool DownAlarmTempEnable { get; set; }

        /// <summary>
        /// 自动关机的使能
        /// </summary>
        [DataMember]
        public bool AutoShutdownEnable { get; set; }

        /// <summary>
        /// 自动关机时间
        /// </summary>
        [DataMember]
        public byte ShutdownTime { get; set; }

        /// <summary>
        /// 自动休眠的使能
        /// </summary>
        [DataMember]
        public bool HibernateEnable { get; set; }

        /// <summary>
        /// 自动休眠的时间基值
        /// </summary>
        [DataMember]
        public int AutoHibernateTimeUnit { get; set; }

        /// <summary>
        /// 自动休眠的时间
        /// </summary>
        [DataMember]
        public byte HibernateTime { get; set; }

        /// <summary>
        /// 是否启用ESD告警
        /// </summary>
        [DataMember]
        public bool ESDCheckEnable { get; set; }

        /// <summary>
        /// ESD接地与不接地告警
        /// </summary>
        [DataMember]
        public bool EsdAlarmError { get; set; }

        /// <summary>
        ///  蜂鸣器是否启用
        /// </summary>
        [DataMember]
        public bool BuzzOn { get; set; }

        /// <summary>
        /// 手柄类型错误
        /// </summary>
        [DataMember]
        public bool HandleTypeError { get; set; }

        /// <summary>
        /// 手柄插入位置错误
        /// </summary>
        [DataMember]
        public bool HandleInsertError { get; set; }

        /// <summary>
        /// 手柄编号
        /// </summary>
        [DataMember]
        public int ProductNumber { get; set; }

        /// <summary>
        /// 传感器线路连接断开过错误
        /// </summary>
        [DataMember]
        public bool SensorOpenCircuitError { get; set; }

        /// <summary>
        /// 传感器线路短路过错误
        /// </summary>
        [DataMember]
        public bool SensorShortCircuitError { get; set; }

        /// <summary>
        /// 加热线路连接断开过错误
        /// </summary>
        [DataMember]
        public bool HeaterOpenCircuitError { get; set; }

        /// <summary>
        /// 加热线路短路过错误
        /// </summary>
        [DataMember]
        public bool HeaterShortCircuitError { get; set; }

        /// <summary>
        /// 温度错误超过焊台最大
        /// </summary>
        [DataMember]
        public bool IsTempHigherError { get; set; }

        /// <summary>
        /// 温度错误低于焊台最小
        /// </summary>
        [DataMember]
        public bool IsTempLowerError { get; set; }

        /// <summary>
        /// 过热保护
        /// </summary>
        [DataMember]
        public bool IsTempHotProtectError { get; set; }
    }
}
