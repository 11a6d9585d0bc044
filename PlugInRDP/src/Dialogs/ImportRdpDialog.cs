/*
 * Collects .rdp file paths and one usage choice per settings group, then hands each file, with the
 * parent folder id and the choices, to ReadRdpFile. The seven group names are the keys that tie
 * the combos built by AddOption to Usage and Options. AddFiles fills Files and the list box
 * together, either from the file picker or when a caller invokes it directly. Import gathers every
 * file's messages in one string, stores it in Errors and returns how many reads succeeded.
 * buttonOK_Click runs the import, shows any messages as a warning and closes the dialog.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CommonUIHelper.KeyValue;
using PlugInRDP.DataObjects;
using PlugInRDP.Helper;
using UIResources = CloudAdminUI.Properties.Resources;

namespace PlugInRDP.Dialogs
{
    /// <summary>
    /// The import of .rdp files that the import wizard offers: several files at once become new
    /// connections in the given folder, and for each group of settings the user chooses whether it
    /// is inherited, stored as default values or stored as personal values.
    /// </summary>
    public class ImportRdpDialog : Form
    {
        /// <summary>
        /// The folder that every imported connection goes into; it is passed unchanged to each
        /// ReadFile call.
        /// </summary>
        private readonly Guid m_ParentId;
        private readonly ListBox listBoxFiles = new ListBox();
        /// <summary>
        /// One combo per settings group, keyed by the group names that Options looks up later; a
        /// name missing here makes Usage throw.
        /// </summary>
        private readonly Dictionary<string, ComboBox> m_OptionCombos = new Dictionary<string, ComboBox>();

        public ImportRdpDialog(Guid parentId)
        {
            m_ParentId = parentId;
            Text = UIResources.ImportWizard_RDPTitle;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(520, 480);

            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            AddRow(table, new Label { Text = UIResources.ImportWizard_RDPDescription, Height = 40 }, null);
            Button buttonAddFiles = new Button { Text = UIResources.ImportWizard_SourceFile };
            buttonAddFiles.Click += buttonAddFiles_Click;
            listBoxFiles.Height = 120;
            AddRow(table, buttonAddFiles, listBoxFiles);
            AddRow(table, new Label { Text = UIResources.ImportWizard_RDPOptionsDescription }, null);
            // These group strings must match the ones read in Options exactly, since they are the
            // dictionary keys.
            AddOption(table, "Connection", UIResources.ImportRdpOptionsConnection);
            AddOption(table, "Credentials", UIResources.ImportRdpOptionsCredentials);
            AddOption(table, "Display", UIResources.ImportRdpOptionsDisplay);
            AddOption(table, "Experience", UIResources.ImportRdpOptionsExperience);
            AddOption(table, "Gateway", UIResources.ImportRdpOptionsGateway);
            AddOption(table, "Programs", UIResources.ImportRdpOptionsPrograms);
            AddOption(table, "Resources", UIResources.ImportRdpOptionsResources);

            Button buttonOK = new Button { Text = CloudAdminResources.Resources.ButtonOK, Dock = DockStyle.Right };
            buttonOK.Click += buttonOK_Click;
            // Cancel closes through its DialogResult alone; OK closes only after buttonOK_Click
            // has run the import.
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel, Dock = DockStyle.Right, DialogResult = DialogResult.Cancel };
            Panel panelButtons = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            panelButtons.Controls.Add(buttonOK);
            panelButtons.Controls.Add(buttonCancel);
            Controls.Add(table);
            Controls.Add(panelButtons);
            AcceptButton = buttonOK;
            CancelButton = buttonCancel;
        }

        private static void AddRow(TableLayoutPanel table, Control left, Control right)
        {
            // The row index is RowCount before the increment at the end, so the first call fills
            // row 0 and the next row 1. A null right control makes the left one span both columns.
            left.Dock = DockStyle.Fill;
            table.Controls.Add(left, 0, table.RowCount);
            if (right == null)
            {
                table.SetColumnSpan(left, 2);
            }
            else
            {
                right.Dock = DockStyle.Fill;
                table.Controls.Add(right, 1, table.RowCount);
            }
            table.RowCount++;
        }

        /// <summary>A group's choice; it starts at storing the file's values as the default values.</summary>
        private void AddOption(TableLayoutPanel table, string group, string text)
        {
            // DropDownList stops typed text, so once SelectedIndex is set below, one of the three
            // entries stays selected for Usage to read.
            ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            combo.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.NotUsed, UIResources.ImportRdpOptionsUseInherited));
            combo.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.Public, UIResources.ImportRdpOptionsFromFileToDefault));
            combo.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.Personal, UIResources.ImportRdpOptionsFromFileToPersonal));
            // Index 1 is the Public entry because the items are added in the order NotUsed,
            // Public, Personal; reordering them changes the default.
            combo.SelectedIndex = 1;
            m_OptionCombos[group] = combo;
            AddRow(table, new Label { Text = text }, combo);
        }

        /// <summary>The .rdp files to import, in the order they were added.</summary>
        public List<string> Files { get; } = new List<string>();

        /// <summary>The messages of the last import: ignored fields and files without a destination.</summary>
        public string Errors { get; private set; }

        public ImportOptionsRdp Options
        {
            get
            {
                return new ImportOptionsRdp
                {
                    Connection = Usage("Connection"),
                    Credentials = Usage("Credentials"),
                    Display = Usage("Display"),
                    Experience = Usage("Experience"),
                    Gateway = Usage("Gateway"),
                    Programs = Usage("Programs"),
                    Resources = Usage("Resources")
                };
            }
        }

        private PropertiesUsageTypes Usage(string group)
        {
            // Each entry's Key holds the enum number, so casting it back gives the chosen usage;
            // for example, the second entry gives Public.
            return (PropertiesUsageTypes)((KeyValueIntString)m_OptionCombos[group].SelectedItem).Key;
        }

        /// <summary>
        /// Keeps Files and the list box in the same order. Duplicates are not filtered, so a file
        /// added twice is imported twice.
        /// </summary>
        public void AddFiles(IEnumerable<string> files)
        {
            foreach (string file in files)
            {
                Files.Add(file);
                listBoxFiles.Items.Add(file);
            }
        }

        private void buttonAddFiles_Click(object sender, EventArgs e)
        {
            // Multiselect lets several .rdp files be added in one pick; a cancelled picker adds
            // nothing.
            using (OpenFileDialog dialog = new OpenFileDialog { Multiselect = true, Filter = UIResources.ExportWizard_FileFilter_RDP })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    AddFiles(dialog.FileNames);
                }
            }
        }

        /// <summary>Imports each file into the folder; the count of new connections is returned.</summary>
        public int Import()
        {
            // Starts empty and is passed by ref, so each ReadFile call can change it; Errors stays
            // empty when no call adds text.
            string errors = string.Empty;
            int imported = 0;
            // Read from the combos once, so every file in this run gets the same choices.
            ImportOptionsRdp options = Options;
            foreach (string file in Files)
            {
                // A new reader is created for each file; only a true result counts toward the
                // returned total.
                if (new ReadRdpFile().ReadFile(file, m_ParentId, ref errors, options))
                {
                    imported++;
                }
            }
            // Replaces the previous run's text, so Errors reflects only the last Import call.
            Errors = errors;
            return imported;
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // The returned count is not used here; the dialog closes with OK even when no file was
            // imported.
            Import();
            if (!string.IsNullOrEmpty(Errors))
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Warning, UIResources.Import_Error, Errors);
            }
            DialogResult = DialogResult.OK;
        }
    }
}
