/*
 * Shows and edits the CSV sync settings of a connection folder and starts that sync. The setter
 * clones the given CsvProperties and copies its fields into the controls; the getter writes the
 * controls back into that clone and returns it.
 */
using System;
using System.Windows.Forms;
using CloudAdminCommon.Helper;
using PlugInSync.DataObjects;
using PlugInSync.Helper;

namespace PlugInSync.Controls
{
    /// <summary>Property page of a folder synced from a CSV file.</summary>
    public class FolderSyncCsv : FolderSyncPage
    {
        private readonly TextBox m_File = new TextBox();
        private readonly Button m_Browse = new Button { Text = "...", AutoSize = true };
        /// <summary>
        /// MaxLength keeps the delimiter to one character, and an empty box falls back to ';' in
        /// the getter.
        /// </summary>
        private readonly TextBox m_Delimiter = new TextBox { MaxLength = 1 };
        private readonly CheckBox m_ImportOnly = new CheckBox { AutoSize = true };
        /// <summary>
        /// Fields without a control here, such as MessageImport, keep the value of the clone made
        /// in the setter.
        /// </summary>
        private CsvProperties m_Properties = new CsvProperties();

        public FolderSyncCsv() : base(global::PlugInSync.Properties.Resources.Properties_Csv_Caption)
        {
            AddRow(global::PlugInSync.Properties.Resources.Properties_File, m_File);
            AddRow(null, m_Browse);
            AddRow(global::PlugInSync.Properties.Resources.Properties_Delimiter, m_Delimiter);
            m_ImportOnly.Text = global::PlugInSync.Properties.Resources.Properties_ImportOnly;
            AddRow(null, m_ImportOnly);
            AddSyncRows();
            m_Browse.Click += (sender, e) =>
            {
                // The using block disposes the dialog after it closes. The filter offers *.csv
                // files or all files, and the path box changes only on OK.
                using (OpenFileDialog dialog = new OpenFileDialog { Filter = "CSV|*.csv|*.*|*.*" })
                {
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                        m_File.Text = dialog.FileName;
                }
            };
        }

        public override object Properties
        {
            get
            {
                m_Properties.SourceFile = m_File.Text;
                m_Properties.Delimiter = m_Delimiter.Text.Length > 0 ? m_Delimiter.Text[0] : ';';
                m_Properties.ImportOnly = m_ImportOnly.Checked;
                m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)Math.Max(0, m_DeleteOption.SelectedIndex);
                return m_Properties;
            }
            set
            {
                m_Properties = value is CsvProperties ? (CsvProperties)((CsvProperties)value).Clone() : new CsvProperties();
                m_File.Text = m_Properties.SourceFile;
                m_Delimiter.Text = m_Properties.Delimiter.ToString();
                m_ImportOnly.Checked = m_Properties.ImportOnly;
                m_DeleteOption.SelectedIndex = (int)m_Properties.DeleteOption;
                ShowLastSync(m_Properties.LastSync);
            }
        }

        protected override DateTime LastSync
        {
            get { return m_Properties.LastSync; }
        }

        protected override bool Sync()
        {
            // The page passes null where SyncSilent passes its command-line options; both pass
            // false as the fourth argument.
            return SyncHelper.SyncCsv(this, BaseItem.ItemId, (CsvProperties)Properties, false, null);
        }
    }
}
