/*
 * Edits the sync settings of one ESX host as an EsxSyncProperties object. The constructor fills
 * the fixed combo lists and collapses unused custom-field rows, so the selected-by-key lookups in
 * SetProperties have items to find. The host sets Properties, which copies the values into the
 * controls. Reading Properties, or any control losing focus, copies them back into one cached
 * object through GetProperties. ReadOnly, CreateItem and SaveOperator change which controls are
 * enabled and whether the item is saved before a sync runs. The sync button collects the settings,
 * saves first in create mode, asks for confirmation, runs the sync and refreshes the last-sync
 * label.
 */
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using CommonUIHelper.KeyValue;
using PlugInVMware.DataObjects;
using PlugInVMware.Helper;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace PlugInVMware.Controls
{
    public partial class EsxSyncPropertiesControl : UserControl, IPropertiesControl, CloudAdminCommon.Interfaces.INodeRolePropertiesBaseItemAccess, IPropertiesItemCreate, IPropertiesItemAccessSave
    {
        /// <summary>
        /// base item for properties
        /// </summary>
        private IBaseItem m_BaseItem = null;

        //cached properties
        private bool m_CreateItem = false;
        /// <summary>
        /// Kept so that CustomizeControls can recompute every enabled state from one flag.
        /// </summary>
        private bool m_ReadOnly = false;
        /// <summary>
        /// Created lazily by GetProperties and then reused, so every caller of Properties gets the
        /// same instance, whose fields are overwritten on each read.
        /// </summary>
        private EsxSyncProperties m_Properties;
        /// <summary>
        /// Holds the object passed to the Properties setter; it is only used to fill the controls
        /// and is never written by GetProperties.
        /// </summary>
        private EsxSyncProperties m_OrgProperties;
        /// <summary>
        /// Used only in create mode, to save the new item before a sync can run.
        /// </summary>
        private ICustomPropertiesDialogSave m_SaveOperator;

        /// <summary>
        /// Instance containing settings for custom fields and custom fields for syncs
        /// </summary>
        CloudAdminCommon.DataObjects.ConnectionCustomFieldsSettings customSettings;

        /// <summary>
        /// Sets and gets base item for properties
        /// </summary>
        public IBaseItem BaseItem { get => m_BaseItem; set => m_BaseItem = value; }

        /// <summary>
        /// Time of the last sync
        /// </summary>
        private DateTime m_LastSynced = DateTime.MinValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="EsxSyncPropertiesControl" /> class.
        /// </summary>
        public EsxSyncPropertiesControl( )
        {
            // InitializeComponent must run first because the following calls touch the created
            // controls, and customSettings must be read before LocalizeControls, which uses it to
            // decide which custom rows to show.
            InitializeComponent();
            customSettings = CloudAdminCommon.Access.ConfigDataAccessor.CustomFieldsSettings;
            LocalizeControls();
            // Starts at the user control's own collection; the recursion reaches tableLayoutPanel1
            // and every control inside it.
            RegisterFocusLostHandlers(Controls);
        }
        /// <summary>
        /// References the general control LostFocus event to store the changed settings
        /// </summary>
        /// <param name="controls"></param>
        private void RegisterFocusLostHandlers(Control.ControlCollection controls)
        {
            // Depth-first: each child collection is handled before the control itself, so every
            // control at every level gets the handler, including labels and the table panel.
            foreach (Control c in controls)
            {
                RegisterFocusLostHandlers(c.Controls);
                c.LostFocus += ValueChanged;
            }
        }
        /// <summary>
        /// Stores the changed settings
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ValueChanged(object sender, EventArgs e)
        {
            // The return value is discarded; the call is made only so that m_Properties reflects
            // the current control values.
            GetProperties();
        }
        /// <summary>
        /// Localizes the controls texts
        /// </summary>
        private void LocalizeControls( )
        {
            //Labels
            labelHost.Text = PlugInVMware.Properties.Resources.Properties_EsxHost;
            labelCredentials.Text = PlugInVMware.Properties.Resources.Properties_Credentials;
            labelProtocol.Text = PlugInVMware.Properties.Resources.Properties_Protocol;
            labelDeleteObjects.Text = CloudAdminResources.Resources.Sync_DeleteOptions;
            labelCompareField.Text = PlugInVMware.Properties.Resources.Properties_CompareField;
            buttonXSync.Text = CloudAdminResources.Resources.Sync_SynchNow;
            checkBoxStructure.Text = CloudAdminResources.Resources.Sync_SynchSubFolders;
            checkBoxFlat.Text = CloudAdminResources.Resources.Sync_SyncFlat;
            labelXGeneral.Text = PlugInVMware.Properties.Resources.Properties_General;
            labelXFieldMapping.Text = PlugInVMware.Properties.Resources.Properties_FieldMappings;
            labelXOptions.Text = PlugInVMware.Properties.Resources.Properties_Options;
            labelSyncType.Text = PlugInVMware.Properties.Resources.Properties_SyncType;
            buttonXCommandLine.Text = CloudAdminResources.Resources.Button_CommandLineSync;
            labelNameMapping.Text = PlugInVMware.Properties.Resources.Properties_NameMapping;

            // The keys are cast to SyncDeleteOptions in GetProperties and looked up by
            // SetComboIndexKeyString, so they must match the enum values. The same holds for the
            // sync type, mapping and protocol lists below.
            comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.Delete,
                                        CloudAdminResources.Resources.Sync_DeleteOptionDelete));
            comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.ShowDeleteIcon,
                                        CloudAdminResources.Resources.Sync_DeleteOptionShowDeleteIcon));
            comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.Ignore,
                                        CloudAdminResources.Resources.Sync_DeleteOptionIgnore));

            // Keys 0 and 1 are cast to SyncType in GetProperties, and checkBoxFlat_CheckedChanged
            // selects index 0, so this item must stay first.
            comboBoxExSyncType.Items.Add(new KeyValueIntString(0,
                                    PlugInVMware.Properties.Resources.SyncType_HostAndClusters));
            comboBoxExSyncType.Items.Add(new KeyValueIntString(1,
                                     PlugInVMware.Properties.Resources.SyncType_VMsAndTemplates));

            comboBoxExMapping.Items.Add(new KeyValueIntString((int)SyncMapping.NameName,
                                        PlugInVMware.Properties.Resources.SyncMapping_NameName));
            comboBoxExMapping.Items.Add(new KeyValueIntString((int)SyncMapping.NameIPv4,
                                        PlugInVMware.Properties.Resources.SyncMapping_IPv4Name));
            
            // Key 1 is added before key 0, so the index and the key differ; selection therefore
            // goes through SetComboIndexKeyString by key, never by index.
            comboBoxExProtocol.Items.Add(new KeyValueIntString(1,
                                       PlugInVMware.Properties.Resources.VMwareSettings_UseProtocolAlwaysRDP));
            comboBoxExProtocol.Items.Add(new KeyValueIntString(0,
                                       PlugInVMware.Properties.Resources.VMwareSettings_UseProtocolWindowsOthers));

            //disable sections if not necessary
            if(!customSettings.UseForESXSync || string.IsNullOrEmpty(customSettings.Custom3Text))
            {
                // Rows 6, 7 and 8 of the designer layout hold Custom1, Custom2 and Custom3, and a
                // height of 0 hides a row. With UseForESXSync off, all three collapse whatever
                // their text is. Example: UseForESXSync on and Custom2Text empty collapses row 7,
                // while rows 6 and 8 get 27.
                tableLayoutPanel1.RowStyles[8].Height = 0;
            }
            else
            {
                labelCustom3.Text = customSettings.Custom3Text;
                SetESXProperties(comboBoxExCustom3);
                tableLayoutPanel1.RowStyles[8].Height = 27;
            }
            if(!customSettings.UseForESXSync || string.IsNullOrEmpty(customSettings.Custom2Text))
            {
                tableLayoutPanel1.RowStyles[7].Height = 0;
            }
            else
            {
                labelCustom2.Text = customSettings.Custom2Text;
                SetESXProperties(comboBoxExCustom2);
                tableLayoutPanel1.RowStyles[7].Height = 27;
            }
            if(!customSettings.UseForESXSync || string.IsNullOrEmpty(customSettings.Custom1Text))
            {
                tableLayoutPanel1.RowStyles[6].Height = 0;
            }
            else
            {
                labelCustom1.Text = customSettings.Custom1Text;
                SetESXProperties(comboBoxExCustom1);
                tableLayoutPanel1.RowStyles[6].Height = 27;
            }
        }
        /// <summary>
        /// Sets the items of a combo Box to the partial properties of a ESX host
        /// </summary>
        /// <param name="combo"></param>
        private void SetESXProperties(DevComponents.DotNetBar.Controls.ComboBoxEx combo)
        {
            // Clearing first keeps a repeated call from duplicating entries. These items are plain
            // strings rather than KeyValueIntString, and these combos are not DropDownList, so
            // GetProperties reads their Text, which can be one of these names or free input.
            combo.Items.Clear();
            combo.Items.Add("Creator");
            combo.Items.Add("Memory");
            combo.Items.Add("Owner");
            combo.Items.Add("ToolsStatus");
            combo.Items.Add("ToolsVersion");
            combo.Items.Add("GuestOSFullname");
        }

        /// <summary>
        /// Gets the EsxSyncProperties of the current control
        /// </summary>
        /// <returns></returns>
        private EsxSyncProperties GetProperties()
        {
            // Lazy creation; later calls update the same object instead of replacing it.
            if (m_Properties == null)
            {
                m_Properties = new EsxSyncProperties();
            }
            m_Properties.EsxHost = textBoxEsxHost.Text;
            // Needs a selected credential node whose Tag holds a Guid, or the unboxing cast
            // throws. Each of the following combos likewise needs a selected KeyValueIntString
            // item, because a null SelectedItem makes the Key access throw.
            m_Properties.CredId = (Guid)comboTreeCredentials.SelectedNode.Tag;
            m_Properties.DeleteOption = (CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions)((KeyValueIntString)comboBoxExDeleteObjects.SelectedItem).Key;
            m_Properties.SyncType = (SyncType)((KeyValueIntString)comboBoxExSyncType.SelectedItem).Key;
            m_Properties.Mapping = (SyncMapping)((KeyValueIntString)comboBoxExMapping.SelectedItem).Key;
            m_Properties.ProtocolMapping = (ProtocolMapping)((KeyValueIntString)comboBoxExProtocol.SelectedItem).Key;
            m_Properties.FlatSync = checkBoxFlat.Checked;
            // The last sync time has no input control, so it comes from m_LastSynced, which
            // SetProperties and the sync button maintain.
            m_Properties.LastSync = m_LastSynced;
            m_Properties.Custom1 = comboBoxExCustom1.Text;
            m_Properties.Custom2 = comboBoxExCustom2.Text;
            m_Properties.Custom3 = comboBoxExCustom3.Text;
            return m_Properties;
        }
        /// <summary>
        /// Sets the data to the control
        /// </summary>
        /// <param name="props"></param>
        private void SetProperties(EsxSyncProperties props )
        {
            // The combos are matched by key, which relies on LocalizeControls having already
            // filled their item lists in the constructor.
            textBoxEsxHost.Text = props.EsxHost;
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExDeleteObjects, (int)props.DeleteOption);
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExSyncType, (int)props.SyncType);
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExMapping, (int)props.Mapping);
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExProtocol, (int)props.ProtocolMapping);

            // The credential tree is refilled before the stored CredId is selected in it.
            ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
            ComboTreeHelper.SetItem(comboTreeCredentials, props.CredId);

            CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);

            checkBoxFlat.Checked = props.FlatSync;
            // Setting Checked to its current value raises no CheckedChanged in WinForms, so the
            // handler is called directly. Because it runs after the sync type was set, a flat sync
            // forces the sync type back to index 0.
            checkBoxFlat_CheckedChanged(null, null);

            comboBoxExCustom1.Text = props.Custom1;
            comboBoxExCustom2.Text = props.Custom2;
            comboBoxExCustom3.Text = props.Custom3;

            // Keeps the stored time so that GetProperties returns it unchanged until a sync runs.
            m_LastSynced = props.LastSync;

            // Reads m_BaseItem.ItemId, so BaseItem must be set before Properties. The button is
            // enabled only with SyncRun permission and outside create mode.
            buttonXSync.Enabled = (CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId,
                                            CloudAdminCommon.Security.SecurityIdents.SyncRun)) && !m_CreateItem;
        }

        /// <summary>
        /// Gets EsxSyncProperties
        /// </summary>
        public object Properties
        {
            get
            {
                // Refreshes the cached object from the controls, then returns that same instance.
                GetProperties();
                return m_Properties;
            }
            set
            {
                // Null or any value of another type falls back to a new default EsxSyncProperties.
                if (value != null && value is EsxSyncProperties)
                {
                    m_OrgProperties = (EsxSyncProperties)value;
                }
                else
                {
                    m_OrgProperties = new EsxSyncProperties();
                }
                SetProperties(m_OrgProperties);
            }
        }
        /// <summary>
        /// Sets whole control to read only or not
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                CustomizeControls();
            }
        }
        /// <summary>
        /// Sets the editable status of all controls
        /// </summary>
        private void CustomizeControls( )
        {
            comboBoxExCompare.Enabled = !m_ReadOnly;
            comboTreeCredentials.Enabled = !m_ReadOnly;
            labelHost.Enabled = !m_ReadOnly;
            labelCredentials.Enabled = !m_ReadOnly;
            labelDeleteObjects.Enabled = !m_ReadOnly;
            labelSyncType.Enabled = !m_ReadOnly;
            checkBoxFlat.Enabled = !m_ReadOnly;
            // The sync type also stays locked while flat sync is checked, which matches
            // checkBoxFlat_CheckedChanged.
            comboBoxExSyncType.Enabled = !m_ReadOnly && !checkBoxFlat.Checked ;
            labelCompareField.Enabled = !m_ReadOnly;
            textBoxEsxHost.ReadOnly = m_ReadOnly;
            comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
            // Unlike SetProperties, this ignores m_CreateItem, so setting ReadOnly after
            // CreateItem can enable the button again; the order in which the host sets them
            // matters.
            buttonXSync.Enabled = (CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId,
                                                        CloudAdminCommon.Security.SecurityIdents.SyncRun)) && !m_ReadOnly;
            labelNameMapping.Enabled = !m_ReadOnly;
            comboBoxExMapping.Enabled = !m_ReadOnly;
            // Only visibility changes here; the row heights were already set in LocalizeControls.
            comboBoxExCustom1.Visible = customSettings.UseForESXSync && !string.IsNullOrEmpty(customSettings.Custom1Text);
            comboBoxExCustom2.Visible = customSettings.UseForESXSync && !string.IsNullOrEmpty(customSettings.Custom2Text);
            comboBoxExCustom3.Visible = customSettings.UseForESXSync && !string.IsNullOrEmpty(customSettings.Custom3Text);
        }

        /// <summary>
        /// Starts the sync
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonXSync_Click(object sender, EventArgs e)
        {
            // props is m_Properties itself. LastSync is read back from it after StartSyncVMware,
            // so any value the sync stores there reaches m_LastSynced and the label.
            EsxSyncProperties props = GetProperties();
            if (m_CreateItem)
            {
                // A new item must be saved before it can be synced. A missing operator or a failed
                // save shows a message and returns without asking to sync.
                if (m_SaveOperator == null || !m_SaveOperator.Save(false, false))
                {
                    DevComponents.DotNetBar.TaskDialog.Show(this, new DevComponents.DotNetBar.TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                                DevComponents.DotNetBar.eTaskDialogIcon.Exclamation, CloudAdminResources.Resources.Sync_SaveFailedTitle,
                                CloudAdminResources.Resources.Sync_SaveFailedDetails, DevComponents.DotNetBar.eTaskDialogButton.Ok));
                    return;
                }
            }

            //after saving just run sync
            var erg = DevComponents.DotNetBar.TaskDialog.Show(this, new DevComponents.DotNetBar.TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                            DevComponents.DotNetBar.eTaskDialogIcon.Exclamation, PlugInVMware.Properties.Resources.RunSyncTitle,
                            PlugInVMware.Properties.Resources.RunSyncAreYouSure,
                            DevComponents.DotNetBar.eTaskDialogButton.Yes | DevComponents.DotNetBar.eTaskDialogButton.No));
            // Any answer other than Yes leaves everything unchanged.
            if (erg == DevComponents.DotNetBar.eTaskDialogResult.Yes)
            {
                SyncHelper.StartSyncVMware(this, m_BaseItem, props, false);
                m_LastSynced = props.LastSync;
                CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
            }
        }
        /// <summary>
        /// Sets the control to create mode if item does not exist
        /// </summary>
        public bool CreateItem
        {
            set
            {
                if (value)
                {
                    // Only true is applied and false is ignored, so once in create mode the
                    // control stays there. The button is disabled at once, and SetProperties
                    // checks the flag again.
                    m_CreateItem = value;
                    buttonXSync.Enabled = false;
                }
            }
        }
        /// <summary>
        /// Sets the save operator
        /// </summary>
        public ICustomPropertiesDialogSave SaveOperator { set => m_SaveOperator = value; }
        /// <summary>
        /// Handles Flat sync mode
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void checkBoxFlat_CheckedChanged(object sender, EventArgs e)
        {
            // Flat sync forces the first sync type item, key 0, and locks the combo; unchecking
            // only unlocks it and keeps the current selection.
            if (checkBoxFlat.Checked)
            {
                comboBoxExSyncType.SelectedIndex = 0;
                comboBoxExSyncType.Enabled = false;
            }
            else
            {
                comboBoxExSyncType.Enabled = true;
            }
        }

        /// <summary>
        /// Opens the dialog to take a command line
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonXCommandLine_Click(object sender, EventArgs e)
        {
            // Passes the fixed type string "VM" and the item id, so BaseItem must be set; the
            // dialog is modal.
            CloudAdminCommon.Dialogs.SyncCommandLineInfo frm =
                        new CloudAdminCommon.Dialogs.SyncCommandLineInfo("VM", m_BaseItem.ItemId);
            frm.ShowDialog();
        }
    }
}
