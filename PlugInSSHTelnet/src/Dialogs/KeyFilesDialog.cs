/*
 * Copies SSH key files between this computer and one shared data-store setting, which holds them
 * as a serialized list of name-and-bytes entries. Both buttons start by reading that list through
 * GetStoredKeyFiles. The sync button merges newly chosen files into the list and writes the whole
 * list back. The download button writes every stored entry into a folder. Nothing is kept between
 * clicks, so each click works on what the store holds at that moment.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using DevComponents.DotNetBar;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Properties;

namespace PlugInSSHTelnet.Dialogs
{
    /// <summary>
    /// Keeps the SSH key files PuTTY needs for password-less logons in the data store: chosen
    /// files are copied into it (replacing files of the same name), and all stored files are
    /// written to a chosen folder on this computer.
    /// </summary>
    public class KeyFilesDialog : Form
    {
        public KeyFilesDialog()
        {
            InitializeComponent();
            Text = Resources.KeyFiles_Title;
            labelXInfo.Text = Resources.KeyFiles_Info;
            buttonXSync.Text = Resources.KeyFiles_Sync;
            buttonXDownload.Text = Resources.KeyFiles_Download;
        }

        private static List<KeyFile> GetStoredKeyFiles()
        {
            string xml = DataAccessor.PropertiesGet(ConfigDataAccessor.SettingsId, NodeTypeIds.Settings, SshTelnetIds.Properties_KeyFiles);
            // A missing or empty setting yields an empty list, so the first sync starts from
            // nothing and a download reports a notice instead of asking for a folder.
            return string.IsNullOrEmpty(xml) ? new List<KeyFile>() : (List<KeyFile>)SerializerFunctions.GetObjectFromXmlString(typeof(List<KeyFile>), xml);
        }

        private void buttonXSync_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog { Multiselect = true, RestoreDirectory = true, Title = Resources.KeyFileSyncTitle };
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            List<KeyFile> keyFiles = GetStoredKeyFiles();
            foreach (string file in dlg.FileNames)
            {
                string name = Path.GetFileName(file);
                // Names are compared with ordinal, case-sensitive equality, so "id_rsa" replaces a
                // stored "id_rsa" but a stored "ID_RSA" stays beside it; if two chosen files from
                // different folders share a name, the later one wins.
                keyFiles.RemoveAll(k => k.Name == name);
                keyFiles.Add(new KeyFile { Name = name, Content = File.ReadAllBytes(file) });
            }
            // The merged list is serialized and stored in one write, replacing the previous
            // setting as a whole.
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = ConfigDataAccessor.SettingsId,
                PropertiesId = SshTelnetIds.Properties_KeyFiles,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(List<KeyFile>), keyFiles)
            });
            // The count is the number of files chosen, not the number of new entries: three chosen
            // files of which one replaced a stored file still report three.
            TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Resources.KeyFileSyncTitle,
                string.Format(Resources.KeyFileSyncActionReport, dlg.FileNames.Length), eTaskDialogButton.Ok));
        }

        private void buttonXDownload_Click(object sender, EventArgs e)
        {
            List<KeyFile> keyFiles = GetStoredKeyFiles();
            if (keyFiles.Count == 0)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Notice, Resources.KeyFiles_Download, string.Format(Resources.KeyFileSyncNoAction, string.Empty));
                return;
            }
            FolderBrowserDialog dlg = new FolderBrowserDialog();
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            List<string> report = new List<string>();
            // Files of the same name in the folder are overwritten; a file that cannot be written
            // is reported as an error and skipped, and the loop goes on.
            foreach (KeyFile keyFile in keyFiles)
            {
                string path = Path.Combine(dlg.SelectedPath, keyFile.Name);
                try
                {
                    File.WriteAllBytes(path, keyFile.Content);
                    report.Add(string.Format(Resources.SuccessWriteKeyFile, path));
                }
                catch (Exception ex)
                {
                    MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, string.Format(Resources.ErrorWriteKeyFile, path), ex);
                }
            }
            // The summary appears only if at least one file was written; when every write fails
            // only the error messages remain.
            if (report.Count > 0)
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Resources.KeyFiles_Download, string.Join("\r\n", report), eTaskDialogButton.Ok));
        }

        #region Windows Form Designer generated code

        private LabelX labelXInfo;
        private ButtonX buttonXSync;
        private ButtonX buttonXDownload;
        private ButtonX buttonXClose;

        private void InitializeComponent()
        {
            this.labelXInfo = new LabelX();
            this.buttonXSync = new ButtonX();
            this.buttonXDownload = new ButtonX();
            this.buttonXClose = new ButtonX();
            this.SuspendLayout();
            // 
            // labelXInfo
            // 
            this.labelXInfo.Location = new System.Drawing.Point(12, 12);
            this.labelXInfo.Size = new System.Drawing.Size(376, 40);
            this.labelXInfo.WordWrap = true;
            // 
            // buttonXSync
            // 
            this.buttonXSync.Location = new System.Drawing.Point(12, 60);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new System.Drawing.Size(376, 26);
            this.buttonXSync.Click += new EventHandler(this.buttonXSync_Click);
            // 
            // buttonXDownload
            // 
            this.buttonXDownload.Location = new System.Drawing.Point(12, 94);
            this.buttonXDownload.Name = "buttonXDownload";
            this.buttonXDownload.Size = new System.Drawing.Size(376, 26);
            this.buttonXDownload.Click += new EventHandler(this.buttonXDownload_Click);
            // 
            // buttonXClose
            // 
            this.buttonXClose.DialogResult = DialogResult.OK;
            this.buttonXClose.Location = new System.Drawing.Point(308, 134);
            this.buttonXClose.Name = "buttonXClose";
            this.buttonXClose.Size = new System.Drawing.Size(80, 26);
            this.buttonXClose.Text = "OK";
            // 
            // KeyFilesDialog
            // 
            this.AcceptButton = this.buttonXClose;
            this.ClientSize = new System.Drawing.Size(400, 172);
            this.Controls.AddRange(new Control[] { this.labelXInfo, this.buttonXSync, this.buttonXDownload, this.buttonXClose });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "KeyFilesDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.ResumeLayout(false);
        }

        #endregion
    }
}
