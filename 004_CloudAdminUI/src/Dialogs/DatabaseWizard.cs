using System.Windows.Forms;
using CloudAdminCommon.Config;
using CloudAdminCommon.Dialogs;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Adds (or edits) a database environment: its name and the connection string of the
    /// database. CurrentEnvironment holds the result after OK.
    /// </summary>
    public class DatabaseWizard : Office2007Form
    {
        private readonly bool m_NewEnvironment;
        private readonly TextBoxX m_Name;
        private readonly TextBoxX m_ConnectionString;
        private readonly CheckBoxX m_ConnectAfterCreate;
        private EnvironmentData m_Environment;

        public DatabaseWizard(bool newEnvironment)
        {
            m_NewEnvironment = newEnvironment;
            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.DatabaseWizard_Title, 360);
            m_Name = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_EnvironmentName, new TextBoxX());
            m_ConnectionString = DialogLayout.Row(table, Properties.Resources.DatabaseWizard_AccessConnectionString, new TextBoxX { Multiline = true, Height = 60 });
            ButtonX paste = DialogLayout.Row(table, null, new ButtonX { Text = Properties.Resources.DatabaseWizard_PasteConnectionString, AutoSize = true });
            paste.Dock = DockStyle.None;
            paste.Anchor = AnchorStyles.Right;
            m_ConnectAfterCreate = DialogLayout.Row(table, null, new CheckBoxX { Text = Properties.Resources.DatabaseWizard_ConnectAfterCreate, Checked = true, Visible = newEnvironment });
            DialogLayout.Buttons(this, table, Check);
            paste.Click += (s, e) =>
            {
                if (Clipboard.ContainsText())
                    m_ConnectionString.Text = Clipboard.GetText();
            };
        }

        /// <summary>The environment to edit (set before showing) and, after OK, the result.</summary>
        public EnvironmentData CurrentEnvironment
        {
            get { return m_Environment; }
            set
            {
                m_Environment = value;
                m_Name.Text = value.EnvironmentName;
                m_ConnectionString.Text = value.ConnectionString;
            }
        }

        public bool ConnectAfterCreate
        {
            get { return m_NewEnvironment && m_ConnectAfterCreate.Checked; }
        }

        private bool Check()
        {
            if (m_Name.Text.Trim().Length == 0 || m_ConnectionString.Text.Trim().Length == 0)
                return false;
            m_Environment = new EnvironmentData
            {
                EnvironmentName = m_Name.Text.Trim(),
                EnvironmentType = EnvironmentTypes.Database,
                EnvironmentProtection = m_Environment == null ? EnvironmentProtectionTypes.StandardPwd : m_Environment.EnvironmentProtection,
                ConnectionString = m_ConnectionString.Text.Trim()
            };
            return true;
        }
    }
}
