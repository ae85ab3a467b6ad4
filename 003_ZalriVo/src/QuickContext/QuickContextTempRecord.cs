/*
 * Second DbContext with its own static connection string, kept apart from QuickContextSoldering's
 * and exposing only categories; MainWindow points it at a different .mdf file.
 */
namespace ZalriVo.QuickContext
{
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Data.Entity;
    using ZalriVo.Soldering;

    public class QuickContextTempRecord : DbContext
    {
        private static string _connectionString;
        public QuickContextTempRecord()
            : base(_connectionString)
        {
        }

        public static string ConnectionString
        {
            get { return _connectionString; }
            set { _connectionString = value; }
        }

        public DbSet<Category> Categories { get; set; }
    }
}
