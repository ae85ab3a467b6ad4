using System.Runtime.Serialization;

namespace Quick.ToolsManager.Ts.Services.DataContract
{
    /// <summary>
    /// 响应类
    /// </summary>
    [DataContract]
    public class Response
    {
        /// <summary>
        /// 操作成功
        /// </summary>
        [DataMember]
        public bool Success { get; set; }

        /// <summary>
        /// 操作失败消息
        /// </summary>
        [DataMember]
        public string Message { get; set; }
    }
}
