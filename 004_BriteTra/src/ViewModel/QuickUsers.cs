/*
 * Keeps an observable list of the accounts read from QuickDbUsers and picks the current one by the
 * id saved in QuickGlobalSettingUser. Load is the starting call: it refills the list, copies the
 * saved id and quit flag into the properties, then resolves CurrentUserLogin. Those two properties
 * stay in memory until the matching SaveToSetting method writes each one back, while Add, Delete
 * and SaveToDb go to the database at once. CurrentUserLogin is re-picked only when
 * GetCurrentUserLogin runs.
 */
using System.Collections.ObjectModel;
using System.Linq;
using QuickStore.GlobalSettings;
using QuickStore.Model;
using ZalriVo.User;

namespace BriteTra.ViewModel
{
    /// <summary>
    /// The user accounts and the current user: the list comes from the database, the current
    /// user's id and the "close after login" choice from the settings.
    /// </summary>
    public class QuickUsers
    {
        private readonly QuickDbUsers _quickDbUsers;
        private readonly QuickGlobalSettingUser _quickGlobalSettingUser;

        public QuickUsers(QuickDbUsers quickDbUsers, QuickGlobalSettingUser quickGlobalSettingUser)
        {
            _quickDbUsers = quickDbUsers;
            _quickGlobalSettingUser = quickGlobalSettingUser;
            // Created once and afterwards only cleared and refilled, so whatever holds this
            // collection keeps seeing its changes.
            UserLogins = new ObservableCollection<UserLogin>();
        }

        public ObservableCollection<UserLogin> UserLogins { get; private set; }
        public UserLogin CurrentUserLogin { get; private set; }
        public int UserLoginId { get; set; }
        public bool IsLoginOkQuit { get; set; }

        public void Load()
        {
            Reload();
            UserLoginId = _quickGlobalSettingUser.UserLoginId;
            IsLoginOkQuit = _quickGlobalSettingUser.IsLoginOkQuit;
            GetCurrentUserLogin();
        }

        /// <summary>
        /// The user with UserLoginId; the first account when that id is gone.
        /// </summary>
        public void GetCurrentUserLogin()
        {
            // With ids 1, 2, 3 loaded and UserLoginId 7, the first lookup gives null and account 1
            // is chosen; an empty list leaves null.
            CurrentUserLogin = UserLogins.FirstOrDefault(user => user.UserLoginId == UserLoginId) ?? UserLogins.FirstOrDefault();
        }

        public void SaveToDb(UserLogin user)
        {
            _quickDbUsers.Update(user);
        }

        public void SaveToSetting_UserLoginId()
        {
            _quickGlobalSettingUser.UserLoginId = UserLoginId;
        }

        public void SaveToSetting_IsLoginOKQuit()
        {
            _quickGlobalSettingUser.IsLoginOkQuit = IsLoginOkQuit;
        }

        public void Add(string userName, int userNumber, string userSalt, string userPassword, UserAuthorityLevel authorityLevel)
        {
            _quickDbUsers.Add(userName, userNumber, userSalt, userPassword, authorityLevel);
            // Every row is read again rather than one being inserted, so the list matches the
            // database after the insert.
            Reload();
        }

        public void Delete(UserLogin user)
        {
            _quickDbUsers.Delete(user.UserLoginId);
            UserLogins.Remove(user);
        }

        private void Reload()
        {
            // Clearing first keeps a repeated Load or Add from listing the same account twice.
            UserLogins.Clear();
            foreach (var user in _quickDbUsers.Load())
            {
                UserLogins.Add(user);
            }
        }
    }
}
