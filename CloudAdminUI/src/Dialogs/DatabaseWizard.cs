/*
 * Collects an environment name and the server, database, user and password of a MySQL-protocol
 * database, and turns them into a connection string with MySqlConnectionStringBuilder. The fields
 * are filled from an existing environment through CurrentEnvironment or from a pasted connection
 * string, and ConnectionString turns them back, so both conversions must treat the port the same
 * way. Check, handed to DialogLayout.Buttons, validates the fields and builds the resulting
 * EnvironmentData.
 */
using System;
using System.Windows.Forms;
using CloudAdminCommon.Config;
using CloudAdminCommon.Dialogs;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using MySqlConnector;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Adds (or edits) a database environment: its name and the MariaDB/MySQL database it works on
    /// (server[:port], database, user, password), kept as a connection string. CurrentEnvironment
    /// holds the result after OK.
    /// </summary>
    public class DatabaseWizard : Office2007Form
    {
        private readonly bool m_NewEnvironment;
        private readonly TextBoxX m_Name;
        private readonly TextBoxX m_Server;
        private readonly TextBoxX m_Database;
        private readonly TextBoxX m_User;
        private readonly TextBoxX m_Password;
        private readonly CheckBoxX m_ConnectAfterCreate;
        /// <summary>
        /// Null for a new environment until Check runs; Check reads it to keep the protection type
        /// of an edited environment.
        /// </summary>
        private EnvironmentData m_Environment;

        public DatabaseWizard(bool newEnvironment)
        {
            m_NewEnvironment = newEnvironment;
            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.DatabaseWizard_Title, 360);
            m_Name = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_EnvironmentName, new TextBoxX());
            m_Server = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_DatabaseServer, new TextBoxX());
            m_Database = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_DatabaseName, new TextBoxX());
            m_User = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_Username, new TextBoxX());
            m_Password = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_Password, new TextBoxX { UseSystemPasswordChar = true });
            FlowLayoutPanel buttons = DialogLayout.Row(table, null, new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, AutoSize = true });
            ButtonX test = new ButtonX { Text = Properties.Resources.DatabaseWizard_TestConnection, AutoSize = true };
            ButtonX paste = new ButtonX { Text = Properties.Resources.DatabaseWizard_PasteConnectionString, AutoSize = true };
            buttons.Controls.Add(test);
            buttons.Controls.Add(paste);
            m_ConnectAfterCreate = DialogLayout.Row(table, null, new CheckBoxX { Text = Properties.Resources.DatabaseWizard_ConnectAfterCreate, Checked = true, Visible = newEnvironment });
            DialogLayout.Buttons(this, table, Check);
            paste.Click += (s, e) =>
            {
                // Only text on the clipboard is parsed; it replaces the server, database, user and
                // password fields but leaves the name as it is.
                if (Clipboard.ContainsText())
                    ShowConnectionString(Clipboard.GetText());
            };
            test.Click += (s, e) => TestConnection();
        }

        /// <summary>The environment to edit (set before showing) and, after OK, the result.</summary>
        public EnvironmentData CurrentEnvironment
        {
            get { return m_Environment; }
            set
            {
                // The value must not be null, as its members are read at once; storing it first
                // lets Check keep its protection type.
                m_Environment = value;
                m_Name.Text = value.EnvironmentName;
                ShowConnectionString(value.ConnectionString);
            }
        }

        public bool ConnectAfterCreate
        {
            // When editing an environment this is false, even though the hidden box starts
            // checked.
            get { return m_NewEnvironment && m_ConnectAfterCreate.Checked; }
        }

        /// <summary>The connection string of the fields; the server may name its port as host:port.</summary>
        private string ConnectionString
        {
            get
            {
                MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder { Database = m_Database.Text.Trim(), UserID = m_User.Text.Trim(), Password = m_Password.Text };
                // Splits host and port: "dbhost:3307" gives server "dbhost" and port 3307, while
                // "dbhost" leaves the builder's default port. Text after the colon must parse as
                // an unsigned integer. The password is used as typed; the other fields are
                // trimmed.
                string[] server = m_Server.Text.Trim().Split(':');
                builder.Server = server[0];
                if (server.Length > 1)
                    builder.Port = Convert.ToUInt32(server[1]);
                return builder.ConnectionString;
            }
        }

        private void ShowConnectionString(string connectionString)
        {
            MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder(connectionString);
            // Reverses ConnectionString: the default port 3306 is left out and any other port is
            // appended, so port 3307 shows as "host:3307" and is read back to the same value.
            m_Server.Text = builder.Server + (builder.Port == 3306 ? string.Empty : ":" + builder.Port);
            m_Database.Text = builder.Database;
            m_User.Text = builder.UserID;
            m_Password.Text = builder.Password;
        }

        /// <summary>Connects to the database; an empty one gets the schema.</summary>
        private void TestConnection()
        {
            Exception ex = null;
            // Uses the values currently in the fields, whether or not Check has accepted them; on
            // failure the accessor's exception message is shown below the warning text.
            if (new CloudAdminDataAccess.DatabaseDataAccessor(ConnectionString).CheckDataSourceAvailable(ref ex))
                MessageBox.Show(this, Properties.Resources.DatabaseWizard_ConnectionCheckedSuccessful, Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            else
                DialogLayout.Warn(this, Properties.Resources.DatabaseWizard_DatabaseServer_CouldNotConnect + Environment.NewLine + Environment.NewLine + ex.Message);
        }

        private bool Check()
        {
            // User and password may stay empty; a blank name, server or database returns false and
            // leaves m_Environment unchanged.
            if (m_Name.Text.Trim().Length == 0 || m_Server.Text.Trim().Length == 0 || m_Database.Text.Trim().Length == 0)
                return false;
            // A new object replaces the edited one, so the caller's instance is not modified and
            // only name, type, protection and connection string reach the result; a new
            // environment gets StandardPwd.
            m_Environment = new EnvironmentData
            {
                EnvironmentName = m_Name.Text.Trim(),
                EnvironmentType = EnvironmentTypes.Database,
                EnvironmentProtection = m_Environment == null ? EnvironmentProtectionTypes.StandardPwd : m_Environment.EnvironmentProtection,
                ConnectionString = ConnectionString
            };
            return true;
        }
    }
}
