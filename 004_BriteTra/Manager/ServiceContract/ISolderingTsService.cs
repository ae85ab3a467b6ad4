using System.ServiceModel;
using Quick.ToolsManager.Ts.Services.DataContract;

namespace Quick.ToolsManager.Ts.Services.ServiceContract
{
    /// <summary>
    /// 焊台服务契约: hands the stations that the manager runs to other programs.
    /// </summary>
    [ServiceContract]
    public interface ISolderingTsService
    {
        [OperationContract]
        GetSolderingTsResponse GetSolderingTs();
    }
}
