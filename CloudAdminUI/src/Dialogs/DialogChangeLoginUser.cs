/*
 * Builds a modal form that asks for new login credentials. For Windows authentication it adds an
 * integrated-login check box and a domain list; otherwise it shows only user name and password.
 * The controls are public so the caller reads the domain and the integrated flag directly, while
 * Username and Password return the text boxes as typed, untrimmed. OK closes the form without
 * checking the inputs.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.User;
using CloudAdminUI.Properties;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Asks for the user the program logs on with from now on: for vCCAuthType.Windows the
    /// Windows account (the current one when integrated), for LoginOwn a user name and password.
    /// </summary>
    public class DialogChangeLoginUser : Form
    {
        /// <summary>
        /// The ampersand access-key marker of the shared login text is removed from the check box
        /// label.
        /// </summary>
        public readonly CheckBox checkBoxIntegrated = new CheckBox { Text = Resources.Login_Integrated.Replace("&", string.Empty), AutoSize = true };
        public readonly ComboBox comboBoxDomain = new ComboBox { Dock = DockStyle.Fill };
        public readonly TextBox textBoxUser = new TextBox { Dock = DockStyle.Fill };
        public readonly TextBox textBoxPassword = new TextBox { Dock = DockStyle.Fill, UseSystemPasswordChar = true };

        public DialogChangeLoginUser(vCCAuthType authType)
        {
            Text = Resources.DialogChangeLoginUser_Title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(400, 190);

            bool windows = authType == vCCAuthType.Windows;
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(10) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            // Row indices are fixed, so without Windows authentication rows 0 and 3 stay empty and
            // the integrated box and the domain list never join the form; the caller then reads
            // them as unchecked and empty.
            if (windows)
                AddRow(table, 0, string.Empty, checkBoxIntegrated);
            AddRow(table, 1, Resources.Login_Username, textBoxUser);
            AddRow(table, 2, Resources.Login_Password, textBoxPassword);
            if (windows)
                AddRow(table, 3, Resources.Login_Domain, comboBoxDomain);

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40, Padding = new Padding(5) };
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            Button buttonOk = new Button { Text = CloudAdminResources.Resources.ButtonOK, DialogResult = DialogResult.OK };
            buttons.Controls.Add(buttonCancel);
            buttons.Controls.Add(buttonOk);
            Controls.Add(table);
            Controls.Add(buttons);
            AcceptButton = buttonOk;
            CancelButton = buttonCancel;

            // Domains are loaded for every authentication type, even when the list is not shown.
            comboBoxDomain.Items.AddRange(UserLogin.GetDomainList().ToArray());
            checkBoxIntegrated.CheckedChanged += (s, e) =>
            {
                // While integrated login is checked, user, password and domain are disabled, and
                // clearing it re-enables them; they start enabled because the box starts
                // unchecked.
                textBoxUser.Enabled = textBoxPassword.Enabled = comboBoxDomain.Enabled = !checkBoxIntegrated.Checked;
            };
        }

        public string Username
        {
            get { return textBoxUser.Text; }
        }

        public string Password
        {
            get { return textBoxPassword.Text; }
        }

        private static void AddRow(TableLayoutPanel table, int row, string label, Control control)
        {
            // The label goes into the fixed 120-pixel column 0 and the control into column 1,
            // which takes the remaining width.
            table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left }, 0, row);
            table.Controls.Add(control, 1, row);
        }
    }
}
