using System;
using System.Text;
using CommonHelper.Helper;

namespace prileno.vSIT2
{
    /// <summary>
    /// Protects the passwords stored in item properties. One Initialize variant chooses the key
    /// for the protection mode in force (the Windows account, a standard password, an environment
    /// password, an internal user with password, or a user's SID); until one is called the
    /// standard password applies. SetClearTextPassword encrypts with AES-256 and an HMAC under
    /// that key; GetClearTextPassword gives the text back, or an empty string for no data or data
    /// sealed under another key.
    /// </summary>
    public static class vSecureIT2
    {
        private const string StandardPassword = "prileno.vSIT2.StandardPassword";
        private static readonly byte[] Salt = Encoding.UTF8.GetBytes("prileno.vSIT2.KeySalt");
        private static byte[] s_Key = CryptoHelper.DeriveKey(StandardPassword, Salt);

        /// <summary>Key bound to the logged-on account.</summary>
        public static void Initialize()
        {
            SetKey("account:" + Environment.UserDomainName + "\\" + Environment.UserName);
        }

        public static void InitializeWithStandardPwd()
        {
            SetKey(StandardPassword);
        }

        public static void InitializeWithPwd(string password)
        {
            SetKey("password:" + password);
        }

        public static void InitializeWithUserPwd(string username, string password)
        {
            SetKey("user:" + username + "\n" + password);
        }

        public static void InitializeUntrustedUser(byte[] sid)
        {
            SetKey("sid:" + Convert.ToBase64String(sid ?? new byte[0]));
        }

        public static byte[] SetClearTextPassword(string clearText)
        {
            return CryptoHelper.Seal(Encoding.UTF8.GetBytes(clearText ?? string.Empty), s_Key);
        }

        public static string GetClearTextPassword(byte[] data)
        {
            if (data == null || data.Length == 0)
                return string.Empty;

            byte[] plain = CryptoHelper.Open(data, 0, s_Key);
            return plain == null ? string.Empty : Encoding.UTF8.GetString(plain);
        }

        private static void SetKey(string secret)
        {
            s_Key = CryptoHelper.DeriveKey(secret, Salt);
        }
    }
}
