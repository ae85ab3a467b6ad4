/*
 * EF DbContext for users, the total settings row, categories and stations. Its connection string
 * comes from a static property shared by every instance and read in the constructor. The static
 * Update helpers accept an entity that may come from another context: a detached entity is
 * attached and marked Modified, and if an instance with the same key is already tracked, that
 * instance's current values are overwritten from the one passed in. None of the helpers calls
 * SaveChanges, so the caller must save the context afterwards.
 */
namespace ZalriVo.QuickContext
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Data.Entity;
    using System.Data.Entity.ModelConfiguration.Conventions;
    using ZalriVo.Soldering;
    using ZalriVo.User;
    using System.Data.Entity.Infrastructure;
    using ZalriVo.Total;

    public class QuickContextSoldering : DbContext
    {
        private static string _connectionString;
        /// <summary>
        /// Passes whatever ConnectionString holds at construction time; setting the property later
        /// does not affect contexts already created.
        /// </summary>
        public QuickContextSoldering()
            : base(_connectionString)
        {
        }

        /// <summary>
        /// Static and shared, so every new context in the process uses the last value assigned.
        /// </summary>
        public static string ConnectionString
        {
            get { return _connectionString; }
            set { _connectionString = value; }
        }

        public DbSet<UserLogin> UserLogins { get; set; }
        public DbSet<TotalSolderingSetting> TotalSolderingSettings { get; set; }
        public DbSet<Category> Categories { get; set; }
        public DbSet<SolderingTs> Solderings { get; set; }

        #region DbContext Update
        /// <summary>
        /// Entry reports Detached for an instance the context is not tracking. Attach then throws
        /// InvalidOperationException if another instance with the same key is already tracked, and
        /// the catch finds that tracked instance by UserLoginId and copies the passed values onto
        /// it. For example, with user 2 already loaded and an edited copy of user 2 passed in, the
        /// loaded object takes the copy's values. An entity already tracked in any state is left as
        /// it is, for change tracking to handle at save time.
        /// </summary>
        public static void UpdateUserLogin(DbContext dbContext, UserLogin entity)
        {
            if (dbContext == null)
            {
                throw new ArgumentNullException("dbContext");
            }
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }

            DbSet<UserLogin> dbSet = dbContext.Set<UserLogin>();
            try
            {
                DbEntityEntry<UserLogin> dbEntityEntry = dbContext.Entry<UserLogin>(entity);
                if (dbEntityEntry.State == EntityState.Detached)
                {
                    dbSet.Attach(entity);
                    // Marking the entity Modified after Attach makes SaveChanges write every
                    // mapped column, not only the changed ones.
                    dbEntityEntry.State = EntityState.Modified;
                }
            }
            catch (InvalidOperationException)
            {
                // When Entity Attach
                UserLogin dbLocalUserLogin;

                dbLocalUserLogin = dbSet.Find(entity.UserLoginId);
                // SetValues copies scalar property values only; the passed entity's navigation
                // properties are not copied.
                dbContext.Entry(dbLocalUserLogin).CurrentValues.SetValues(entity);
            }
        }
        /// <summary>
        /// Applies the same rule as UpdateUserLogin to each item in turn. A key conflict on one
        /// item is handled inside the loop, so the remaining items are still processed; an empty
        /// sequence does nothing.
        /// </summary>
        public static void UpdateUserLogins(DbContext dbContext, IEnumerable<UserLogin> entities)
        {
            if (dbContext == null)
            {
                throw new ArgumentNullException("dbContext");
            }
            if (entities == null)
            {
                throw new ArgumentNullException("entities");
            }

            DbSet<UserLogin> dbSet;
            DbEntityEntry<UserLogin> dbEntityEntry;
            UserLogin dbLocalUserLogin;

            foreach (var entity in entities)
            {
                dbSet = dbContext.Set<UserLogin>();
                try
                {
                    dbEntityEntry = dbContext.Entry<UserLogin>(entity);
                    if (dbEntityEntry.State == EntityState.Detached)
                    {
                        dbSet.Attach(entity);
                        dbEntityEntry.State = EntityState.Modified;
                    }
                }
                catch (InvalidOperationException)
                {
                    // When Entity Attach
                    dbLocalUserLogin = dbSet.Find(entity.UserLoginId);
                    dbContext.Entry(dbLocalUserLogin).CurrentValues.SetValues(entity);
                }
            }
        }

        //Total
        public static void UpdateTotalSolderingSetting(DbContext dbContext, TotalSolderingSetting entity)
        {
            if (dbContext == null)
            {
                throw new ArgumentNullException("dbContext");
            }
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }
            // Same attach-or-copy rule as UpdateUserLogin, with TotalSolderingSettingId as the key
            // passed to Find.
            DbSet<TotalSolderingSetting> dbSet = dbContext.Set<TotalSolderingSetting>();
            try
            {
                DbEntityEntry<TotalSolderingSetting> dbEntityEntry = dbContext.Entry<TotalSolderingSetting>(entity);
                if (dbEntityEntry.State == EntityState.Detached)
                {
                    dbSet.Attach(entity);
                    dbEntityEntry.State = EntityState.Modified;
                }
            }
            catch (InvalidOperationException)
            {
                TotalSolderingSetting dbLocalTotalSolderingSetting = dbSet.Find(entity.TotalSolderingSettingId);
                dbContext.Entry<TotalSolderingSetting>(dbLocalTotalSolderingSetting).CurrentValues.SetValues(entity);
            }
        }

        //Soldering
        public static void UpdateSoldering(DbContext dbContext, SolderingTs entity)
        {
            if (dbContext == null)
            {
                throw new ArgumentNullException("dbContext");
            }
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }
            // Same rule for a single station, with ProductId as the key passed to Find.
            DbSet<SolderingTs> dbSet = dbContext.Set<SolderingTs>();
            try
            {
                DbEntityEntry<SolderingTs> dbEntityEntry = dbContext.Entry<SolderingTs>(entity);
                if (dbEntityEntry.State == EntityState.Detached)
                {
                    dbSet.Attach(entity);
                    dbEntityEntry.State = EntityState.Modified;
                }
            }
            catch (InvalidOperationException)
            {
                SolderingTs dbLocalSoldering = dbSet.Find(entity.ProductId);
                dbContext.Entry<SolderingTs>(dbLocalSoldering).CurrentValues.SetValues(entity);
            }
        }
        /// <summary>
        /// List form of UpdateSoldering; each station is attached or has its values copied on its
        /// own, by ProductId.
        /// </summary>
        public static void UpdateSolderings(DbContext dbContext, IEnumerable<SolderingTs> entities)
        {
            if (dbContext == null)
            {
                throw new ArgumentNullException("dbContext");
            }
            if (entities == null)
            {
                throw new ArgumentNullException("entities");
            }

            DbSet<SolderingTs> dbSet;
            DbEntityEntry<SolderingTs> dbEntityEntry;
            SolderingTs dbLocalSoldering;
            foreach (var entity in entities)
            {
                dbSet = dbContext.Set<SolderingTs>();
                try
                {
                    dbEntityEntry = dbContext.Entry<SolderingTs>(entity);
                    if (dbEntityEntry.State == EntityState.Detached)
                    {
                        dbSet.Attach(entity);
                        dbEntityEntry.State = EntityState.Modified;
                    }
                }
                catch (InvalidOperationException)
                {
                    // When Entity Attach
                    dbLocalSoldering = dbSet.Find(entity.ProductId);
                    dbContext.Entry<SolderingTs>(dbLocalSoldering).CurrentValues.SetValues(entity);
                }
            }
        }
        #endregion
    }
}
