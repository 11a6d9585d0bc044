using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.User;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CommonHelper.Win32API;
using prileno.vSIT2;

namespace CloudAdminCommon.User
{
    /// <summary>
    /// Logs the user on to the opened environment: sets the key that protects the stored
    /// passwords for the environment's protection, checks the password against the check value
    /// the environment keeps, and makes the user the thread's and the program's identity.
    /// </summary>
    public static class UserLogin
    {
        /// <summary>Check text sealed with the environment or user password in InternalSettings.ProtectionInfo.</summary>
        private const string PasswordCheckText = "MyPwdCheck";

        /// <summary>Set for a login from the command line.</summary>
        public static bool SilentLogin { get; set; }

        /// <summary>Set when a pass-through login failed because the environment needs a password.</summary>
        public static bool EnforcePwd { get; private set; }

        /// <summary>SID of the Windows account last logged on with other credentials.</summary>
        public static string LastSid { get; set; }

        /// <summary>
        /// Logs on with the account the program runs as; false (with EnforcePwd) when the
        /// environment needs a password or an internal user; false (without EnforcePwd) when the
        /// environment's data cannot be read, e.g. its database server does not answer.
        /// </summary>
        public static bool InitPassThrough()
        {
            EnvironmentProtectionTypes protection = EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection;
            EnforcePwd = protection == EnvironmentProtectionTypes.CustomPwd || protection == EnvironmentProtectionTypes.UserPassword;
            try
            {
                EnforcePwd = EnforcePwd || !string.IsNullOrEmpty(ConfigDataAccessor.InternalSettings.UPConfig);
                if (EnforcePwd)
                    return false;

                SetProtectionKey(protection, string.Empty);
                Establish(new vCCIdentity(true));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>The domains to log on to; without a Windows domain, this computer.</summary>
        public static List<DsDomainTrust> GetDomainList()
        {
            return new List<DsDomainTrust> { new DsDomainTrust { DnsDomainName = Environment.MachineName + " (local)", NetbiosDomainName = Environment.MachineName } };
        }

        /// <summary>
        /// Logs on: loginMethod 1 with the program's own user (vCCAuthType.LoginOwn), 0 with a
        /// Windows account (the one the program runs as when integrated or no name is given).
        /// OK on success; Cancel for a wrong password, an unknown user or a Windows logon this
        /// platform cannot check. saveLastLogin keeps the entries in the profile.
        /// </summary>
        public static DialogResult Login(IWin32Window owner, EnvironmentProtectionTypes protection, string username, string password, bool integrated,
            int loginMethod, string domainName, DsDomainTrust domain, List<DsDomainTrust> domainList, bool saveLastLogin)
        {
            try
            {
                InternalSettings settings = ConfigDataAccessor.InternalSettings;
                SetProtectionKey(protection, password);
                if (!string.IsNullOrEmpty(settings.ProtectionInfo) && (protection == EnvironmentProtectionTypes.CustomPwd || protection == EnvironmentProtectionTypes.UserPassword)
                    && vSecureIT2.GetClearTextPassword(Convert.FromBase64String(settings.ProtectionInfo)) != PasswordCheckText)
                    return DialogResult.Cancel;

                vCCIdentity identity;
                if (loginMethod == (int)vCCAuthType.LoginOwn)
                {
                    // the key of an internal user is its name and password
                    vSecureIT2.InitializeWithUserPwd(username, password);
                    if (string.IsNullOrEmpty(settings.UPConfig) || vSecureIT2.GetClearTextPassword(Convert.FromBase64String(settings.UPConfig)) != username)
                        return DialogResult.Cancel;
                    identity = new vCCIdentity(vCCAuthType.LoginOwn, true, username, string.Empty, password);
                }
                else if (integrated || string.IsNullOrEmpty(username))
                {
                    identity = new vCCIdentity(true);
                }
                else
                {
                    string logonDomain = domain != null ? domain.NetbiosDomainName : domainName;
                    ImpersonateUser logon = new ImpersonateUser(username, password);
                    logon.Impersonate();
                    logon.Undo();
                    identity = new vCCIdentity(vCCAuthType.Windows, true, username, logonDomain, password);
                }

                Establish(identity);

                if (saveLastLogin)
                {
                    ProfileAccessor.Profile.LastLoginUsername = username ?? string.Empty;
                    ProfileAccessor.Profile.LastLoginDomain = domainName ?? string.Empty;
                    ProfileAccessor.Profile.LastLoginType = loginMethod;
                    ProfileAccessor.Profile.LastLoginIntegrated = integrated;
                    ProfileAccessor.SaveProfile();
                }
                return DialogResult.OK;
            }
            catch (Exception ex)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages?.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Error, "Login", ex, false);
                return DialogResult.Cancel;
            }
        }

        private static void SetProtectionKey(EnvironmentProtectionTypes protection, string password)
        {
            if (protection == EnvironmentProtectionTypes.CustomPwd || protection == EnvironmentProtectionTypes.UserPassword)
                vSecureIT2.InitializeWithPwd(password ?? string.Empty);
            else if (protection == EnvironmentProtectionTypes.StandardPwd)
                vSecureIT2.InitializeWithStandardPwd();
            else
                vSecureIT2.Initialize();
        }

        private static void Establish(vCCIdentity identity)
        {
            Thread.CurrentPrincipal = new vCCPrincipal(identity);
            vCCUser.SetUserIdentity(identity);
            DataAccessor.SetUserIdByName(identity.FullName);
            if (ConfigDataAccessor.LogSettings.ActivateSecurityLog)
                DataAccessor.AddSecurityLogItem(identity.FullName, true, false);
        }
    }
}
