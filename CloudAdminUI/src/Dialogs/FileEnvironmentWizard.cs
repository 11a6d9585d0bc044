/*
 * Collects the name, data file and protection type of a file environment and, on OK, validates
 * them and builds an EnvironmentData. Check rejects empty fields and names taken by another
 * environment, accepts an existing file unless SettingsHelper finds it invalid, and otherwise
 * creates the file through CreateFile. The environment password lives only in m_Password, filled
 * by SetPassword and used only when creating the file. Callers set CurrentEnvironment before
 * showing the form to edit, and read it and ConnectAfterCreate afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using CloudAdminCommon.Config;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminDataAccess;
using CommonUIHelper.KeyValue;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Adds (or edits) a file-based environment: its name, data file and protection. A new
    /// environment's file is created when it does not exist yet (with the environment password
    /// when that protection is chosen); an existing file must be an environment file.
    /// CurrentEnvironment holds the result after OK.
    /// </summary>
    public class FileEnvironmentWizard : Office2007Form
    {
        /// <summary>
        /// Decides whether the password button and the connect-after-create box are offered.
        /// </summary>
        private readonly bool m_NewEnvironment;
        private readonly List<EnvironmentData> m_AllEnvironments;
        private readonly TextBoxX m_Name;
        private readonly TextBoxX m_File;
        private readonly ComboBoxEx m_Protection;
        private readonly LabelX m_ProtectionDetails;
        private readonly ButtonX m_SetPassword;
        private readonly CheckBoxX m_ConnectAfterCreate;
        private EnvironmentData m_Environment;
        /// <summary>
        /// Never part of the result; only passed to FileDataAccessor when a new file is created
        /// with CustomPwd protection.
        /// </summary>
        private string m_Password = string.Empty;

        public FileEnvironmentWizard(bool newEnvironment, List<EnvironmentData> allEnvironments)
        {
            m_NewEnvironment = newEnvironment;
            // A null list is treated as empty, so every name counts as unused.
            m_AllEnvironments = allEnvironments ?? new List<EnvironmentData>();

            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.FileEnvironmentWizard_Title, 320);
            m_Name = DialogLayout.Row(table, Properties.Resources.FileEnvironment_EnvironmentName, new TextBoxX());
            m_File = DialogLayout.Row(table, Properties.Resources.FileEnvironment_FileLocation, new TextBoxX());
            ButtonX browse = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonBrowse, AutoSize = true });
            browse.Dock = DockStyle.None;
            browse.Anchor = AnchorStyles.Right;
            // Items carry the EnvironmentProtectionTypes value as Key and show Value; Protection
            // casts the key back.
            m_Protection = DialogLayout.Row(table, Properties.Resources.FileEnvironment_ProtectMode, new ComboBoxEx { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Value" });
            m_Protection.Items.Add(new KeyValueIntString((int)EnvironmentProtectionTypes.StandardPwd, Properties.Resources.ProtectionType_StandardPassword));
            m_Protection.Items.Add(new KeyValueIntString((int)EnvironmentProtectionTypes.CustomPwd, Properties.Resources.ProtectionType_EnvironmentPassword));
            m_Protection.Items.Add(new KeyValueIntString((int)EnvironmentProtectionTypes.UserPassword, Properties.Resources.ProtectionType_UsernamePassword));
            m_Protection.Items.Add(new KeyValueIntString((int)EnvironmentProtectionTypes.UserAccount, Properties.Resources.ProtectionType_WindowsAccount));
            m_Protection.SelectedIndex = 0;
            m_SetPassword = DialogLayout.Row(table, null, new ButtonX { Text = Properties.Resources.FileEnvironment_ProtectPassword, AutoSize = true });
            m_SetPassword.Dock = DockStyle.None;
            m_SetPassword.Anchor = AnchorStyles.Right;
            m_ProtectionDetails = DialogLayout.Row(table, null, new LabelX { WordWrap = true, Height = 64 });
            m_ConnectAfterCreate = DialogLayout.Row(table, null, new CheckBoxX { Text = Properties.Resources.FileEnvironment_ConnectAfterCreate, Checked = true, Visible = newEnvironment });
            DialogLayout.Buttons(this, table, Check);

            browse.Click += (s, e) => Browse();
            m_Protection.SelectedIndexChanged += (s, e) => ProtectionChanged();
            m_SetPassword.Click += (s, e) => SetPassword();
            // Called once so the details text and button state match the initial selection.
            ProtectionChanged();
        }

        /// <summary>The environment to edit (set before showing) and, after OK, the result.</summary>
        public EnvironmentData CurrentEnvironment
        {
            get { return m_Environment; }
            // Copies the environment into the fields, so value must not be null. The object is
            // kept so that Check lets the environment keep its own name.
            set
            {
                m_Environment = value;
                m_Name.Text = value.EnvironmentName;
                m_File.Text = value.ConnectionString;
                KeyValueComboHelper.SetComboIndexKeyString(m_Protection, (int)value.EnvironmentProtection);
            }
        }

        public bool ConnectAfterCreate
        {
            // False when editing, even though the hidden box stays checked.
            get { return m_NewEnvironment && m_ConnectAfterCreate.Checked; }
        }

        private EnvironmentProtectionTypes Protection
        {
            get { return (EnvironmentProtectionTypes)((KeyValueIntString)m_Protection.SelectedItem).Key; }
        }

        private void ProtectionChanged()
        {
            // A password can be set only for a new environment with environment-password
            // protection.
            m_SetPassword.Enabled = Protection == EnvironmentProtectionTypes.CustomPwd && m_NewEnvironment;
            switch (Protection)
            {
                case EnvironmentProtectionTypes.CustomPwd:
                    m_ProtectionDetails.Text = Properties.Resources.FileEnvironment_DetailsProtectEnvironmentPassword;
                    break;
                case EnvironmentProtectionTypes.UserPassword:
                    m_ProtectionDetails.Text = Properties.Resources.FileEnvironment_DetailsProtectPassword;
                    break;
                case EnvironmentProtectionTypes.UserAccount:
                    m_ProtectionDetails.Text = Properties.Resources.FileEnvironment_DetailsProtectWindowsSID;
                    break;
                default:
                    m_ProtectionDetails.Text = Properties.Resources.FileEnvironment_DetailsProtectStandard;
                    break;
            }
        }

        private void Browse()
        {
            using (SaveFileDialog dialog = new SaveFileDialog { Filter = Properties.Resources.ExportWizard_FileFilter_RDE + "|*.*|*.*", OverwritePrompt = false, FileName = m_File.Text })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    m_File.Text = dialog.FileName;
                    // Only fills an empty name: choosing Lab.rde suggests Lab.
                    if (m_Name.Text.Length == 0)
                        m_Name.Text = Path.GetFileNameWithoutExtension(dialog.FileName);
                }
            }
        }

        private void SetPassword()
        {
            // The dialog refuses empty passwords; a cancel keeps the previous m_Password.
            DialogChangePwd dialog = new DialogChangePwd { AllowEmptyPwd = false };
            if (dialog.ShowDialog(this) == DialogResult.OK)
                m_Password = dialog.NewPassword;
        }

        private bool Check()
        {
            string name = m_Name.Text.Trim();
            string file = m_File.Text.Trim();
            if (name.Length == 0 || file.Length == 0)
                return false;
            string oldName = m_Environment == null ? null : m_Environment.EnvironmentName;
            // The environment's own current name is allowed. Example: editing Lab and keeping Lab
            // passes although the list contains Lab; renaming it to an existing Test fails.
            if (name != oldName && m_AllEnvironments.Exists(cp => cp.EnvironmentName == name))
            {
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.EnvironmentManager_DuplicateName, Properties.Resources.EnvironmentManager_DuplicateNameDetails, eTaskDialogButton.Ok));
                return false;
            }

            // Relative paths resolve against the process's current directory; the full path is
            // what gets stored.
            file = Path.GetFullPath(file);
            if (File.Exists(file))
            {
                string internalSettings = null;
                // Only an Invalid result refuses the file; the settings text returned through ref
                // is not used here.
                if (SettingsHelper.CheckSettingsFile(file, ref internalSettings) == CheckSettingsTypes.Invalid)
                {
                    TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.FileEnvironmentWizard_FileNotValidTitle, Properties.Resources.FileEnvironmentWizard_CreateFileExistsInvalid, eTaskDialogButton.Ok));
                    return false;
                }
            }
            else if (!CreateFile(file))
                return false;

            // A fresh object is built from these four fields; nothing else from the environment
            // passed in through CurrentEnvironment is carried over.
            m_Environment = new EnvironmentData
            {
                EnvironmentName = name,
                EnvironmentType = EnvironmentTypes.File,
                EnvironmentProtection = Protection,
                ConnectionString = file
            };
            return true;
        }

        /// <summary>Writes a new, empty environment file (with the environment password when one is set).</summary>
        private bool CreateFile(string file)
        {
            // Environment-password protection needs a password before the file exists, so the
            // dialog opens here when none was set; a cancel makes Check fail.
            if (Protection == EnvironmentProtectionTypes.CustomPwd && m_Password.Length == 0)
            {
                SetPassword();
                if (m_Password.Length == 0)
                    return false;
            }
            try
            {
                FileDataAccessor store = new FileDataAccessor(file, Protection == EnvironmentProtectionTypes.CustomPwd ? m_Password : string.Empty);
                // A failed initialisation and a file that still does not exist are both turned
                // into an exception, so they share the error dialog below.
                if (!store.InitializedSuccessfully || !File.Exists(file))
                    throw new IOException(file);
                return true;
            }
            catch (Exception ex)
            {
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Stop, Properties.Resources.FileEnvironment_ErrorCreatingEnvFile, ex.Message, eTaskDialogButton.Ok));
                return false;
            }
        }
    }
}
