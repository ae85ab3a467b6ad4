/*
 * Serializable enum giving a user's login state fixed numeric values.
 */
using System;

namespace ZalriVo.User
{
    [Serializable]
    public enum UserLoginStateLevel
    {
        /// <summary>
        /// Zero, so an unset or default value reads as logged off.
        /// </summary>
        UserLoginOff = 0,

        UserLoginOn= 1,
    }
}
