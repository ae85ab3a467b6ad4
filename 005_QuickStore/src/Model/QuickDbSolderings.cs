/*
 * Wraps soldering-unit reads and updates against QuickContextSoldering, opening and disposing a
 * fresh context in every method. Loads eagerly include SolderingWorkStatusDetail and return an
 * ObservableCollection or single entities that outlive the disposed context. Single-field updates
 * look up rows by SlaveAddress rather than by key and change only the named column. The
 * whole-entity updates delegate to QuickContextSoldering.UpdateSoldering or UpdateSolderings and
 * then call one SaveChanges.
 */
using ZalriVo.QuickContext;
using ZalriVo.Soldering;
using ZalriVo.Total;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace QuickStore.Model
{
    public class QuickDbSolderings
    {
        public ObservableCollection<SolderingTs> Solderings_Load_InUsing()
        {
            using (var context = new QuickContextSoldering())
            {
                // Only rows with CategoryId 1 and IsInUse true are kept; Include loads
                // SolderingWorkStatusDetail now, because the context is disposed before the caller
                // reads the results.
                var solderings = context.Solderings.Include("SolderingWorkStatusDetail").Where(soldering => soldering.CategoryId==1 && soldering.IsInUse == true).ToList();
                ObservableCollection<SolderingTs> solderingsObservable = new ObservableCollection<SolderingTs>(solderings);
                return solderingsObservable;
            }
        }


        public ObservableCollection<SolderingTs> Solderings_Load_All()
        {
            using (var context = new QuickContextSoldering())
            {
                var solderings = context.Solderings.Include("SolderingWorkStatusDetail").ToList();
                ObservableCollection<SolderingTs> solderingsObservable = new ObservableCollection<SolderingTs>(solderings);
                return solderingsObservable;
            }
        }

        public SolderingTs Soldering_Read_BySlaveAddress(byte slaveAddress)
        {
            using (var context = new QuickContextSoldering())
            {
                // FirstOrDefault returns null when no unit has this slave address; if several
                // units share it, the first one the query yields is returned.
                var soldering = context.Solderings.Include("SolderingWorkStatusDetail").Where(s => s.SlaveAddress == slaveAddress).FirstOrDefault();
                return soldering;
            }
        }

        public void Soldering_Update_Description(SolderingTs soldering, string description)
        {
            using (var context = new QuickContextSoldering())
            {
                // First throws InvalidOperationException when no row has the given slave address,
                // so the description is saved only for a unit already in the table.
                var entity = context.Solderings.Where(sd => sd.SlaveAddress == soldering.SlaveAddress).First();
                entity.Description = description;
                context.SaveChanges();
            }
        }

        /// <summary>
        /// Each soldering costs its own query, and all flags are committed by one SaveChanges after
        /// the loop, so an address with no row makes First throw and none of the earlier changes
        /// are saved.
        /// </summary>
        public void Solderings_Update_IsInUse(IEnumerable<SolderingTs> solderings, Boolean isInUse)
        {
            using (var context = new QuickContextSoldering())
            {
                //遍历solderings集合并更新对应行的IsInUse属性状态
                foreach (var soldering in solderings)
                {
                    //使用First方法读取一个soldering行并进行更新操作
                    var entity = context.Solderings.Where(sd => sd.SlaveAddress == soldering.SlaveAddress).First();
                    entity.IsInUse = isInUse;
                }
                //上下文的SaveChanges()方法会将DbSet的更新保存到数据库中
                context.SaveChanges();
            }
        }

        public void Soldering_Update_IsInUse(SolderingTs soldering, Boolean isInUse)
        {
            using (var context = new QuickContextSoldering())
            {
                var entity = context.Solderings.Where(sd => sd.SlaveAddress == soldering.SlaveAddress).First();
                entity.IsInUse = isInUse;
                context.SaveChanges();
            }
        }

        public void Solderings_Update(IEnumerable<SolderingTs> solderings)
        {
            using (var context = new QuickContextSoldering())
            {
                // UpdateSolderings receives this same context, so its changes are committed by the
                // SaveChanges that follows on that context.
                QuickContextSoldering.UpdateSolderings(context, solderings);
                //上下文的SaveChanges()方法会将DbSet的更新保存到数据库中
                context.SaveChanges();
            }
        }

        public void Soldering_Update(SolderingTs soldering)
        {
            using (var context = new QuickContextSoldering())
            {
                //更新
                QuickContextSoldering.UpdateSoldering(context, soldering);
                //上下文的SaveChanges()方法会将DbSet的更新保存到数据库中
                context.SaveChanges();
            }
        }

        /******************************更新电子制程Serial或Barcode******************************/
        public void Solderings_Update_SerialNumberInfo(IEnumerable<SolderingTs> solderings)
        {
            // Makes the same UpdateSolderings and SaveChanges calls as Solderings_Update; the
            // serial-number update is carried by whatever that helper writes.
            using (var context = new QuickContextSoldering())
            {
                QuickContextSoldering.UpdateSolderings(context, solderings);
                //上下文的SaveChanges()方法会将DbSet的更新保存到数据库中
                context.SaveChanges();
            }
        }

        /// <summary>
        /// Takes the same path as Soldering_Update: UpdateSoldering on a fresh context, then
        /// SaveChanges.
        /// </summary>
        public void Soldering_Update_SerialNumberInfo(SolderingTs soldering)
        {
            using (var context = new QuickContextSoldering())
            {
                //更新
                QuickContextSoldering.UpdateSoldering(context, soldering);
                //上下文的SaveChanges()方法会将DbSet的更新保存到数据库中
                context.SaveChanges();
            }
        }
    }
}
