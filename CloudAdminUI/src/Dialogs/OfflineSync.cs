using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminDataAccess;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Lists the changes made while offline (newest first), all checked; Sync writes the checked
    /// ones to the environment in the order they were made and empties the list of changes.
    /// Cancel keeps them for the next sync.
    /// </summary>
    public class OfflineSync : Office2007Form
    {
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, CheckBoxes = true };

        public OfflineSync()
        {
            Text = Properties.Resources.OfflineSyncTitle;
            ClientSize = new Size(640, 400);
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            m_List.Columns.Add(Properties.Resources.OfflineSync_ColumnTimestamp, 130);
            m_List.Columns.Add(Properties.Resources.OfflineSync_ColumnAction, 90);
            m_List.Columns.Add(Properties.Resources.OfflineSync_ColumnDestination, 130);
            m_List.Columns.Add(Properties.Resources.OfflineSync_ColumnDetails, 260);

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            ButtonX cancel = new ButtonX { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            ButtonX sync = new ButtonX { Text = Properties.Resources.OfflineSync_Sync.Replace("&", string.Empty) };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(sync);
            Controls.Add(m_List);
            Controls.Add(new LabelX { Dock = DockStyle.Top, Text = Properties.Resources.OfflineSyncInfo, Height = 32, WordWrap = true });
            Controls.Add(buttons);
            CancelButton = cancel;
            sync.Click += (s, e) => Sync();

            foreach (OfflineChangeItem change in DataAccessor.OfflineChangesGet())
            {
                m_List.Items.Add(new ListViewItem(new[]
                {
                    change.ChangeTimestamp.ToLocalTime().ToString(),
                    ActionText(change.ChangeAction),
                    DestinationText(change.ChangeDestination),
                    Details(change.NewData)
                }) { Tag = change, Checked = true });
            }
        }

        /// <summary>Writes the checked changes, oldest first, and empties the journal; false when one failed.</summary>
        public bool SyncChecked()
        {
            List<OfflineChangeItem> changes = new List<OfflineChangeItem>();
            foreach (ListViewItem item in m_List.Items)
                if (item.Checked)
                    changes.Add((OfflineChangeItem)item.Tag);
            changes.Reverse();
            bool ok = true;
            foreach (OfflineChangeItem change in changes)
            {
                try
                {
                    ok &= DataAccessor.ApplyOfflineChange(change);
                }
                catch (Exception)
                {
                    ok = false;
                }
            }
            DataAccessor.ClearOfflineChanges();
            return ok;
        }

        private void Sync()
        {
            if (SyncChecked())
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Information, Properties.Resources.OfflineSync_SyncSuccessTitle, Properties.Resources.OfflineSync_SyncSuccessDetails, eTaskDialogButton.Ok));
            else
                TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.OfflineSync_SyncErrorTitle, Properties.Resources.OfflineSync_SyncErrorDetails, eTaskDialogButton.Ok));
            DialogResult = DialogResult.OK;
            Close();
        }

        private static string ActionText(ChangeActionTypes action)
        {
            switch (action)
            {
                case ChangeActionTypes.Add: return Properties.Resources.OfflineSyncAction_Add;
                case ChangeActionTypes.Remove: return Properties.Resources.OfflineSyncAction_Remove;
                case ChangeActionTypes.Copy: return Properties.Resources.OfflineSyncAction_Copy;
                default: return Properties.Resources.OfflineSyncAction_Update;
            }
        }

        private static string DestinationText(ChangeDestinationTypes destination)
        {
            switch (destination)
            {
                case ChangeDestinationTypes.BaseItemSequence: return Properties.Resources.OfflineSync_NodeItemOrder;
                case ChangeDestinationTypes.BaseItemSort: return Properties.Resources.OfflineSync_NodeItemSort;
                case ChangeDestinationTypes.BaseItemRoles: return Properties.Resources.OfflineSync_NodeItemRoles;
                case ChangeDestinationTypes.Properties: return Properties.Resources.OfflineSync_NodeProperties;
                case ChangeDestinationTypes.PropertiesUsage: return Properties.Resources.OfflineSync_NodePropertiesUsage;
                case ChangeDestinationTypes.Logs: return Properties.Resources.OfflineSync_NodeLogs;
                default: return Properties.Resources.OfflineSync_NodeItems;
            }
        }

        /// <summary>The changed data's name (Text, ItemName) or id, as far as its XML tells.</summary>
        private static string Details(string xml)
        {
            if (string.IsNullOrEmpty(xml))
                return string.Empty;
            Match match = Regex.Match(xml, "<(Text|ItemName)>([^<]*)</");
            if (!match.Success)
                match = Regex.Match(xml, "<(ItemId)>([^<]*)</");
            return match.Success ? match.Groups[2].Value : string.Empty;
        }
    }
}
