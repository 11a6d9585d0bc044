/*
 * Shows two masked boxes and lets OK close only when Check accepts them; NewPassword then gives
 * the first box's text.
 */
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>Asks for a new password twice; NewPassword holds it after OK.</summary>
    public class DialogChangePwd : Office2007Form
    {
        private readonly TextBoxX m_Password;
        private readonly TextBoxX m_Confirm;

        public DialogChangePwd()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, "Change Password", 220);
            m_Password = DialogLayout.Row(table, "New password:", new TextBoxX { UseSystemPasswordChar = true });
            m_Confirm = DialogLayout.Row(table, "Confirm password:", new TextBoxX { UseSystemPasswordChar = true });
            DialogLayout.Buttons(this, table, Check);
        }

        /// <summary>False makes OK refuse an empty password.</summary>
        public bool AllowEmptyPwd { get; set; } = true;

        public string NewPassword
        {
            get { return m_Password.Text; }
        }

        /// <summary>
        /// Returning false keeps the dialog open after a warning. An empty password passes unless
        /// AllowEmptyPwd is false. The two texts must match exactly, case and spaces included, so
        /// "abc" and "abc " are refused.
        /// </summary>
        private bool Check()
        {
            if (!AllowEmptyPwd && m_Password.Text.Length == 0)
            {
                DialogLayout.Warn(this, "Please enter a password.");
                return false;
            }
            if (m_Password.Text != m_Confirm.Text)
            {
                DialogLayout.Warn(this, "The passwords do not match.");
                return false;
            }
            return true;
        }
    }
}
