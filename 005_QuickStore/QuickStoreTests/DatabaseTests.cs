/*
 * Stores three users and one category of three stations in a single SaveChanges and disposes that
 * context. It then checks what separate QuickDbUsers and QuickDbSolderings objects read back. The
 * steps are ordered: the in-use query runs before and after Soldering_Update_IsInUse, so the
 * second result shows the update was saved.
 */
using System;
using System.Linq;
using QuickLibrary.Utility;
using QuickStore.Model;
using Xunit;
using ZalriVo.QuickContext;
using ZalriVo.Soldering;
using ZalriVo.User;

namespace QuickStoreTests
{
    /// <summary>
    /// Seeds through the same QuickContextSoldering calls that 003's "Create Soldering Database"
    /// button makes (its WPF window does not load under Mono), on the Effort stand-in for LocalDB,
    /// and reads the rows back through QuickStore as the manager does.
    /// </summary>
    public class DatabaseTests
    {
        [Fact]
        public void SeededUsersAndStationsReadBackThroughQuickStore()
        {
            // The name= form makes Entity Framework take the connection string named soldering
            // from the configuration file.
            QuickContextSoldering.ConnectionString = "name=soldering";
            var users = new[] { Tuple.Create("Admin", 0, UserAuthorityLevel.UserAuthoritySuperAdministrator),
                                Tuple.Create("Manager", 111111, UserAuthorityLevel.UserAuthorityNormalAdministrator),
                                Tuple.Create("Operator", 222222, UserAuthorityLevel.UserAuthorityStaff) };
            var category = new Category { CategoryId = 1, CategoryName = "Soldering" };
            // Bytes 1 to 3 give stations whose ProductId, SlaveAddress and status-detail id all
            // equal i, none of them in use, described Line1: 1 to Line1: 3.
            for (byte i = 1; i < 4; i++)
            {
                category.Products.Add(new SolderingTs { ProductId = i, SlaveAddress = i, CategoryId = 1, CategoryName = "Soldering",
                    Description = string.Format("Line1: {0}", i), IsInUse = false, Type = TS_Type.TSUnknown,
                    SolderingWorkStatusDetail = new SolderingWorkStatusDetail { SolderingWorkStatusDetailId = i } });
            }
            using (var quickContext = new QuickContextSoldering())
            {
                for (int i = 0; i < users.Length; i++)
                {
                    // Each user gets a new salt but the same password 000000; the later count of
                    // three distinct salts depends on this.
                    string salt = QuickEncryptPassWord.CreateSalt();
                    // Ids 1 to 3 follow the array order, so ordering by UserLoginId gives Admin,
                    // Manager, Operator.
                    quickContext.UserLogins.Add(new UserLogin { UserLoginId = i + 1, UserName = users[i].Item1, UserNumber = users[i].Item2,
                        UserSalt = salt, UserPassword = QuickEncryptPassWord.EncryptPwd("000000", salt),
                        UserLoginState = UserLoginStateLevel.UserLoginOff, UserAuthority = users[i].Item3, LoginOnTime = DateTime.Now });
                }
                quickContext.Categories.Add(category);
                quickContext.SaveChanges();
            }

            var dbUsers = new QuickDbUsers();
            var loaded = dbUsers.Load();
            Assert.Equal(new[] { "Admin", "Manager", "Operator" }, loaded.OrderBy(u => u.UserLoginId).Select(u => u.UserName));
            Assert.Equal(3, loaded.Select(u => u.UserSalt).Distinct().Count());
            var manager = dbUsers.Load_ByUserSalt(loaded.Single(u => u.UserName == "Manager").UserSalt);
            Assert.Equal(UserAuthorityLevel.UserAuthorityNormalAdministrator, manager.UserAuthority);
            // The stored hash is reproduced from 000000 and the stored salt. Using the manager's
            // user number 111111 as the password gives a different hash.
            Assert.Equal(manager.UserPassword, QuickEncryptPassWord.EncryptPwd("000000", manager.UserSalt));
            Assert.NotEqual(manager.UserPassword, QuickEncryptPassWord.EncryptPwd("111111", manager.UserSalt));

            var dbSolderings = new QuickDbSolderings();
            Assert.Empty(dbSolderings.Solderings_Load_InUsing());
            var station = dbSolderings.Soldering_Read_BySlaveAddress(2);
            Assert.Equal("Line1: 2", station.Description);
            Assert.NotNull(station.SolderingWorkStatusDetail);
            // No station was seeded with address 50, so the read gives null.
            Assert.Null(dbSolderings.Soldering_Read_BySlaveAddress(50));
            dbSolderings.Soldering_Update_IsInUse(station, true);
            Assert.Equal((byte)2, dbSolderings.Solderings_Load_InUsing().Single().SlaveAddress);
        }
    }
}
