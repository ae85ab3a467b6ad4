using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Quick.ToolsManager.Ts.Services.DataContract
{
    /// <summary>
    /// 【响应】获得焊台实体列表
    /// </summary>
    [DataContract]
    public class GetSolderingTsResponse : Response
    {
        /// <summary>
        /// 焊台列表
        /// </summary>
        [DataMember]
        public List<SolderingTsDTO> SolderingTsList { get; set; }

        /// <summary>
        /// 日期时间
        /// </summary>
        [DataMember]
        public DateTime OccurDate { get; set; }
    }
}
