/*
 * Shows a modal login form whose three text boxes start with the given values and are read-only
 * unless their flag is set in activeFields. OK and Cancel close the form through their
 * DialogResult, and the caller reads Username, Password and Domain afterward.
 */
using System;
using System.Windows.Forms;

namespace PlugInHttp.Dialogs
{
    /// <summary>
    /// Asks for the credentials of a web connection. Only the fields named in ActiveFields can be
    /// edited; the others show the value given.
    /// </summary>
    public class LoginDialog : Form
    {
        /// <summary>
        /// The values are powers of two so they combine with |. For example, Username | Password is
        /// 3 and leaves only Domain read-only.
        /// </summary>
        [Flags]
        public enum ActiveFields
        {
            Username = 1,
            Password = 2,
            Domain = 4
        }

        private readonly TextBox textBoxUsername = new TextBox { Dock = DockStyle.Fill };
        private readonly TextBox textBoxPassword = new TextBox { Dock = DockStyle.Fill, UseSystemPasswordChar = true };
        private readonly TextBox textBoxDomain = new TextBox { Dock = DockStyle.Fill };

        public LoginDialog(string username, string password, string domain, ActiveFields activeFields)
        {
            // Null inputs become empty strings, so the properties never return null.
            textBoxUsername.Text = username ?? string.Empty;
            textBoxPassword.Text = password ?? string.Empty;
            textBoxDomain.Text = domain ?? string.Empty;
            // Each box is checked against its own bit. With activeFields 3, 3 & 1 is 1, so the
            // user name stays editable, and 3 & 4 is 0, so the domain is read-only.
            textBoxUsername.ReadOnly = (activeFields & ActiveFields.Username) == 0;
            textBoxPassword.ReadOnly = (activeFields & ActiveFields.Password) == 0;
            textBoxDomain.ReadOnly = (activeFields & ActiveFields.Domain) == 0;

            // Setting DialogResult on the buttons closes a modal ShowDialog with that result, so
            // no click handlers are needed.
            Button buttonOk = new Button { Text = CloudAdminResources.Resources.ButtonOK, DialogResult = DialogResult.OK };
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.AddRange(new Control[] { buttonCancel, buttonOk });

            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(8) };
            // The first column sizes to the widest label and the second column takes the remaining
            // width.
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            table.Controls.Add(new Label { Text = "User name:", AutoSize = true, Anchor = AnchorStyles.Left }, 0, 0);
            table.Controls.Add(textBoxUsername, 1, 0);
            table.Controls.Add(new Label { Text = "Password:", AutoSize = true, Anchor = AnchorStyles.Left }, 0, 1);
            table.Controls.Add(textBoxPassword, 1, 1);
            table.Controls.Add(new Label { Text = "Domain:", AutoSize = true, Anchor = AnchorStyles.Left }, 0, 2);
            table.Controls.Add(textBoxDomain, 1, 2);
            table.Controls.Add(buttons, 0, 3);
            // The button row spans both columns, so its right-to-left flow lines up with the right
            // edge of the text boxes.
            table.SetColumnSpan(buttons, 2);

            Text = "Login";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(340, 150);
            // Enter triggers OK and Esc triggers Cancel.
            AcceptButton = buttonOk;
            CancelButton = buttonCancel;
            Controls.Add(table);
        }

        /// <summary>
        /// For a read-only field this returns the given value, or empty if that value was null.
        /// </summary>
        public string Username
        {
            get { return textBoxUsername.Text; }
        }

        public string Password
        {
            get { return textBoxPassword.Text; }
        }

        public string Domain
        {
            get { return textBoxDomain.Text; }
        }
    }
}
