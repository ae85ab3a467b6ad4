using System;
using System.Security.Cryptography;
using System.Text;

namespace QuickLibrary.Utility
{
    public static class QuickEncryptPassWord
    {
        /// <summary>
        /// A fresh random salt (16 bytes, Base64), stored beside the hash in UserSalt.
        /// </summary>
        public static string CreateSalt()
        {
            var bytes = new byte[16];
            using (var rng = new RNGCryptoServiceProvider())
            {
                rng.GetBytes(bytes);
            }
            return Convert.ToBase64String(bytes);
        }

        /// <summary>
        /// SHA-256 of the password followed by its salt, as Base64; stored in UserPassword.
        /// </summary>
        public static string EncryptPwd(string pwd, string salt)
        {
            using (var sha = SHA256.Create())
            {
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(pwd + salt)));
            }
        }
    }
}
