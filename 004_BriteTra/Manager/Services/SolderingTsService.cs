/*
 * Answers the service call with a snapshot of every station in App.BusinessLogic, each copied into
 * a SolderingTsDTO carrying its address, temperatures, alarm limits and state flags. The reply
 * always carries the time it was built. Success is set only when the copy finishes; otherwise
 * Message holds the exception's text and the fault does not reach the caller.
 */
using System;
using System.Linq;
using System.ServiceModel;
using Quick.ToolsManager.Ts.Services.DataContract;
using Quick.ToolsManager.Ts.Services.ServiceContract;

namespace BriteTra.Services
{
    /// <summary>
    /// 焊台服务: one instance, hosted by SolderingRunWindow, answers with the stations of
    /// App.BusinessLogic as they stand.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class SolderingTsService : ISolderingTsService
    {
        public GetSolderingTsResponse GetSolderingTs()
        {
            var response = new GetSolderingTsResponse { OccurDate = DateTime.Now };
            try
            {
                // ToList builds the whole list at the time of the call; an exception anywhere in
                // the copy leaves SolderingTsList unset.
                response.SolderingTsList = App.BusinessLogic.QuickSolderings.Solderings.Select(s => new SolderingTsDTO
                {
                    SlaveAddress = s.SlaveAddress,
                    CurrentTemperature = s.CurrentTemperature,
                    SettingTemperature = s.SettingTemperature,
                    TechTemperature = s.TechTemperature,
                    IsAlarmTechTemp = s.IsAlarmTechTemp,
                    UpAlarmTemperature = s.UpAlarmTemperature,
                    DownAlarmTemperature = s.DownAlarmTemperature,
                    IsInUse = s.IsInUse,
                    IsConnectStatus = s.IsConnectStatus,
                    PowerOn = s.PowerOn,
                    NotHibernate = s.NotHibernate,
                }).ToList();
                response.Success = true;
            }
            catch (Exception ex)
            {
                response.Message = ex.Message;
            }
            return response;
        }
    }
}
