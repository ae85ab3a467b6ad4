/*
 * Manages user login rows in QuickContextSoldering, with one disposed context per call. Load
 * returns all users as an ObservableCollection, and Load_ByUserSalt finds one user by salt. Update
 * and Add build a fresh UserLogin marked logged off with LoginOnTime set to now, and Delete
 * removes a user by id.
 */
using ZalriVo.QuickContext;
using ZalriVo.User;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace QuickStore.Model
{
    public class QuickDbUsers
    {
        public ObservableCollection<UserLogin> Load()
        {
            using (var context = new QuickContextSoldering())
            {
                var list = context.UserLogins.ToList();
                ObservableCollection<UserLogin> logins = new ObservableCollection<UserLogin>(list);

                return logins;
            }
        }

        /// <summary>
        /// 按用户密盐读取对象数据集
        /// </summary>
        /// <param name="userSalt"></param>
        /// <returns></returns>
        public UserLogin Load_ByUserSalt(string userSalt)
        {
            using (var context = new QuickContextSoldering())
            {
                // First throws InvalidOperationException when no user has this salt, instead of
                // returning null.
                var user = context.UserLogins.Where(userLogin => userLogin.UserSalt == userSalt).First();
                return user;
            }
        }

        public void Update(UserLogin currUser)
        {
            using (var context = new QuickContextSoldering())
            {
                // A new object is filled from currUser instead of passing currUser itself.
                // UserLoginState is forced to UserLoginOff and LoginOnTime to the current time,
                // whatever currUser holds, before UpdateUserLogin applies it.
                UserLogin user = new UserLogin();
                user.UserLoginId = currUser.UserLoginId;
                user.UserName = currUser.UserName;
                user.UserNumber = currUser.UserNumber;

                user.UserSalt = currUser.UserSalt;
                user.UserPassword = currUser.UserPassword;

                user.UserLoginState = UserLoginStateLevel.UserLoginOff;
                user.UserAuthority = currUser.UserAuthority;
                user.LoginOnTime = DateTime.Now;
                QuickContextSoldering.UpdateUserLogin(context, user);
                context.SaveChanges();
            }
        }

        public void Add(string userName, int userNumber, string userSalt, string userPassword, UserAuthorityLevel authorityLevel)
        {
            using (var context = new QuickContextSoldering())
            {
                UserLogin user = new UserLogin();
                user.UserName = userName;
                user.UserNumber = userNumber;
                user.UserSalt = userSalt;
                user.UserPassword = userPassword;

                user.UserLoginState = UserLoginStateLevel.UserLoginOff;
                user.UserAuthority = authorityLevel;
                user.LoginOnTime = DateTime.Now;
                // UserLoginId is left at its default here, and no check for an existing name or
                // number is made before saving.
                context.UserLogins.Add(user);
                context.SaveChanges();
            }
        }

        public void Delete(int userLoginId)
        {
            using (var context = new QuickContextSoldering())
            {
                var user = context.UserLogins.Where(userLogin => userLogin.UserLoginId==userLoginId).FirstOrDefault();
                // An id with no matching row is ignored: nothing is removed and SaveChanges is not
                // called.
                if(user!=null)
                {
                    context.UserLogins.Remove(user);
                    context.SaveChanges();
                }
            }
        }
    }
}
