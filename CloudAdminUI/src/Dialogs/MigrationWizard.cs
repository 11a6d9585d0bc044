/*
 * Builds a small dialog with rows for the source file, a browse button and a password, and hands
 * Migrate to DialogLayout.Buttons as its confirm action. Migrate reads the file through
 * ImportWizard.ReadRdeFile and imports it with ImportWizard.ImportData. It returns true only when
 * the import ran without an exception; read failures show a stop dialog, and import errors go to
 * the message log.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminDataAccess;
using CloudAdminUI.Dialogs;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace UpgradeHelper2012
{
    /// <summary>
    /// Takes over the data of an older version's data file (the same file format in an older
    /// scheme, optionally password protected) into the current environment: its items, logs,
    /// security groups and settings; items that exist already are kept. OK means data was taken over.
    /// </summary>
    public class MigrationWizard : Office2007Form
    {
        private readonly TextBoxX m_File = new TextBoxX();
        private readonly TextBoxX m_Password = new TextBoxX { UseSystemPasswordChar = true };

        public MigrationWizard()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, CloudAdminUI.Properties.Resources.DatabaseUpgrade_Title, 360);
            DialogLayout.Row(table, CloudAdminUI.Properties.Resources.ImportWizard_SourceFile, m_File);
            ButtonX browse = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonBrowse, AutoSize = true });
            // Undocked and anchored right so the button keeps its auto size instead of stretching
            // across the cell.
            browse.Dock = DockStyle.None;
            browse.Anchor = AnchorStyles.Right;
            DialogLayout.Row(table, CloudAdminUI.Properties.Resources.DatabaseWizard_Password, m_Password);
            DialogLayout.Buttons(this, table, Migrate);
            browse.Click += (s, e) =>
            {
                // The filter accepts every file, so the file is only checked when it is read.
                using (OpenFileDialog dialog = new OpenFileDialog { Filter = "*.*|*.*" })
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                        m_File.Text = dialog.FileName;
            };
        }

        private bool Migrate()
        {
            // The path is trimmed but the password is not, so spaces in it count.
            XmlDataStruct data = ImportWizard.ReadRdeFile(this, m_File.Text.Trim(), m_Password.Text);
            if (data == null)
            {
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Stop, CloudAdminUI.Properties.Resources.Import_Error, CloudAdminUI.Properties.Resources.Import_LoadError, eTaskDialogButton.Ok));
                return false;
            }
            // An exception during the import is reported and turned into false rather than
            // escaping the dialog.
            try
            {
                ImportWizard.ImportData(data, true, true, true, true, false);
                return true;
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, CloudAdminUI.Properties.Resources.Import_Error, ex);
                return false;
            }
        }
    }
}
