/*
 * Edits the sync settings of one item through a form. The Properties setter keeps the given object
 * as the original and loads its values into the controls through SetProperties. The Properties
 * getter and every control's LostFocus rebuild a single working HyperVSyncProperties from the
 * controls through GetProperties. BaseItem must be assigned before Properties or ReadOnly is set,
 * since both read its ItemId. The Sync button saves a new item first, asks for confirmation, then
 * starts the sync and refreshes the last-sync label.
 */
using CloudAdminAPI.Interfaces;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CommonHelper;
using CommonUIHelper.KeyValue;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using PlugInVMware.DataObjects;
using PlugInVMware.Helper;
using PlugInVMware.Properties;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace PlugInVMware.Controls
{
  public partial class HyperVSyncPropertiesControl : UserControl, IPropertiesControl, INodeRolePropertiesBaseItemAccess, IPropertiesItemCreate, IPropertiesItemAccessSave
  {
    private IBaseItem m_BaseItem;

    /// <summary>
    /// Holds the last sync time loaded by SetProperties or updated after a sync. GetProperties
    /// copies it into LastSync, so rebuilding from the controls does not lose it. It stays at
    /// MinValue until Properties is set.
    /// </summary>
    DateTime m_LastSynced = DateTime.MinValue;

    public IBaseItem BaseItem
    {
      get { return m_BaseItem; }
      set { m_BaseItem = value; }
    }

    /// <summary>
    /// The order matters: the controls must exist before they are localized and filled, and the
    /// focus handlers are attached to the finished control tree.
    /// </summary>
    public HyperVSyncPropertiesControl() {
      InitializeComponent();

      LocalizeControls();
      RegisterFocusLostHandlers(this.Controls);
    }

    /// <summary>
    /// Walks the tree depth first, so every nested control, including the layout panel, gets the
    /// handler.
    /// </summary>
    private void RegisterFocusLostHandlers(Control.ControlCollection controls)
    {
      foreach (Control c in controls)
      {
        RegisterFocusLostHandlers(c.Controls);
        c.LostFocus += ValueChanged;
      }
    }

    /// <summary>
    /// Keeps m_Properties matching the controls whenever any control loses focus.
    /// </summary>
    private void ValueChanged(object sender, EventArgs e)
    {
      GetProperties();
    }
    
    /// <summary>
    /// Each combo item pairs an enum value cast to int with localized text. SetProperties later
    /// selects items by that int key. The sync type combo gets a single entry.
    /// </summary>
    private void LocalizeControls()
    {
      labelHost.Text = Resources.Properties_HyperVHost;
      labelCredentials.Text = Resources.Properties_Credentials;
      labelDeleteObjects.Text = CloudAdminResources.Resources.Sync_DeleteOptions;
      labelCompareField.Text = Resources.Properties_CompareField;
      buttonXSync.Text = CloudAdminResources.Resources.Sync_SynchNow;
      checkBoxStructure.Text = CloudAdminResources.Resources.Sync_SynchSubFolders;
      checkBoxFlat.Text = CloudAdminResources.Resources.Sync_SyncFlat;
      labelXGeneral.Text = Resources.Properties_General;
      labelXOptions.Text = Resources.Properties_Options;
      labelSyncType.Text = Resources.Properties_SyncType;
      buttonXCommandLine.Text = CloudAdminResources.Resources.Button_CommandLineSync;

      comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.Delete, CloudAdminResources.Resources.Sync_DeleteOptionDelete));
      comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.ShowDeleteIcon, CloudAdminResources.Resources.Sync_DeleteOptionShowDeleteIcon));
      comboBoxExDeleteObjects.Items.Add(new KeyValueIntString((int)CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.Ignore, CloudAdminResources.Resources.Sync_DeleteOptionIgnore));

      comboBoxExSyncType.Items.Add(new KeyValueIntString((int)SyncType.Host, Resources.SyncType_HostAndClusters));
    }

    /// <summary>
    /// Reuses one lazily created m_Properties object. Every call overwrites its fields, and the
    /// Properties getter returns this same object each time. m_OrgProperties is never touched here.
    /// </summary>
    private HyperVSyncProperties GetProperties()
    {
      if (m_Properties == null)
      {
        m_Properties = new HyperVSyncProperties();
      }
      
      m_Properties.HyperVHost = textBoxHyperVHost.Text;
      // The credential id is only taken when a credential node is selected, whose Tag holds a Guid;
      // the two combo casts below assume an item is selected in each.
      if (comboTreeCredentials.SelectedNode != null)
        m_Properties.CredId = (Guid)comboTreeCredentials.SelectedNode.Tag;
      m_Properties.DeleteOption = (SyncOptions.SyncDeleteOptions)((KeyValueIntString)comboBoxExDeleteObjects.SelectedItem).Key;
      m_Properties.SyncType = (SyncType)((KeyValueIntString)comboBoxExSyncType.SelectedItem).Key;
      m_Properties.FlatSync = checkBoxFlat.Checked;
      m_Properties.LastSync = m_LastSynced;
      return m_Properties;
    }

    /// <summary>
    /// The credential tree is filled before SetItem, which looks up CredId among its nodes. The
    /// Sync button is enabled only when the user holds the SyncRun right for the item and the
    /// control is not in create mode, so CreateItem should be set before Properties.
    /// </summary>
    private void SetProperties(HyperVSyncProperties props)
    {
      textBoxHyperVHost.Text = props.HyperVHost;
      KeyValueComboHelper.SetComboIndexKeyString(comboBoxExDeleteObjects, (int)props.DeleteOption);
      KeyValueComboHelper.SetComboIndexKeyString(comboBoxExSyncType, (int)props.SyncType);

      ComboTreeHelper.FillWithCredentials(comboTreeCredentials);
      ComboTreeHelper.SetItem(comboTreeCredentials, props.CredId);
      checkBoxFlat.Checked = props.FlatSync;

      buttonXSync.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.SyncRun) && !m_CreateItem;

      m_LastSynced = props.LastSync;
      CommonSyncHelper.SetLastSyncLabel(labelLastSync, props.LastSync);
    }

    private bool m_CreateItem;
    private bool m_ReadOnly;
    private HyperVSyncProperties m_Properties;
    /// <summary>
    /// Holds the object passed to the Properties setter, or a fresh default object.
    /// </summary>
    private HyperVSyncProperties m_OrgProperties;
    private ICustomPropertiesDialogSave m_SaveOperator;

    public object Properties
    {
      get
      {
        GetProperties();
        return m_Properties;
      }
      set
      {
        // A null value or an object of another type falls back to default properties instead of
        // throwing.
        if (value != null && value is HyperVSyncProperties)
        {
          m_OrgProperties = (HyperVSyncProperties)value;
        }
        else
        {
          m_OrgProperties = new HyperVSyncProperties();
        }
        SetProperties(m_OrgProperties);
      }
    }

    public bool ReadOnly
    {
      set
      {
        m_ReadOnly = value;

        comboBoxExCompare.Enabled = !m_ReadOnly;
        comboTreeCredentials.Enabled = !m_ReadOnly;
        labelHost.Enabled = !m_ReadOnly;
        labelCredentials.Enabled = !m_ReadOnly;
        labelDeleteObjects.Enabled = !m_ReadOnly;
        labelSyncType.Enabled = !m_ReadOnly;
        comboBoxExSyncType.Enabled = !m_ReadOnly;
        checkBoxFlat.Enabled = !m_ReadOnly;
        labelCompareField.Enabled = !m_ReadOnly;
        // The host box is made read-only rather than disabled, while the other inputs and their
        // labels are disabled.
        textBoxHyperVHost.ReadOnly = m_ReadOnly;
        comboBoxExDeleteObjects.Enabled = !m_ReadOnly;
        buttonXSync.Enabled = DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.SyncRun) && !m_ReadOnly;
      }
    }
    /// <summary>
    /// When the item is still being created, it must first be saved through the save operator; a
    /// missing operator or a failed save shows a message and aborts. Only a Yes answer to the
    /// confirmation starts the sync. Afterwards prop.LastSync is read back into m_LastSynced and
    /// the label.
    /// </summary>
    private void buttonXSync_Click(object sender, EventArgs e)
    {
      HyperVSyncProperties prop = GetProperties();
      if (m_CreateItem)
      {
        if (m_SaveOperator == null || !m_SaveOperator.Save(false, false))
        {
          TaskDialog.Show(this, new TaskDialogInfo("Sample Admin Suite 2020",
                                                                                    eTaskDialogIcon.Information,
                                                                                    CloudAdminResources.Resources.Sync_SaveFailedTitle,
                                                                                    CloudAdminResources.Resources.Sync_SaveFailedDetails,
                                                                                    eTaskDialogButton.Ok));
          return;
        }
      }
      var td = new TaskDialogInfo("Sample Admin Suite 2020",
                                  eTaskDialogIcon.Information,
                                  Resources.RunSyncTitle,
                                  Resources.RunSyncAreYouSure,
                                  eTaskDialogButton.Yes | eTaskDialogButton.No);
      if (TaskDialog.Show(this, td) != eTaskDialogResult.Yes)
        return;

      SyncHelper.StartSyncHyperV(this, m_BaseItem, prop, false);
      m_LastSynced = prop.LastSync;
      CommonSyncHelper.SetLastSyncLabel(labelLastSync, prop.LastSync);
    }

    /// <summary>
    /// Only true has an effect. Assigning false leaves create mode and the button state unchanged.
    /// </summary>
    public bool CreateItem
    {
      set
      {
        if (value)
        {
          m_CreateItem = value;
          buttonXSync.Enabled = false;
        }
      }
    }

    public ICustomPropertiesDialogSave SaveOperator
    {
      set { m_SaveOperator = value; }
    }

    /// <summary>
    /// Opens the command-line dialog for this item, passing the fixed "HV" code and the item id.
    /// </summary>
    private void buttonXCommandLine_Click(object sender, EventArgs e)
    {
      SyncCommandLineInfo cmdInfo = new SyncCommandLineInfo("HV", m_BaseItem.ItemId);
      cmdInfo.ShowDialog();
    }
  }
}
