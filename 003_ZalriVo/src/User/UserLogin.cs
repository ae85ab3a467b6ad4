/*
 * Bindable user account record in which every property passes its backing field by reference and
 * its name as a string to BindableBase.SetProperty. MainWindow seeds three of these, storing a
 * fresh salt in UserSalt and the EncryptPwd result of the password plus that salt in UserPassword,
 * so those two fields belong together.
 */
namespace ZalriVo.User
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public class UserLogin : BindableBase
    {
        private int _userLoginId;
        private string _userName;
        private int _userNumber;
        private string _userPassword;
        private string _userSalt;
        private UserLoginStateLevel _userLoginState;
        private UserAuthorityLevel _userAuthority;
        private DateTime _loginOnTime;
        /// <summary>
        /// Not assigned by the seeding code, so seeded accounts keep the default zero TimeSpan.
        /// </summary>
        private TimeSpan _loginOffTimeSpan;

        public int UserLoginId
        {
            get { return _userLoginId; }
            // The name strings must be edited along with any property rename, or notifications
            // will carry the old name.
            set { SetProperty(ref _userLoginId, value, "UserLoginId"); }
        }
        public string UserName
        {
            get { return _userName; }
            set { SetProperty(ref _userName, value, "UserName"); }
        }
        public int UserNumber
        {
            get { return _userNumber; }
            set { SetProperty(ref _userNumber, value, "UserNumber"); }
        }
        public string UserPassword
        {
            get { return _userPassword; }
            set { SetProperty(ref _userPassword, value, "UserPassword"); }
        }
        public string UserSalt
        {
            get { return _userSalt; }
            set { SetProperty(ref _userSalt, value, "UserSalt"); }
        }
        public UserLoginStateLevel UserLoginState
        {
            get { return _userLoginState; }
            set { SetProperty(ref _userLoginState, value, "UserLoginState"); }
        }
        public UserAuthorityLevel UserAuthority
        {
            get { return _userAuthority; }
            set { SetProperty(ref _userAuthority, value, "UserAuthority"); }
        }
        public DateTime LoginOnTime
        {
            get { return _loginOnTime; }
            set { SetProperty(ref _loginOnTime, value, "LoginOnTime"); }
        }
        public TimeSpan LoginOffTimeSpan
        {
            get { return _loginOffTimeSpan; }
            set { SetProperty(ref _loginOffTimeSpan, value, "LoginOffTimeSpan"); }
        }
    }
}
