/*
 * Reads and writes the single soldering settings row through a short-lived QuickContextSoldering
 * per call. Load fetches the row whose id is 1 and returns null when it is absent. Update hands
 * the given object to QuickContextSoldering.UpdateTotalSolderingSetting and then commits with
 * SaveChanges.
 */
using ZalriVo.QuickContext;
using ZalriVo.Total;
using System.Linq;

namespace QuickStore.Model
{
    public class QuickDbAllSolderingsSetting
    {
        /// <summary>
        /// 读取（暂时设计成：参修主机1个）
        /// </summary>
        /// <returns></returns>
        public TotalSolderingSetting Load()
        {
            using (var context = new QuickContextSoldering())
            {
                //根据Primary Key读取速度更快（Firstorfault也是Primary Key更快）！
                var setting = context.TotalSolderingSettings.Where(gs => gs.TotalSolderingSettingId == 1).FirstOrDefault();
                return setting;
            }
        }

        public void Update(TotalSolderingSetting totalSolderingSetting)
        {
            using (var context = new QuickContextSoldering())
            {
                QuickContextSoldering.UpdateTotalSolderingSetting(context, totalSolderingSetting);
                context.SaveChanges();
            }
        }
    }
}
