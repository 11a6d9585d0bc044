using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CloudAdminUI.Dialogs;
using CloudAdminResources;
using DevComponents.DotNetBar;
using DevComponents.AdvTree;
using CommonUIHelper.KeyValue;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;


namespace CloudAdminUI.DockControls {
  public partial class FindControl : UserControl, IFloatExtension,
    IDockControlClose {
    #region PrivateVariables
    /// <summary>
    /// Icon handed out through FloatWindowIcon. This class never sets it, so it stays null until
    /// the host assigns one.
    /// </summary>
    private System.Drawing.Icon m_Icon;
    private AdvTree m_AdvTree = null;
    private DataGridViewXLayoutSaver m_LayoutSaver = null;
    //attributes which decides if the events just are allowed to execute
    //headache can really depend on the order of the events
    private bool m_DoNotRefresh = true;
    //the last selected type of node
    private Guid m_LastSelectedNodeType = Guid.Empty;
    //the last selected attribute
    private int m_LastSelectedAttribute = -1;
    //all items from the tree to search in
    private List<FindItem> m_AllItems = new List<FindItem>();
    //timer for the typing remind
    private Timer m_Timer;
    
    #endregion

    #region PublicVariables
    /// <summary>
    /// Assigning the tree always reloads m_AllItems. It does not run a search; the grid is only
    /// refilled by ExecuteFind.
    /// </summary>
    public AdvTree AdvTree {
      get { return m_AdvTree; }
      set { m_AdvTree = value; RefreshData(); }
    }
    #endregion

    #region Constructor
    public FindControl() {
      InitializeComponent();
      LocalizeControls();
      // The layout saver is created before any data is bound. Every ExecuteFind depends on it to
      // save and restore column widths, order and sorting.
      m_LayoutSaver = new DataGridViewXLayoutSaver("FindControl", dataGridViewX1);
      m_LayoutSaver.SetGridLayout();
      dataGridViewX1.SelectionChanged += dataGridViewX1_SelectionChanged;
      dataGridViewX1.DoubleClick += dataGridViewX1_DoubleClick;
      dataGridViewX1.MouseClick += dataGridViewX1_MouseClick;
      textBoxFind.Leave += new EventHandler(textBoxFind_Leave);
      textBoxFind.Enter += new EventHandler(textBoxFind_Enter);
      buttonItemContextMenu.PopupOpen += buttonItemContextMenu_PopupOpen;
      buttonItemContextMenu.PopupFinalized += buttonItemContextMenu_PopupFinalized;
      // Called by hand with no rows in the grid, so the buttons start in the "nothing selected"
      // state: Goto disabled, Connect and Start hidden.
      dataGridViewX1_SelectionChanged(null, null);
      HelpRequested += new HelpEventHandler(FindControl_HelpRequested);
      // Runs after InitializeComponent and LocalizeControls. A TextChanged raised while the saved
      // find text is restored therefore sees a null m_Timer and returns early.
      m_Timer = new Timer();
      //set the timer interval from the settings
      if (ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout > 0) {
        m_Timer.Interval = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
      }
      m_Timer.Tick += new EventHandler(m_Timer_Tick);
    }
    #endregion

    #region TextBoxEnterLeaveEventHandler
    /// <summary>
    /// text field has the focus
    /// </summary>
    void textBoxFind_Enter(object sender, EventArgs e) {
      // Turns off the desktop Delete shortcut while the text box has focus, so pressing Delete
      // edits the search text instead of acting on the tree. textBoxFind_Leave turns it back on.
      DesktopAccessor.DesktopInterface.SetDelShortcut(false);
    }

    /// <summary>
    /// text field has lost the focus
    /// </summary>
    void textBoxFind_Leave(object sender, EventArgs e) {
      DesktopAccessor.DesktopInterface.SetDelShortcut(true);
    }
    #endregion

    #region TimerTickEventHandler
    void m_Timer_Tick(object sender, EventArgs e) {
      // One-shot timer: it is stopped on the first tick, so each pause in typing gives exactly one
      // search.
      if (m_Timer.Enabled) {
        m_Timer.Stop();
      }
      this.ExecuteFind();
    }
    #endregion

    #region DatagridEventHandler
    /// <summary>
    /// right click in the dataview
    /// </summary>
    void dataGridViewX1_MouseClick(object sender, MouseEventArgs e) {
      if (e.Button == MouseButtons.Right) {
        if (dataGridViewX1.SelectedRows.Count != 1) {
          return;
        }
        DataGridView.HitTestInfo myHitTest = dataGridViewX1.HitTest(e.X, e.Y);
        // A right click only moves the selection when exactly one row is selected and the click
        // hits a different row. With several rows selected, or a click outside any row, the
        // selection stays as it is, so the context menu acts on the rows that were already
        // selected.
        if (dataGridViewX1.SelectedRows[0].Index != myHitTest.RowIndex && myHitTest.RowIndex > -1) {
          dataGridViewX1.Rows[dataGridViewX1.SelectedRows[0].Index].Selected = false;
          dataGridViewX1.Rows[myHitTest.RowIndex].Selected = true;
        }
      }
    }

    void FindControl_HelpRequested(object sender, HelpEventArgs hlpevent) {
      HelpFileCaller.OpenHelpTopic(HelpTopicIds.Find);
    }

    void dataGridViewX1_DoubleClick(object sender, EventArgs e) {
      Point myClientPoint = dataGridViewX1.PointToClient(Cursor.Position);
      // Runs only when the double click lands on a row. The visible buttons set the priority:
      // Connect, then Start, then Goto. This matches the node type of the selection as set in
      // SelectionChanged.
      if (dataGridViewX1.HitTest(myClientPoint.X, myClientPoint.Y).RowIndex > -1) {
        if (buttonXConnect.Visible) {
          buttonXConnect_Click(null, null);
        } else if (buttonXStart.Visible) {
          buttonXStart_Click(null, null);
        } else {
          buttonXGoto_Click(null, null);
        }
      }
    }
    #endregion
        
    #region LocalizeMethods
    private void LocalizeControls() {
      buttonItemProperties.Text = Properties.Resources.Find_Button_Properties;
      buttonItemProperties.Image = Images.preferences16;
      // The "&" mnemonic markers are stripped from the context menu texts. The toolbar button
      // texts set further down keep them.
      buttonItemGoto.Text = Properties.Resources.Find_Button_Goto.Replace("&", string.Empty);
      buttonItemGoto.Image = Images.arrow_right_blue16;
      buttonItemCopy.Text = Properties.Resources.Find_Button_Copy.Replace("&", string.Empty);
      buttonItemCopy.Image = Images.copy16;
      buttonXRefresh.Text = Properties.Resources.Find_Button_Refresh;
      buttonXRefresh.Image = Images.data_refresh16;
      labelXFind.Text = Properties.Resources.Find_Text;
      labelXIn.Text = Properties.Resources.Find_In;
      labelXAttribute.Text = Properties.Resources.Find_Attribute;
      comboBoxExAttribute.Items.Clear();
      // These keys are what CheckMatchingCriteria and RefreshData test against. 0 to 2 need only
      // the name and description. 3 to 5 and 10 to 12 need the item properties to be loaded. The
      // custom keys start at 10, so adding built-in attributes does not shift them.
      comboBoxExAttribute.Items.Add(new KeyValueIntString(0, Properties.Resources.Find_Attribute_Name));
      comboBoxExAttribute.Items.Add(new KeyValueIntString(1, Properties.Resources.Find_Attribute_Description));
      comboBoxExAttribute.Items.Add(new KeyValueIntString(2, Properties.Resources.Find_Attribute_NameDescription));
      comboBoxExAttribute.Items.Add(new KeyValueIntString(3, Properties.Resources.Find_Attribute_Destination));
      comboBoxExAttribute.Items.Add(new KeyValueIntString(4, Properties.Resources.Find_Attribute_IpAddress));
      comboBoxExAttribute.Items.Add(new KeyValueIntString(5, Properties.Resources.Find_Attribute_Username));
      if (!String.IsNullOrEmpty(ConfigDataAccessor.CustomFieldsSettings.Custom1Text)) {
        comboBoxExAttribute.Items.Add(new KeyValueIntString(10, ConfigDataAccessor.CustomFieldsSettings.Custom1Text));
      }
      if (!String.IsNullOrEmpty(ConfigDataAccessor.CustomFieldsSettings.Custom2Text)) {
        comboBoxExAttribute.Items.Add(new KeyValueIntString(11, ConfigDataAccessor.CustomFieldsSettings.Custom2Text));
      }
      if (!String.IsNullOrEmpty(ConfigDataAccessor.CustomFieldsSettings.Custom3Text)) {
        comboBoxExAttribute.Items.Add(new KeyValueIntString(12, ConfigDataAccessor.CustomFieldsSettings.Custom3Text));
      }
      // Index 2 is the combined "name or description" entry. It must stay at position 2 in the
      // list above.
      comboBoxExAttribute.SelectedIndex = 2;
      comboBoxExIn.Items.Clear();
      comboBoxExIn.Items.Add(Properties.Resources.Find_In_All);
      comboBoxExIn.Items.Add(Properties.Resources.Find_In_Connections);
      comboBoxExIn.Items.Add(Properties.Resources.Find_In_Credentials);
      comboBoxExIn.Items.Add(Properties.Resources.Find_In_Applications);
      // The order of the "in" entries matters: RefreshData reads index 0 as all, 1 as connections,
      // 2 as credentials and 3 as applications.
      comboBoxExIn.SelectedIndex = 0;
      //
      columnHeaderName.HeaderText = Properties.Resources.Find_Column_Name;
      columnHeaderDescription.HeaderText = Properties.Resources.Find_Column_Description;
      columnHeaderPath.HeaderText = Properties.Resources.Find_Column_Path;
      columnHeaderType.HeaderText = Properties.Resources.Find_Column_Type;
      columnHeaderDestination.HeaderText = Properties.Resources.Find_Column_Destination;
      columnHeaderIpAddress.HeaderText = Properties.Resources.Find_Column_IPAddress;
      //
      buttonXConnect.Text = Properties.Resources.Find_Button_Connect;
      buttonXConnect.Image = Images.server_to_client16;
      buttonXGoto.Text = Properties.Resources.Find_Button_Goto;
      buttonXGoto.Image = Images.arrow_right_blue16;
      buttonXStart.Text = Properties.Resources.Find_Button_Start;
      buttonXStart.Image = Images.application_run16;
      if (ConfigDataAccessor.ApplicationSettings.SaveFindItems) {
        InternalSettings myInternalSettings = ConfigDataAccessor.InternalSettings;
        // Restored before m_DoNotRefresh is cleared. The change events these assignments raise can
        // reload data, but they never search.
        KeyValueComboHelper.SetComboIndexKeyString(comboBoxExAttribute, myInternalSettings.FindSettings.Attribute);
        textBoxFind.Text = myInternalSettings.FindSettings.FindText;
        comboBoxExIn.SelectedIndex = myInternalSettings.FindSettings.InType;
      }
      m_DoNotRefresh = false;
    }
    #endregion


    #region FloatWindowIcon
    /// <summary>
    /// The icon for the float window
    /// </summary>
    public Icon FloatWindowIcon {
      get { return m_Icon; }
      set { m_Icon = value; }
    }
    #endregion

    #region ContextMenuEventHandler
    void buttonItemContextMenu_PopupFinalized(object sender, EventArgs e) {
      //remove all extension items
      List<string> myButtonItemsToRemove = new List<string>();
      foreach (ButtonItem myItem in buttonItemContextMenu.SubItems) {
        // Only items tagged "ExtensionItem" are removed, so the built-in Goto, Copy and Properties
        // entries remain in the menu across openings.
        if (myItem.Tag is string && (string)myItem.Tag == "ExtensionItem") {
          myButtonItemsToRemove.Add(myItem.Name);
        }
      }
      foreach (string myName in myButtonItemsToRemove) {
        buttonItemContextMenu.SubItems.Remove(myName);
      }
      // Reverses the group separator that PopupOpen puts on the first built-in item once extension
      // items have been inserted above it.
      buttonItemContextMenu.SubItems[0].BeginGroup = false;
    }

    void buttonItemContextMenu_PopupOpen(object sender, PopupOpenEventArgs e) {
      if (dataGridViewX1.SelectedRows.Count == 0) {
        return;
      }
      // Extension items are looked up only for the first selected row, even when several rows are
      // selected.
      List<ButtonItem> myItems =
          PlugInAccessor.GetExtensionMenuItemsForNode(
          ((FindItem)dataGridViewX1.SelectedRows[0].DataBoundItem).BaseItem, dataGridViewX1, null);
      if (myItems.Count == 0) {
        return;
      }
      buttonItemContextMenu.SubItems[0].BeginGroup = true;
      int myPosition = 0;
      foreach (ButtonItem myItem in myItems) {
        // Inserted at the top in the order returned, ahead of the three built-in items.
        buttonItemContextMenu.SubItems.Insert(myPosition, myItem);
        myPosition++;
      }
    }
    #endregion

    #region TopControl
    #region DatagridEventHandler
    void dataGridViewX1_SelectionChanged(object sender, EventArgs e) {
      if (dataGridViewX1.SelectedRows.Count == 0) {
        buttonXGoto.Enabled = false;
        buttonXConnect.Visible = false;
        buttonXStart.Visible = false;
        buttonItemCopy.Enabled = false;
        buttonItemGoto.Enabled = false;
        buttonItemProperties.Enabled = false;
        return;
      }
      //allow goto even more as one item is selected
      buttonXGoto.Enabled = true;
      //only one item selected
      if (dataGridViewX1.SelectedRows.Count == 1) {
        FindItem myFindItem = (FindItem)dataGridViewX1.SelectedRows[0].DataBoundItem;
        //only react if the nodetype is really changed
        if (myFindItem.NodeType == m_LastSelectedNodeType) {
          return;
        }
        buttonXGoto.Visible = true;
        buttonXStart.Visible =
            (myFindItem.NodeType == NodeTypeIds.Application);
        buttonXConnect.Visible =
            (myFindItem.NodeType == NodeTypeIds.Connection);
        buttonItemCopy.Enabled = true;
        buttonItemGoto.Enabled = true;
        buttonItemProperties.Enabled = true;
        //more as one item is selected
      } else if (dataGridViewX1.SelectedRows.Count > 1) {
        //reset the check values
        bool myAllConnections = true;
        bool myAllApplications = true;
        //one item can always call goto so its easier to reset here
        //module is anew set later on one item selected
        buttonXGoto.Visible = false;
        //check if all items have the same nodetype or using the same connection
        foreach (DataGridViewRow myRow in dataGridViewX1.SelectedRows) {
          FindItem myFindItem = (FindItem)myRow.DataBoundItem;
          if (myFindItem.NodeType != NodeTypeIds.Application) {
            myAllApplications = false;
          }
          if (myFindItem.NodeType != NodeTypeIds.Connection) {
            myAllConnections = false;
          }
        }
        //show the buttons if neccessary or not
        buttonXStart.Visible = myAllApplications;
        buttonXConnect.Visible = myAllConnections;
        buttonItemGoto.Enabled = false;
        buttonItemCopy.Enabled = false;
        // Properties is enabled for a multi-row selection only when every selected row has the
        // same node type, either all connections or all applications. Copy and the Goto menu entry
        // always work on a single row.
        buttonItemProperties.Enabled = (myAllConnections || myAllApplications);
      }
    }
    #endregion

    #region EventHandler
    public void FocusSearchField() {
      textBoxFind.Focus();
    }

    private void textBoxFind_TextChanged(object sender, EventArgs e) {
      // Guards against TextChanged firing during construction, before the timer exists.
      if (null == m_Timer) {
        return;
      }
      if (m_Timer.Enabled) {
        m_Timer.Stop();
      }
      // Setting Enabled is the same as starting the timer. When the configured timeout is 0 or
      // less, it runs with the Interval set in the constructor instead of being skipped.
      m_Timer.Enabled = true;
      int myTimeout = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
      //only if a timeout is configured set the interval and start the timer
      if (myTimeout > 0) {
        m_Timer.Interval = myTimeout;
        m_Timer.Start();
      }
    }

    private void comboBoxExAttribute_SelectedIndexChanged(object sender, EventArgs e) {
      //if the next batch of items must be loaded (Id + Name + Description [0-2] to
      //Destination, IpAddress[3-4] na dthis again lead to username[5] of the credentials)
      if (m_LastSelectedAttribute < 3 && ((KeyValueIntString)comboBoxExAttribute.SelectedItem).Key > 2) {
        RefreshData();
      }
      //execute the find for all criteria where no new data must be loaded
      //and the datasource must not be renewed
      ExecuteFind();
    }

    void comboBoxExIn_SelectedIndexChanged(object sender, EventArgs e) {
      // Changing the scope always rebuilds m_AllItems from the tree before filtering.
      RefreshData();
      ExecuteFind();
    }
    #endregion

    #region OtherMethods
    private void RefreshData() {
      //set the wait cursor
      //May lead to some time when the user is waiting
      Cursor = Cursors.WaitCursor;
      //save the attribute which needs the refresh
      m_LastSelectedAttribute =
          ((KeyValueIntString)comboBoxExAttribute.SelectedItem).Key;
      //no tree to search in -> nothing to do here
      if (m_AdvTree == null) {
        Cursor = Cursors.Default;
        return;
      }
      //the nodes - may be empty
      Node myConnectionNode = null, myCredentialNode = null, myApplicationNode = null;
      //clear the list with the items to find
      m_AllItems.Clear();
      //reads the nodes of the advtree (the current three nodes)
      foreach (Node myNode in m_AdvTree.Nodes) {
        // Only top-level nodes tagged with one of the three root Guids are used. Any other root
        // node is ignored.
        if (myNode.Tag is Guid) {
          Guid NodeInternTypeId = (Guid)myNode.Tag;
          if (NodeInternTypeId == ConnectionManager.ID_CONNECTIONS_ROOT) {
            myConnectionNode = myNode;
          } else if (NodeInternTypeId == ConnectionManager.ID_CREDENTIALS_ROOT) {
            myCredentialNode = myNode;
          } else if (NodeInternTypeId == ConnectionManager.ID_APPLICATIONS_ROOT) {
            myApplicationNode = myNode;
          }
        }
      }
      //read the credentials
      if (comboBoxExIn.SelectedIndex == 2 || comboBoxExIn.SelectedIndex == 0) {
        if (myCredentialNode != null) {
          //cast the nodes baseitem to the local type of the item
          List<IBaseItem> myCredentials = TreeHelper.GetNodeChildBaseItemsByType(myCredentialNode, null, Guid.Empty);
          //load each baseitem to the allitems list
          if (myCredentials != null) {
            foreach (IBaseItem myBaseItem in myCredentials) {
              this.m_AllItems.Add(TreeViewItemInFindItem(myBaseItem));
            }
            myCredentials.Clear();
          }
        }
      }
      //read the connections
      if (comboBoxExIn.SelectedIndex == 1 || comboBoxExIn.SelectedIndex == 0) {
        if (myConnectionNode != null) {
          //cast the nodes baseitem to the local type of the item
          List<IBaseItem> myConnections = TreeHelper.GetNodeChildBaseItemsByType(myConnectionNode, null, Guid.Empty);
          //load each baseitem to the allitems list
          if (myConnections != null) {
            foreach (IBaseItem myBaseItem in myConnections) {
              this.m_AllItems.Add(TreeViewItemInFindItem(myBaseItem));
            }
            myConnections.Clear();
          }
        }
      }
      //read the applications
      if (comboBoxExIn.SelectedIndex == 3 || comboBoxExIn.SelectedIndex == 0) {
        if (myApplicationNode != null) {
          //cast the nodes baseitem to the local type of the item
          List<IBaseItem> myApplications = TreeHelper.GetNodeChildBaseItemsByType(myApplicationNode, null, Guid.Empty);
          //load each baseitem to the allitems list
          if (myApplications != null) {
            foreach (IBaseItem myBaseItem in myApplications) {
              this.m_AllItems.Add(this.TreeViewItemInFindItem(myBaseItem));
            }
            myApplications.Clear();
          }
        }
      }
      //set the cursor as default again if we are finished
      Cursor = Cursors.Default;
    }

    private void ExecuteFind() {
      // Returns without doing anything until LocalizeControls has finished.
      if (m_DoNotRefresh) {
        return;
      }
      //set the wait cursor
      //May lead to some time when the user is waiting
      Cursor = Cursors.WaitCursor;
      //filter all items until we have reached all of them
      List<FindItem> myFoundItems = new List<FindItem>();
      if (m_AllItems != null) {
        //find the items (if necessary)
        foreach (FindItem myItem in this.m_AllItems) {
          //many are your criteria many are your finds
          if (this.CheckMatchingCriteria(myItem)) {
            myFoundItems.Add(myItem);
          }
        }
      }
      //set the layout (get current columns width and order
      //then add the columns and fill them with data and set again the columns width and order
      //also sorting is reused)
      this.m_LayoutSaver.GetAndSaveLayout();
      dataGridViewX1.SuspendLayout();
      if (myFoundItems != null) {
        SortableBindingList<FindItem> myFindItems = new SortableBindingList<FindItem>(myFoundItems);
        dataGridViewX1.DataSource = myFindItems;
      } else {
        dataGridViewX1.DataSource = null;
      }
      dataGridViewX1.ResumeLayout();
      m_LayoutSaver.SetGridLayout();
      this.Cursor = Cursors.Default;
    }

    //converts a Connection/Credential or Application item to a finditem item
    private FindItem TreeViewItemInFindItem(IBaseItem baseItem) {
      FindItem myFindItem = new FindItem();
      //set the baseitem
      myFindItem.BaseItem = baseItem;
      //set the description
      myFindItem.Description = baseItem.Description;
      //set the name
      myFindItem.DisplayName = baseItem.Text;
      //set the path of the assigned item (if possible)
      try {
        // The cast to the concrete BaseItem and the lookup of the assigned node may throw. Any
        // failure leaves DisplayPath empty instead of dropping the item. Segments separated by ";"
        // are shown separated by "\".
        myFindItem.DisplayPath =
            ((CloudAdminAPI.DataObjects.BaseItem)baseItem).GetAssignedNode().FullPath.Replace(';', '\\');
      }
      catch (Exception) {
        //just keep the path empty (maybe the path is assigned wrong or doesn't exist)
      }
      //loads the id
      myFindItem.Id = baseItem.ItemId;
      //load the nodetype
      myFindItem.NodeType = baseItem.NodeTypeId;
      myFindItem.TypeText = NodeTypesAccessor.GetNodeType(baseItem.NodeTypeId).Text;
      //loads the typeimage
      myFindItem.TypeImage = ImagesAccessor.GetImage16(baseItem.ImageId);
      //the properties - only filled if we need them
      object myProperties = null;
      //read only the properties when necessary
      if (m_LastSelectedAttribute > 2) {
        //display the destination, ipaddress, username depending on the typ of the node
        if (baseItem.NodeTypeId == NodeTypeIds.Connection) {
          string myConnectionProperties =
              DataAccessor.PropertiesGet(baseItem.ItemId, baseItem.NodeTypeId,
              NodeRolePropertyIds.ConnectionProperties);
          if (!string.IsNullOrEmpty(myConnectionProperties)) {
            myProperties = SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties), myConnectionProperties);
          }
        } else if (baseItem.NodeTypeId == NodeTypeIds.Application) {
          string myApplicationProperties =
              DataAccessor.PropertiesGet(baseItem.ItemId, baseItem.NodeTypeId, NodeRolePropertyIds.ExtAppProperties);
          if (!string.IsNullOrEmpty(myApplicationProperties)) {
            myProperties = SerializerFunctions.GetObjectFromXmlString(typeof(ExtAppProperties), myApplicationProperties);
          }

        } else if (baseItem.NodeTypeId == NodeTypeIds.Credential) {
          string myCredentialProperties =
              DataAccessor.PropertiesGet(baseItem.ItemId, baseItem.NodeTypeId, NodeRolePropertyIds.CredentialProperties);
          if (!string.IsNullOrEmpty(myCredentialProperties)) {
            myProperties = SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties), myCredentialProperties);
          }
        }
      }
      if (myProperties != null) {
        if (myProperties is ConnectionProperties) {
          myFindItem.Destination = ((ConnectionProperties)myProperties).Destination;
          myFindItem.IpAddress = ((ConnectionProperties)myProperties).IpAddress;
          myFindItem.Custom1 = ((ConnectionProperties)myProperties).Custom1;
          myFindItem.Custom2 = ((ConnectionProperties)myProperties).Custom2;
          myFindItem.Custom3 = ((ConnectionProperties)myProperties).Custom3;
        } else if (myProperties is ExtAppProperties) {
          // For an application, Destination holds the file name, so a destination search also
          // matches application files.
          myFindItem.Destination = ((ExtAppProperties)myProperties).Filename;
        } else if (myProperties is CredentialsProperties) {
          myFindItem.Username = ((CredentialsProperties)myProperties).Username;
        }
      }
      return myFindItem;
    }

    //check if the item has to be listed or not
    private bool CheckMatchingCriteria(FindItem item) {
      //clean the input
      string myCriteria = textBoxFind.Text.Trim();
      int mySelectedAttribute = ((KeyValueIntString)comboBoxExAttribute.SelectedItem).Key;
      //no criteria is defined so add it
      if (myCriteria.Length == 0) {
        return true;
      }
      //name
      if (mySelectedAttribute == 0) {
        // The match is a case-insensitive substring test that uses invariant lowercasing. It calls
        // methods on the field, so a null field throws here. This includes property fields that
        // were not loaded.
        if (item.DisplayName.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //description
      } else if (mySelectedAttribute == 1) {
        if (item.Description.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //name or description
      } else if (mySelectedAttribute == 2) {
        if (item.DisplayName.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1 ||
          item.Description.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //destination
      } else if (mySelectedAttribute == 3) {
        if (item.Destination.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //ipaddress
      } else if (mySelectedAttribute == 4) {
        if (item.IpAddress.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //username
      } else if (mySelectedAttribute == 5) {
        if (item.Username.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //custom1
      } else if (mySelectedAttribute == 10) {
        if (item.Custom1.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //custom2
      } else if (mySelectedAttribute == 11) {
        if (item.Custom2.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      //custom3
      } else if (mySelectedAttribute == 12) {
        if (item.Custom3.ToLowerInvariant().IndexOf(myCriteria.ToLowerInvariant()) > -1) {
          return true;
        }
      }
      // An unknown attribute key never matches.
      return false;
    }
    #endregion

    #region ButtonEventHandler
    private void buttonItemGoto_Click(object sender, EventArgs e) {
      //get the node
      Node myNode =
          ((FindItem)dataGridViewX1.SelectedRows[0].DataBoundItem).BaseItem.GetAssignedNode();
      //if we don't know how to go at least select the node
      DesktopAccessor.DesktopInterface.NavigationTree.SelectedNode = myNode;
      DesktopAccessor.DesktopInterface.NavigationTree.SelectedNode.EnsureVisible();
    }

    private void buttonItemProperties_Click(object sender, EventArgs e) {
      CustomPropertiesDialog myDialog = null;
      //only one node is selected
      if (dataGridViewX1.SelectedRows.Count == 1) {
        //show the dialog for the single item without a tree
        myDialog =
            new CustomPropertiesDialog(
                ((FindItem)dataGridViewX1.SelectedRows[0].DataBoundItem).BaseItem, null);
      } else {
        //fill a temp list with the ids of the selected items
        List<Guid> myNodeIds = new List<Guid>();
        foreach (DataGridViewRow myRow in dataGridViewX1.SelectedRows) {
          myNodeIds.Add(((FindItem)myRow.DataBoundItem).BaseItem.ItemId);
        }
        //show the dialog with no parent defined
        myDialog = new CustomPropertiesDialog(myNodeIds);
      }
      // The dialog is modal, and the grid is not refreshed afterwards.
      myDialog.ShowDialog();
    }

    private void buttonXGoto_Click(object sender, EventArgs e) {
      buttonItemGoto_Click(null, null);
    }

    private void buttonXConnect_Click(object sender, EventArgs e) {
      foreach (DataGridViewRow myRow in dataGridViewX1.SelectedRows) {
        // Each selected row gets its own Connect call. The Connect button is only visible when
        // every selected row is a connection.
        ConnectionManagerAccessor.ConnectionManager.Connect(((FindItem)myRow.DataBoundItem).Id);
      }
    }

    private void buttonXStart_Click(object sender, EventArgs e) {
      foreach (DataGridViewRow myRow in dataGridViewX1.SelectedRows) {
        ExtAppManagerAccessor.ExtAppManager.Start(((FindItem)myRow.DataBoundItem).Id, Guid.Empty, false);
      }
    }
    #endregion

    #region ClosingInformation
    public void DockControlClosing() {
      m_LayoutSaver.GetAndSaveLayout();
      // Saved only when the setting is on. The same setting controls restoring them in
      // LocalizeControls. InType is stored as the index of the "in" entry, so the list order must
      // stay stable.
      if (ConfigDataAccessor.ApplicationSettings.SaveFindItems) {
          InternalSettings myInternalSettings = ConfigDataAccessor.InternalSettings;
        myInternalSettings.FindSettings.Attribute = ((KeyValueIntString)comboBoxExAttribute.SelectedItem).Key;
        myInternalSettings.FindSettings.FindText = textBoxFind.Text;
        myInternalSettings.FindSettings.InType = comboBoxExIn.SelectedIndex;
          ConfigDataAccessor.InternalSettings = myInternalSettings;
      }
    }
    #endregion

    #region ContextMenuButtonItemHandler
    private void buttonItemCopy_Click(object sender, EventArgs e) {
      //one item is always selected had it was in the context menu
      IBaseItem myBaseItem =
          ((FindItem)dataGridViewX1.SelectedRows[0].DataBoundItem).BaseItem;
      // When BaseItem is null, nothing is copied and the clipboard keeps what it held before.
      if (null == myBaseItem) {
        return;
      }
      //set the data for copy only
      Clipboard.SetDataObject(new DataObject(
          new NodesCopyData() {
            NodeIds = new List<Guid>() { myBaseItem.ItemId },
            Copy = true, CopyNodeTypeId = (myBaseItem.NodeTypeId)
          }));
    }
    #endregion

    #region Refresh
    /// <summary>
    /// reload the tree and filter again
    /// </summary>
    public void RefreshContent() {
      RefreshData();
      ExecuteFind();
    }
    
    private void buttonXRefresh_Click(object sender, EventArgs e) {
      RefreshData();
      ExecuteFind();
    }
    #endregion

    #endregion
  }
}
