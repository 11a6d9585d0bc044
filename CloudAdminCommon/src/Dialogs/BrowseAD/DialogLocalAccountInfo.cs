using System;
using System.Security.Principal;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Dialogs.BrowseAD
{
    /// <summary>An account: its name, domain (or computer) and SID (empty when it could not be looked up).</summary>
    public class AccountInfo
    {
        public string DisplayName { get; set; }
        public string Domain { get; set; }
        public string Sid { get; set; }

        /// <summary>"DOMAIN\user" or "user@domain"; null when the text names no user.</summary>
        public static AccountInfo Parse(string account)
        {
            string text = (account ?? string.Empty).Trim();
            string user = text, domain = string.Empty;
            int slash = text.IndexOf('\\');
            int at = text.LastIndexOf('@');
            if (slash >= 0)
            {
                domain = text.Substring(0, slash);
                user = text.Substring(slash + 1);
            }
            else if (at >= 0)
            {
                user = text.Substring(0, at);
                domain = text.Substring(at + 1);
            }
            if (user.Length == 0 || user.IndexOfAny(new[] { '\\', '@' }) >= 0)
                return null;
            if (domain.Length == 0 || domain == ".")
                domain = Environment.MachineName;
            return new AccountInfo { DisplayName = user, Domain = domain, Sid = LookupSid(domain, user) };
        }

        /// <summary>The account's SID from the system, or empty where the system cannot tell (no Windows accounts).</summary>
        public static string LookupSid(string domain, string user)
        {
            try
            {
                return ((SecurityIdentifier)new NTAccount(domain, user).Translate(typeof(SecurityIdentifier))).Value;
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }
    }

    /// <summary>
    /// Asks for a local account ("COMPUTER\user", giving AccountInfo, null when the text names no
    /// user) or, for an internal user, just a user name (Username).
    /// </summary>
    public class DialogLocalAccountInfo : Office2007Form
    {
        private readonly bool m_LocalAccount;
        private readonly TextBoxX m_Name;

        public DialogLocalAccountInfo(bool localAccount)
        {
            m_LocalAccount = localAccount;
            TableLayoutPanel table = DialogLayout.Begin(this, localAccount ? "Local Account Details" : "Internal Username", 240);
            m_Name = DialogLayout.Row(table, localAccount ? "Account (COMPUTER\\user):" : "Username:", new TextBoxX());
            if (localAccount)
                m_Name.Text = Environment.MachineName + "\\";
            DialogLayout.Buttons(this, table, () => m_Name.Text.Trim().Length > 0);
        }

        public string Username
        {
            get { return m_Name.Text.Trim(); }
        }

        public AccountInfo AccountInfo
        {
            get { return m_LocalAccount ? AccountInfo.Parse(m_Name.Text) : null; }
        }
    }
}
