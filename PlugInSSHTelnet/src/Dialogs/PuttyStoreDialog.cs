/*
 * Shows PuTTY sessions from the registry and from the data store in two checkable lists, and
 * copies the checked entries between them through PuttySessionStore. Each list item carries its
 * PuttySession in Tag, so a copy works on the session objects read when the lists were filled, not
 * on the displayed text. After every copy attempt, whether it succeeded or not, both lists are
 * reloaded from their sources so they show what was actually stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using DevComponents.DotNetBar;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Helper;
using PlugInSSHTelnet.Properties;

namespace PlugInSSHTelnet.Dialogs
{
    /// <summary>
    /// Lists the PuTTY sessions of the local registry and of the data store side by side; the
    /// checked ones are copied from one to the other, replacing sessions of the same name after
    /// the user agreed.
    /// </summary>
    public class PuttyStoreDialog : Form
    {
        public PuttyStoreDialog()
        {
            InitializeComponent();

            Text = Resources.PuttyStoreTitle;
            labelXInfo.Text = Resources.PuttyStoreInfo;
            labelXRegistry.Text = Resources.PuttyStoreRegistry;
            labelXDatastore.Text = Resources.PuttyStoreDatasource;
            buttonXCopyToDatastore.Text = Resources.PuttyStoreCopyToDatastore;
            buttonXCopyToRegistry.Text = Resources.PuttyStoreCopyToRegistry;
            menuItemCheckAll.Text = Resources.PuttyStoreCheckAll;
            menuItemUncheckAll.Text = Resources.PuttyStoreUncheckAll;

            FillLists();
        }

        private void FillLists()
        {
            // Both sources share one try block, so if the registry cannot be read the data-store
            // list is not refilled either and keeps its earlier items.
            try
            {
                Fill(listViewRegistry, PuttySessionStore.GetRegistrySessions());
                Fill(listViewDatastore, PuttySessionStore.GetDatastoreSessions());
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.MessageHeader_ErrorReadingPutty, ex);
            }
        }

        private static void Fill(ListView listView, List<PuttySession> sessions)
        {
            listView.Items.Clear();
            // Items are sorted by the stored, URL-encoded name but shown decoded: a stored
            // "My%20Server" is displayed as "My Server".
            foreach (PuttySession session in sessions.OrderBy(s => s.Name))
                listView.Items.Add(new ListViewItem(HttpUtility.UrlDecode(session.Name)) { Tag = session });
        }

        private static List<PuttySession> GetSessions(ListView listView, bool checkedOnly)
        {
            // With checkedOnly false every item is returned; this gives the full destination list
            // that is used for the overwrite count and for the data-store merge.
            return listView.Items.Cast<ListViewItem>().Where(item => item.Checked || !checkedOnly).Select(item => (PuttySession)item.Tag).ToList();
        }

        /// <summary>
        /// Copies the checked sessions of the source list to the other side. Sessions that exist
        /// there by name are overwritten only when the user agrees.
        /// </summary>
        private void CopySessions(ListView source, ListView destination, bool toRegistry)
        {
            List<PuttySession> selected = GetSessions(source, true);
            if (selected.Count == 0)
                return;
            List<PuttySession> existing = GetSessions(destination, false);
            // List.Contains uses PuttySession's own equality to decide which selected sessions
            // count as already present; declining the prompt leaves both sides untouched.
            int overwritten = selected.Count(existing.Contains);
            if (overwritten > 0)
            {
                TaskDialogInfo tdi = new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Resources.PuttyStoreCopyOverwrite,
                    string.Format(Resources.PuttyStoreCopyOverwriteDetails, overwritten), eTaskDialogButton.Yes | eTaskDialogButton.No);
                if (TaskDialog.Show(this, tdi) != eTaskDialogResult.Yes)
                    return;
            }

            try
            {
                // Registry sessions are written one at a time, so a failure part-way leaves the
                // earlier ones written, while the data store is written once as a whole list.
                if (toRegistry)
                {
                    foreach (PuttySession session in selected)
                        PuttySessionStore.SetRegistrySession(session);
                }
                else
                {
                    // Merge example: a destination holding B and C with A and B checked becomes C,
                    // A, B; the order does not matter for display because Fill sorts.
                    existing.RemoveAll(selected.Contains);
                    existing.AddRange(selected);
                    // A false result is turned into an exception so that it takes the same error
                    // path as a thrown one.
                    if (!PuttySessionStore.SetDatastoreSessions(existing))
                        throw new InvalidOperationException(Resources.PuttyStoreSaveFailed);
                }
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.PuttyStoreSaveFailed, ex);
                FillLists();
                return;
            }

            FillLists();
            TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Resources.PuttyStoreCopySuccessful,
                string.Format(Resources.PuttyStoreCopySuccessfulDetails, string.Join("\r\n", selected.Select(s => HttpUtility.UrlDecode(s.Name)))), eTaskDialogButton.Ok));
        }

        private void buttonXCopyToDatastore_Click(object sender, EventArgs e)
        {
            CopySessions(listViewRegistry, listViewDatastore, false);
        }

        private void buttonXCopyToRegistry_Click(object sender, EventArgs e)
        {
            CopySessions(listViewDatastore, listViewRegistry, true);
        }

        private void SetAllChecked(bool check)
        {
            // Both lists share one context menu; SourceControl tells which list the menu was
            // opened on, and only that list's check boxes change.
            ListView listView = contextMenuStripCheck.SourceControl as ListView;
            if (listView == null)
                return;
            foreach (ListViewItem item in listView.Items)
                item.Checked = check;
        }

        #region Windows Form Designer generated code

        private TableLayoutPanel tableLayoutPanel1;
        private LabelX labelXInfo;
        private LabelX labelXRegistry;
        private LabelX labelXDatastore;
        private ListView listViewRegistry;
        private ListView listViewDatastore;
        private ButtonX buttonXCopyToDatastore;
        private ButtonX buttonXCopyToRegistry;
        private ButtonX buttonXClose;
        private ContextMenuStrip contextMenuStripCheck;
        private ToolStripMenuItem menuItemCheckAll;
        private ToolStripMenuItem menuItemUncheckAll;

        /// <summary>
        /// The table rows are fixed at 45, 25, 32 and 32 pixels for the info text, the headings and
        /// the two button rows. The lists' row takes all remaining height, because the sizable
        /// border lets the dialog be resized.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.labelXInfo = new LabelX();
            this.labelXRegistry = new LabelX();
            this.labelXDatastore = new LabelX();
            this.listViewRegistry = new ListView();
            this.listViewDatastore = new ListView();
            this.buttonXCopyToDatastore = new ButtonX();
            this.buttonXCopyToRegistry = new ButtonX();
            this.buttonXClose = new ButtonX();
            this.contextMenuStripCheck = new ContextMenuStrip();
            this.menuItemCheckAll = new ToolStripMenuItem();
            this.menuItemUncheckAll = new ToolStripMenuItem();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanel1.Controls.Add(this.labelXInfo, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelXRegistry, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXDatastore, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.listViewRegistry, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.listViewDatastore, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCopyToDatastore, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCopyToRegistry, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.buttonXClose, 1, 4);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 45F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            // 
            // labelXInfo
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.labelXInfo, 2);
            this.labelXInfo.Dock = DockStyle.Fill;
            this.labelXInfo.WordWrap = true;
            // 
            // labelXRegistry, labelXDatastore
            // 
            this.labelXRegistry.Dock = DockStyle.Fill;
            this.labelXDatastore.Dock = DockStyle.Fill;
            // 
            // listViewRegistry
            // 
            this.listViewRegistry.CheckBoxes = true;
            this.listViewRegistry.ContextMenuStrip = this.contextMenuStripCheck;
            this.listViewRegistry.Dock = DockStyle.Fill;
            this.listViewRegistry.Name = "listViewRegistry";
            this.listViewRegistry.View = View.List;
            // 
            // listViewDatastore
            // 
            this.listViewDatastore.CheckBoxes = true;
            this.listViewDatastore.ContextMenuStrip = this.contextMenuStripCheck;
            this.listViewDatastore.Dock = DockStyle.Fill;
            this.listViewDatastore.Name = "listViewDatastore";
            this.listViewDatastore.View = View.List;
            // 
            // buttonXCopyToDatastore
            // 
            this.buttonXCopyToDatastore.Dock = DockStyle.Fill;
            this.buttonXCopyToDatastore.Name = "buttonXCopyToDatastore";
            this.buttonXCopyToDatastore.Click += new EventHandler(this.buttonXCopyToDatastore_Click);
            // 
            // buttonXCopyToRegistry
            // 
            this.buttonXCopyToRegistry.Dock = DockStyle.Fill;
            this.buttonXCopyToRegistry.Name = "buttonXCopyToRegistry";
            this.buttonXCopyToRegistry.Click += new EventHandler(this.buttonXCopyToRegistry_Click);
            // 
            // buttonXClose
            // 
            this.buttonXClose.DialogResult = DialogResult.OK;
            this.buttonXClose.Dock = DockStyle.Right;
            this.buttonXClose.Name = "buttonXClose";
            this.buttonXClose.Text = "OK";
            // 
            // contextMenuStripCheck
            // 
            this.contextMenuStripCheck.Items.AddRange(new ToolStripItem[] { this.menuItemCheckAll, this.menuItemUncheckAll });
            this.menuItemCheckAll.Click += (sender, e) => SetAllChecked(true);
            this.menuItemUncheckAll.Click += (sender, e) => SetAllChecked(false);
            // 
            // PuttyStoreDialog
            // 
            this.AcceptButton = this.buttonXClose;
            this.ClientSize = new System.Drawing.Size(560, 420);
            this.Controls.Add(this.tableLayoutPanel1);
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Name = "PuttyStoreDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
