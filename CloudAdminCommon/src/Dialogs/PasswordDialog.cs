/*
 * Asks for a password in a masked box, with a second box that must match when confirmPassword is
 * set; OK closes only when Check passes.
 */
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>Asks for a password (twice when confirmPassword); Password holds it after OK.</summary>
    public class PasswordDialog : Office2007Form
    {
        private readonly TextBoxX m_Password;
        private readonly TextBoxX m_Confirm;

        public PasswordDialog(bool confirmPassword)
        {
            TableLayoutPanel table = DialogLayout.Begin(this, "Password", 240);
            m_Password = DialogLayout.Row(table, "Password:", new TextBoxX { UseSystemPasswordChar = true });
            // Without confirmation m_Confirm stays null, and Check uses that to skip the match
            // test.
            if (confirmPassword)
                m_Confirm = DialogLayout.Row(table, "Confirm password:", new TextBoxX { UseSystemPasswordChar = true });
            DialogLayout.Buttons(this, table, Check);
        }

        /// <summary>The dialog's title, e.g. which credentials the password is for.</summary>
        public string CustomTitle
        {
            // Replaces the "Password" title set by DialogLayout.Begin.
            get { return Text; }
            set { Text = value; }
        }

        public string Password
        {
            get { return m_Password.Text; }
        }

        /// <summary>
        /// Empty passwords pass; only a mismatch, compared exactly, keeps the dialog open.
        /// </summary>
        private bool Check()
        {
            if (m_Confirm != null && m_Confirm.Text != m_Password.Text)
            {
                DialogLayout.Warn(this, "The passwords do not match.");
                return false;
            }
            return true;
        }
    }
}
