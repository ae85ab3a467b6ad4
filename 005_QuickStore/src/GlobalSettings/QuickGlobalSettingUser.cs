/*
 * Keeps user login state in Properties.Settings.Default: whether someone is logged in, the current
 * login id and the login-OK-quit flag, each saved as soon as it is assigned.
 */
namespace QuickStore.GlobalSettings
{
    public class QuickGlobalSettingUser
    {
        public bool IsUserLogined
        {
            get { return Properties.Settings.Default.IsUserLogined; }
            set
            {
                Properties.Settings.Default.IsUserLogined = value;
                Properties.Settings.Default.Save();
            }
        }

        public int UserLoginId
        {
            // UserLoginId maps to the CurrentUserLoginId setting; setting IsUserLogined does not
            // change it, so the two must be updated separately.
            get { return Properties.Settings.Default.CurrentUserLoginId; }
            set
            {
                Properties.Settings.Default.CurrentUserLoginId = value;
                Properties.Settings.Default.Save();
            }
        }

        public bool IsLoginOkQuit
        {
            get { return Properties.Settings.Default.IsLoginOKQuit; }
            set
            {
                Properties.Settings.Default.IsLoginOKQuit = value;
                Properties.Settings.Default.Save();
            }
        }

    }
}
