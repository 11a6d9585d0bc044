using System;
using System.Collections.Generic;
using System.Threading;
using System.Xml.Linq;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminAPI.User;
using CloudAdminCommon.User;
using prileno.vSIT2;

namespace CloudAdminCommon.Access
{
    /// <summary>The start switches, the login user and the switch between online and offline work.</summary>
    public static partial class DataAccessor
    {
        private static string m_StartEnvironment;
        private static List<KeyValuePair<IPropertiesItemData, Dictionary<XElement, string>>> m_PasswordsInClearText;

        /// <summary>/passthrough:true|false was given; StartPassThrough holds its value.</summary>
        public static bool StartPassThroughArgs { get; set; }
        public static bool StartPassThrough { get; set; }

        /// <summary>The environment was given on the command line.</summary>
        public static bool StartEnvironmentCommandLine { get; set; }

        /// <summary>Saved toolbar layouts are ignored at the next main window start (/resetlayout).</summary>
        public static bool ResetUserLayout { get; set; }

        /// <summary>Set while the extension plug-ins initialise at a command-line start.</summary>
        public static bool StartUpCache { get; set; }

        /// <summary>The environment named by /instance; naming a listed one makes it this start's environment.</summary>
        public static string StartEnvironment
        {
            get { return m_StartEnvironment; }
            set
            {
                m_StartEnvironment = value;
                if (!string.IsNullOrEmpty(value))
                    EnvironmentAccessor.StartInstance(value);
            }
        }

        /// <summary>
        /// The console user of that name becomes the current user; one the environment does not
        /// know yet is added where it keeps users (a database), else the user is Guid.Empty.
        /// </summary>
        public static void SetUserIdByName(string name)
        {
            ConsoleUser user = (ConsoleUserGetAll() ?? new List<ConsoleUser>()).Find(cp => string.Equals(FullName(cp), name, StringComparison.OrdinalIgnoreCase));
            if (user != null)
            {
                UserId = user.Id;
                return;
            }
            int slash = name.IndexOf('\\');
            UserId = m_DataAccessor.InitializeUser(name.Substring(slash + 1), slash < 0 ? string.Empty : name.Substring(0, slash), string.Empty, 0);
            m_Cache.ConsoleUsersLoaded = false;
        }

        /// <summary>While offline, the logged-on user's id is looked up in the offline copy.</summary>
        public static void SetOfflineUserId()
        {
            IUserIdentity identity = vCCUser.GetUserIdentity();
            if (identity != null)
                SetUserIdByName(identity.FullName);
        }

        /// <summary>
        /// The user logs on under another name from now on: AlreadyExists when another console
        /// user has that name. The principal (Windows) or an identity of the program's own user
        /// (loginOwn) becomes the current one.
        /// </summary>
        public static ChangeLoginUserResult ChangeLoginUser(string name, vCCPrincipal principal, bool loginOwn)
        {
            try
            {
                if ((ConsoleUserGetAll() ?? new List<ConsoleUser>()).Exists(cp => cp.Id != UserId && string.Equals(FullName(cp), name, StringComparison.OrdinalIgnoreCase)))
                    return ChangeLoginUserResult.AlreadyExists;

                if (principal == null)
                    principal = new vCCPrincipal(new vCCIdentity(loginOwn ? vCCAuthType.LoginOwn : vCCAuthType.Windows, true, name, string.Empty, string.Empty));
                Thread.CurrentPrincipal = principal;
                vCCUser.SetUserIdentity((IUserIdentity)principal.Identity);
                return ChangeLoginUserResult.Success;
            }
            catch (Exception)
            {
                return ChangeLoginUserResult.FailureUnknown;
            }
        }

        /// <summary>
        /// Before the key that protects stored passwords changes: reads every stored password
        /// (the Password elements of the property sets) in clear text. Passwords sealed under
        /// another key stay as they are.
        /// </summary>
        public static bool ChangeLoginPwdBefore()
        {
            m_PasswordsInClearText = new List<KeyValuePair<IPropertiesItemData, Dictionary<XElement, string>>>();
            foreach (IPropertiesItemData data in PropertiesGetAll())
            {
                if (string.IsNullOrEmpty(data.XmlData) || data.XmlData.IndexOf("<Password>", StringComparison.Ordinal) < 0)
                    continue;
                XDocument xml = XDocument.Parse(data.XmlData);
                Dictionary<XElement, string> passwords = new Dictionary<XElement, string>();
                foreach (XElement element in xml.Descendants("Password"))
                {
                    byte[] sealedPassword;
                    try
                    {
                        sealedPassword = Convert.FromBase64String(element.Value);
                    }
                    catch (FormatException)
                    {
                        continue;
                    }
                    string clearText = vSecureIT2.GetClearTextPassword(sealedPassword);
                    if (sealedPassword.Length > 0 && clearText.Length > 0)
                        passwords.Add(element, clearText);
                }
                if (passwords.Count > 0)
                    m_PasswordsInClearText.Add(new KeyValuePair<IPropertiesItemData, Dictionary<XElement, string>>(data, passwords));
            }
            return true;
        }

        /// <summary>After the key changed: seals the passwords read before with the new key and stores them.</summary>
        public static void ChangeLoginPwdAfter()
        {
            if (m_PasswordsInClearText == null)
                return;
            foreach (KeyValuePair<IPropertiesItemData, Dictionary<XElement, string>> entry in m_PasswordsInClearText)
            {
                XDocument xml = null;
                foreach (KeyValuePair<XElement, string> password in entry.Value)
                {
                    password.Key.Value = Convert.ToBase64String(vSecureIT2.SetClearTextPassword(password.Value));
                    xml = password.Key.Document;
                }
                PropertiesSet(new PropertiesItemData { ItemId = entry.Key.ItemId, PropertiesId = entry.Key.PropertiesId, UserId = entry.Key.UserId, XmlData = xml.Declaration + xml.ToString() });
            }
            m_PasswordsInClearText = null;
        }

        /// <summary>Writes a logon or logoff of the user to the security log.</summary>
        public static bool AddSecurityLogItem(string username, bool logon, bool logoff)
        {
            return LogsAdd(new LogItem
            {
                LogType = LogTypes.Security,
                Username = username,
                Computername = Environment.MachineName,
                Details = logon ? "Logon" : logoff ? "Logoff" : string.Empty
            });
        }

        /// <summary>Nothing to prepare: the session watcher of this platform has no session source.</summary>
        public static void InitializeSessionWatcher()
        {
        }

        /// <summary>Copies the current data to the offline file and works on it from now on.</summary>
        public static void SwitchToOffline()
        {
            SaveCurrentDataToOfflineFile();
            InitializeOfflineData();
        }

        /// <summary>
        /// Opens the environment again; true when its data source answers, else the offline copy
        /// is opened again and offline work goes on.
        /// </summary>
        public static bool TryReconnectFromOffline()
        {
            Offline = false;
            Exception ex = null;
            if (Initialize(string.Empty) && m_DataAccessor.CheckDataSourceAvailable(ref ex))
                return true;
            Offline = true;
            Initialize(string.Empty);
            return false;
        }

        private static string FullName(ConsoleUser user)
        {
            return string.IsNullOrEmpty(user.Domain) ? user.Username : user.Domain + "\\" + user.Username;
        }
    }
}
