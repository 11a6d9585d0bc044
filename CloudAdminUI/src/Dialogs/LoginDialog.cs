/*
 * Builds the login form in code: a two-column table of labelled rows above a right-to-left button
 * bar. The constructor prefills every field, taking the command line first and the saved profile
 * second, and then wires the login-type combo and the integrated checkbox to EnableFields, which
 * decides which inputs are editable. The login button has no DialogResult of its own, so the form
 * stays open until buttonLogin_Click has opened the data file if needed and UserLogin.Login has
 * returned OK. m_Domains is read once and serves both as the domain list and as an argument to the
 * login.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CloudAdminCommon.User;
using CloudAdminUI.Properties;
using CommonHelper.Win32API;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Logs the user on to the opened environment: with the Windows account or with a user name
    /// and password, prefilled from the command line and the last login. OK after a successful
    /// login, Retry to choose another environment, Cancel to stop. When the environment's data
    /// file refused the empty password (DataAccessor.WrongPwd), the password opens it first.
    /// </summary>
    public class LoginDialog : Form
    {
        /// <summary>
        /// A field initializer, so it is filled before the constructor body adds it to
        /// comboBoxDomain.
        /// </summary>
        private readonly List<DsDomainTrust> m_Domains = UserLogin.GetDomainList();
        private readonly ComboBox comboBoxLoginType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Fill };
        /// <summary>
        /// The ampersand is stripped because this text is reused as the first login-type entry,
        /// where it would show literally.
        /// </summary>
        private readonly CheckBox checkBoxIntegrated = new CheckBox { Text = Resources.Login_Integrated.Replace("&", string.Empty), AutoSize = true };
        private readonly TextBox textBoxUser = new TextBox { Dock = DockStyle.Fill };
        private readonly TextBox textBoxPassword = new TextBox { Dock = DockStyle.Fill, UseSystemPasswordChar = true };
        private readonly ComboBox comboBoxDomain = new ComboBox { Dock = DockStyle.Fill };

        public LoginDialog(bool allowEnvironmentChange, CmdLineArguments args)
        {
            Text = ProgramName.Fullname;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(420, 250);

            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(10) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 140));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            Label header = new Label { Text = Resources.Login_Header, AutoSize = true };
            table.Controls.Add(header, 0, 0);
            table.SetColumnSpan(header, 2);
            AddRow(table, 1, Resources.Login_Environment, new Label { Text = EnvironmentAccessor.CurrentEnvironment == null ? string.Empty : EnvironmentAccessor.CurrentEnvironment.EnvironmentName, AutoSize = true });
            AddRow(table, 2, Resources.Login_LoginType, comboBoxLoginType);
            AddRow(table, 3, string.Empty, checkBoxIntegrated);
            AddRow(table, 4, Resources.Login_Username, textBoxUser);
            AddRow(table, 5, Resources.Login_Password, textBoxPassword);
            AddRow(table, 6, Resources.Login_Domain, comboBoxDomain);

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40, Padding = new Padding(5) };
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            Button buttonLogin = new Button { Text = Resources.ButtonLogin };
            buttonLogin.Click += buttonLogin_Click;
            buttons.Controls.Add(buttonCancel);
            buttons.Controls.Add(buttonLogin);
            if (allowEnvironmentChange)
                buttons.Controls.Add(new Button { Text = Resources.Login_Environment.TrimEnd(':') + "...", DialogResult = DialogResult.Retry, AutoSize = true });
            Controls.Add(table);
            Controls.Add(buttons);
            // Enter runs buttonLogin_Click rather than closing the form, since the login button
            // sets no DialogResult itself.
            AcceptButton = buttonLogin;
            CancelButton = buttonCancel;

            comboBoxLoginType.Items.Add(checkBoxIntegrated.Text);
            comboBoxLoginType.Items.Add(Resources.Login_Username.TrimEnd(':') + " / " + Resources.Login_Password.TrimEnd(':'));
            comboBoxDomain.Items.AddRange(m_Domains.ToArray());

            // The profile value is overridden only by a command-line method of exactly "0" or "1";
            // any other argument is ignored.
            int loginType = ProfileAccessor.Profile.LastLoginType;
            if (args != null && (args.LoginMethod == "0" || args.LoginMethod == "1"))
                loginType = Convert.ToInt32(args.LoginMethod);
            // Only LoginOwn (1) selects the second entry; a stored 2 (UserUnknown), for example,
            // falls back to the Windows entry.
            comboBoxLoginType.SelectedIndex = loginType == (int)vCCAuthType.LoginOwn ? 1 : 0;
            textBoxUser.Text = args != null && !string.IsNullOrEmpty(args.LoginUsername) ? args.LoginUsername : ProfileAccessor.Profile.LastLoginUsername;
            // Must run after the user name is filled: an empty user box always starts with
            // integrated login checked, whatever the arguments and profile say.
            checkBoxIntegrated.Checked = (args != null && args.LoginIntegrated) || ProfileAccessor.Profile.LastLoginIntegrated || string.IsNullOrEmpty(textBoxUser.Text);
            // The password comes only from the command line and is never restored from the
            // profile.
            textBoxPassword.Text = args != null && args.LoginPassword != null ? args.LoginPassword : string.Empty;
            comboBoxDomain.Text = args != null && !string.IsNullOrEmpty(args.LoginDomain) ? args.LoginDomain : ProfileAccessor.Profile.LastLoginDomain;

            // The handlers are attached after prefilling so the assignments above do not trigger
            // them; the explicit call then brings the fields into line once.
            comboBoxLoginType.SelectedIndexChanged += (s, e) => EnableFields();
            checkBoxIntegrated.CheckedChanged += (s, e) => EnableFields();
            EnableFields();
        }

        /// <summary>The login is asked for while working offline; the title says so.</summary>
        public bool StartOffline
        {
            set { Text = ProgramName.Fullname + (value ? " (" + Resources.Login_ConnectOffline.Replace("&", string.Empty) + ")" : string.Empty); }
        }

        private static void AddRow(TableLayoutPanel table, int row, string label, Control control)
        {
            table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left }, 0, row);
            table.Controls.Add(control, 1, row);
        }

        private void EnableFields()
        {
            // Index 0 is the Windows entry. With it and integrated checked, user and domain are
            // disabled; with own login, the user box is enabled and the domain is disabled. The
            // password box is left enabled in every case.
            bool windows = comboBoxLoginType.SelectedIndex == 0;
            checkBoxIntegrated.Visible = windows;
            bool credentials = !windows || !checkBoxIntegrated.Checked;
            textBoxUser.Enabled = credentials;
            comboBoxDomain.Enabled = windows && credentials;
        }

        private void buttonLogin_Click(object sender, EventArgs e)
        {
            // A data file that refused the empty password is opened with the typed password first;
            // on failure the dialog stays open for another try.
            if (DataAccessor.WrongPwd && !DataAccessor.Initialize(textBoxPassword.Text))
            {
                MessageBox.Show(this, Resources.Login_Failed_WrongPassword, Resources.Login_Failed_Header, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The combo index maps to the numeric auth type; integrated applies only to Windows
            // logins.
            int method = comboBoxLoginType.SelectedIndex == 1 ? (int)vCCAuthType.LoginOwn : (int)vCCAuthType.Windows;
            bool integrated = method == (int)vCCAuthType.Windows && checkBoxIntegrated.Checked;
            // The domain is passed both as typed text and as the selected trust, which is null
            // when the text matches no list item.
            if (UserLogin.Login(this, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection, textBoxUser.Text, textBoxPassword.Text, integrated, method,
                comboBoxDomain.Text, comboBoxDomain.SelectedItem as DsDomainTrust, m_Domains, true) != DialogResult.OK)
            {
                MessageBox.Show(this, Resources.Login_Failed_WrongPassword, Resources.Login_Failed_Header, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
