/*
 * Logs in to the server when the dialog loads, builds a check-box tree from the folder tree and
 * pre-checks the folders marked Checked in the given settings. Properties must be assigned before
 * the form is shown, because OnLoad uses those settings both to log in and to pre-check nodes.
 * Reading Properties rebuilds SyncFolderIds from the current check boxes, walking each subtree
 * bottom-up. Any exception while loading is reported, and the tree stays empty.
 */
using System;
using System.Windows.Forms;
using CommonHelper.Helper;
using PlugInPleasant.DataObjects;
using PlugInPleasant.Helper;

namespace PlugInPleasant.Dialogs
{
    /// <summary>
    /// Shows the server's folder tree with check boxes to choose the folders to sync. Properties
    /// gives the settings back with the choice: checked folders Checked, the folders above them
    /// Indeterminate.
    /// </summary>
    public class BrowsePleasantSyncFolders : Form
    {
        /// <summary>
        /// The Tag of each node holds the folder's Guid, which ReadChoice casts back.
        /// </summary>
        private readonly TreeView m_Tree = new TreeView { Dock = DockStyle.Fill, CheckBoxes = true };
        /// <summary>
        /// Holds empty defaults until the setter supplies a clone. OnLoad's login and CreateNode
        /// read this instance.
        /// </summary>
        private PleasantSyncProperties m_Properties = new PleasantSyncProperties();

        public BrowsePleasantSyncFolders()
        {
            Text = global::PlugInPleasant.Properties.Resources.Properties_SyncFolders;
            Width = 400;
            Height = 500;
            StartPosition = FormStartPosition.CenterParent;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(m_Tree);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public new PleasantSyncProperties Properties
        {
            get
            {
                // Starts from an empty dictionary, so folders unchecked since loading drop out.
                // Unchecked nodes with nothing checked below them get no entry.
                m_Properties.SyncFolderIds = new SerializableDictionary<Guid, CheckState>();
                foreach (TreeNode node in m_Tree.Nodes)
                    ReadChoice(node);
                return m_Properties;
            }
            // Stores a clone with its own dictionary, so changes made in the dialog reach the
            // caller only through the getter.
            set { m_Properties = (PleasantSyncProperties)value.Clone(); }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            using (PleasantSync client = new PleasantSync())
            {
                try
                {
                    // Login may prompt for a password and store it in m_Properties.CredPwd, so the
                    // object returned by Properties carries it. When Login returns false, the tree
                    // stays empty.
                    if (client.Login(this, m_Properties))
                        m_Tree.Nodes.Add(CreateNode(client.GetFolderTree()));
                }
                catch (Exception ex)
                {
                    // Failures in the HTTP calls or the JSON reading are reported with this dialog
                    // as owner, and the form still opens.
                    CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Error, global::PlugInPleasant.Properties.Resources.SyncErrorReadingFromPleasant, ex);
                }
            }
            m_Tree.ExpandAll();
        }

        private TreeNode CreateNode(PleasantFolder folder)
        {
            TreeNode node = new TreeNode(folder.Name) { Tag = folder.Id };
            CheckState state;
            // Only Checked sets a box. Indeterminate entries are not restored as checks because
            // ReadChoice recomputes them from checked descendants. Folders no longer in the server
            // tree drop out on the next read.
            node.Checked = m_Properties.SyncFolderIds != null && m_Properties.SyncFolderIds.TryGetValue(folder.Id, out state) && state == CheckState.Checked;
            if (folder.Children != null)
            {
                foreach (PleasantFolder child in folder.Children)
                    node.Nodes.Add(CreateNode(child));
            }
            return node;
        }

        /// <summary>True when the node or one below it is checked.</summary>
        private bool ReadChoice(TreeNode node)
        {
            bool below = false;
            // The |= operator visits every child without short-circuiting, so all checked
            // descendants are recorded before the parent decides. For example, in A > B > C with
            // only C checked, C becomes Checked, B and A become Indeterminate, and A returns true.
            foreach (TreeNode child in node.Nodes)
                below |= ReadChoice(child);
            if (node.Checked)
                m_Properties.SyncFolderIds[(Guid)node.Tag] = CheckState.Checked;
            else if (below)
                m_Properties.SyncFolderIds[(Guid)node.Tag] = CheckState.Indeterminate;
            return node.Checked || below;
        }
    }
}
