/*
 * Shows and edits the Active Directory sync settings of a connection folder and starts that sync.
 * The Properties setter clones the object it gets and copies each field into a control. The getter
 * writes the controls back into that clone and returns it, so LastSync and Sync work on that same
 * object. Rows appear in the order the constructor adds them, with the shared delete, sync-now and
 * last-sync rows last.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Helper;
using DevComponents.DotNetBar.Controls;
using PlugInSync.DataObjects;
using PlugInSync.Helper;
using Res = PlugInSync.Properties.Resources;

namespace PlugInSync.Controls
{
    /// <summary>Property page of a folder synced from Active Directory computers.</summary>
    public class FolderSyncActiveDirectory : FolderSyncPage
    {
        private readonly TextBox m_OU = new TextBox { Multiline = true, Height = 60, ScrollBars = ScrollBars.Vertical };
        private readonly TextBox m_ExcludeOU = new TextBox();
        /// <summary>
        /// Each enum combo lists the enum's member names as strings. The getter turns the selected
        /// name back with Enum.Parse and the setter selects by ToString, so the items must stay the
        /// plain names.
        /// </summary>
        private readonly ComboBox m_SyncType = NewCombo(typeof(ActiveDirectoryProperties.ADSyncType));
        private readonly ComboTree m_Credentials = new ComboTree();
        private readonly ComboBox m_OSType = NewCombo(typeof(ActiveDirectoryProperties.SyncOSType));
        private readonly ComboBox m_NameMapping = NewCombo(typeof(ActiveDirectoryProperties.SyncNameMapping));
        private readonly ComboBox m_Protocol = NewCombo(typeof(ConnectionProtocols));
        private readonly CheckBox m_IncludeStructure = new CheckBox { AutoSize = true, Text = Res.Properties_IncludeStructure };
        private readonly CheckBox m_Flat = new CheckBox { AutoSize = true, Text = CloudAdminResources.Resources.Sync_SyncFlat };
        private readonly CheckBox m_Deactivated = new CheckBox { AutoSize = true, Text = Res.Properties_Deactivated };
        private readonly CheckBox m_IgnoreDestination = new CheckBox { AutoSize = true, Text = Res.Properties_IgnoreDestination };
        private readonly TextBox m_Custom = new TextBox();
        /// <summary>
        /// Starts as defaults and is replaced by a clone whenever Properties is set. Fields without
        /// a control here, such as CompareField and ImportOnly, keep whatever value that clone
        /// brought.
        /// </summary>
        private ActiveDirectoryProperties m_Properties = new ActiveDirectoryProperties();

        public FolderSyncActiveDirectory() : base(Res.Properties_AD_Caption)
        {
            AddRow(Res.Properties_SyncType, m_SyncType);
            AddRow(Res.Properties_OU, m_OU);
            AddRow(Res.Properties_ExcludeOU, m_ExcludeOU);
            AddRow(Res.Properties_Credentials, m_Credentials);
            AddRow(Res.Properties_OSType, m_OSType);
            AddRow(Res.Properties_NameMapping, m_NameMapping);
            AddRow(Res.Properties_Protocol, m_Protocol);
            AddRow(null, m_IncludeStructure);
            AddRow(null, m_Flat);
            AddRow(null, m_Deactivated);
            AddRow(null, m_IgnoreDestination);
            AddRow(Res.Properties_Custom, m_Custom);
            AddSyncRows();
        }

        private static ComboBox NewCombo(Type enumType)
        {
            ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            combo.Items.AddRange(Enum.GetNames(enumType));
            return combo;
        }

        public override object Properties
        {
            get
            {
                m_Properties.SyncType = (ActiveDirectoryProperties.ADSyncType)Enum.Parse(typeof(ActiveDirectoryProperties.ADSyncType), (string)m_SyncType.SelectedItem);
                m_Properties.OU = m_OU.Text;
                m_Properties.ExcludeOU = m_ExcludeOU.Text;
                // With no node chosen the credentials id is Guid.Empty; otherwise the node's Tag
                // is taken to hold the credentials' Guid.
                m_Properties.CredentialsId = m_Credentials.SelectedNode == null ? Guid.Empty : (Guid)m_Credentials.SelectedNode.Tag;
                m_Properties.SyncOnlyOSType = (ActiveDirectoryProperties.SyncOSType)Enum.Parse(typeof(ActiveDirectoryProperties.SyncOSType), (string)m_OSType.SelectedItem);
                m_Properties.NameMapping = (ActiveDirectoryProperties.SyncNameMapping)Enum.Parse(typeof(ActiveDirectoryProperties.SyncNameMapping), (string)m_NameMapping.SelectedItem);
                // Only the protocol is guarded against an empty selection; with none chosen the
                // clone keeps the protocol it already had.
                if (m_Protocol.SelectedItem != null)
                    m_Properties.Protocol = (ConnectionProtocols)Enum.Parse(typeof(ConnectionProtocols), (string)m_Protocol.SelectedItem);
                m_Properties.IncludeStructure = m_IncludeStructure.Checked;
                m_Properties.FlatSync = m_Flat.Checked;
                m_Properties.SyncDeactivatedObjects = m_Deactivated.Checked;
                m_Properties.IgnoreDestination = m_IgnoreDestination.Checked;
                // Appending two semicolons makes Split return at least three parts: "a;b" becomes
                // "a;b;;" and splits into "a", "b", "", "", so Custom3 is empty. Text beyond a
                // third semicolon is dropped.
                string[] custom = (m_Custom.Text + ";;").Split(';');
                m_Properties.Custom1 = custom[0].Trim();
                m_Properties.Custom2 = custom[1].Trim();
                m_Properties.Custom3 = custom[2].Trim();
                // SelectedIndex is -1 when nothing is chosen, and Math.Max turns that into 0, the
                // first item. The index is cast to the enum as it stands, so the order of the
                // items added in FolderSyncPage decides which value each one means.
                m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)Math.Max(0, m_DeleteOption.SelectedIndex);
                return m_Properties;
            }
            set
            {
                // Cloning keeps the page's edits off the caller's object until the getter is read.
                // A value of any other type, or null, gives a fresh default object.
                m_Properties = value is ActiveDirectoryProperties ? (ActiveDirectoryProperties)((ActiveDirectoryProperties)value).Clone() : new ActiveDirectoryProperties();
                m_SyncType.SelectedItem = m_Properties.SyncType.ToString();
                m_OU.Text = m_Properties.OU;
                m_ExcludeOU.Text = m_Properties.ExcludeOU;
                // The credentials tree is filled before SetItem so that the stored id has nodes to
                // be matched against.
                ComboTreeHelper.FillWithCredentials(m_Credentials);
                ComboTreeHelper.SetItem(m_Credentials, m_Properties.CredentialsId);
                m_OSType.SelectedItem = m_Properties.SyncOnlyOSType.ToString();
                m_NameMapping.SelectedItem = m_Properties.NameMapping.ToString();
                m_Protocol.SelectedItem = m_Properties.Protocol.ToString();
                m_IncludeStructure.Checked = m_Properties.IncludeStructure;
                m_Flat.Checked = m_Properties.FlatSync;
                m_Deactivated.Checked = m_Properties.SyncDeactivatedObjects;
                m_IgnoreDestination.Checked = m_Properties.IgnoreDestination;
                // Joins the three custom fields with semicolons and trims the trailing ones: "a",
                // "b", "" gives "a;b;" and then "a;b", and three empty fields give an empty box.
                m_Custom.Text = string.Join(";", m_Properties.Custom1, m_Properties.Custom2, m_Properties.Custom3).TrimEnd(';');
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
            // Properties gathers the controls' current values first, so unsaved edits are what
            // gets synced. The page itself is the first argument, where SyncSilent passes null.
            return SyncHelper.SyncAD(this, BaseItem.ItemId, (ActiveDirectoryProperties)Properties);
        }
    }
}
