using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using CloudAdminAPI;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Roles;
using CloudAdminCommon.Security;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminUI.Properties;
using CommonHelper.Helper;
using CommonUIHelper.KeyValue;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using BaseItem = CloudAdminAPI.DataObjects.BaseItem;
namespace CloudAdminUI.Dialogs
{
    public class CustomPropertiesDialog : Office2007Form, IPropertiesDialogRoleAccessor, ICustomPropertiesDialogSave, ICustomPropertiesDialogSetTitle
    {
        private bool m_MultiEdit;
        private bool m_ProfileMode;
        private bool m_CreateCredOutside;

        private MultiEditItems m_MultiEditItemsDialog;
        private INodeType m_MultiEditNodeType;
        private WorkingProfileSettings m_WorkingProfileDetails;
        private IBaseItem m_BaseItem;
        private Node m_AssignedNode;
        private List<INodeRoleProperties> m_NodeRoleProperties = new List<INodeRoleProperties>();
        private INodeType m_NodeType;
        private List<IPropertiesItemData> m_PropertiesData = new List<IPropertiesItemData>();
        private List<IPropertiesItemData> m_PropertiesDataBackup = new List<IPropertiesItemData>();
        private List<IPropertiesItemUsage> m_PropertiesUsage = new List<IPropertiesItemUsage>();
        private List<IPropertiesItemUsage> m_PropertiesUsageBackup = new List<IPropertiesItemUsage>();
        private string m_CurrentInheritedData = string.Empty;
        private List<SecurityGroupAssignments> m_SecurityGroupAssignments = new List<SecurityGroupAssignments>();
        private bool m_CreateItem;
        private bool m_IgnoreDestinationDefault;
        private INodeRoleProperties m_LastSelectedPropertyControl;
        private bool m_NodeChangedByCode;
        private bool m_SecurityReadOnly;
        private bool m_SecurityReadOnlyPersonal;
        private bool m_QuickConnectMode;
        private bool m_DefaultSettingsMode;
        private bool m_DoNotSaveUsage;
        private Guid m_DefaultPropertiesId = Guid.Empty;
        public string m_QuickConnectConnection = string.Empty;
        public ConnectionProtocols m_QuickConnectProtocol;
        public ConnectionPlace m_QuickConnectConnPlace = ConnectionPlace.Desktop;
        private List<IPropertiesItemData> m_DefaultPropertiesData;

        private List<Guid> m_MultiEditRemoveDefaultProps;
        private List<Guid> m_MultiEditRemovePersonalProps;
        private Dictionary<Guid, PropertiesUsageTypes> m_MultiEditUsageTypes;
        private List<Guid> m_MultiEditSetUsage;
        private List<Guid> m_MultiEditStartItemIds;
        private List<Guid> m_MultiEditAffectedItemsIds;
        private List<IPropertiesItemMultiEdit> m_MultiEditTags;

        private AdvTree m_SourceTree;
        private Node m_SecurityNode;

        private bool m_HideGeneralSection;
        private bool m_UseAsQuickConnect;
        private bool m_UseAsDefaultProperties;
        public bool HideGeneralSection
        {
            set { m_HideGeneralSection = value; }
        }
        public bool UseAsQuickConnect
        {
            set { m_UseAsQuickConnect = value; }
        }
        public bool UseAsDefaultProperties
        {
            set { m_UseAsDefaultProperties = value; }
        }
        public bool CreateCredOutside
        {
            get { return m_CreateCredOutside; }
            set
            {
                m_CreateCredOutside = value;
                if (value)
                {
                    buttonXNext.Visible = buttonXPrevious.Visible = false;
                }
            }
        }
        public Guid LastCreatedGuid
        {
            get { return m_BaseItem.ItemId; }
        }
        public CustomPropertiesDialog(WorkingProfileSettings profile)
        {
            m_MultiEdit = true;
            m_ProfileMode = true;
            BaseItem baseItem = new BaseItem();
            baseItem.ItemId = profile.Id;
            baseItem.NodeTypeId = BaseIds.NodeTypeIds.Connection;
            baseItem.ImageId = BaseIds.ImageIds.Connection;
            baseItem.Text = profile.Name;
            baseItem.Description = profile.Description;
            m_MultiEditTags = new List<IPropertiesItemMultiEdit>();
            foreach (WorkingProfileDetails det in profile.Details)
            {
                PropertiesItemMultiEdit multiEdit = new PropertiesItemMultiEdit();
                multiEdit.PropertiesId = det.NodeRolePropertyId;
                multiEdit.MultiEditTags = new List<string>();
                foreach (string tag in det.PropertyTags)
                {
                    if (!multiEdit.MultiEditTags.Contains(tag)) multiEdit.MultiEditTags.Add(tag);
                }
            }
            if (profile.Details != null)
            {
                m_PropertiesData.Clear();
                foreach (WorkingProfileDetails det in profile.Details)
                {
                    IPropertiesItemMultiEdit multiEdit = new PropertiesItemMultiEdit();
                    multiEdit.PropertiesId = det.NodeRolePropertyId;
                    multiEdit.MultiEditTags = new List<string>();
                    foreach (string tag in det.PropertyTags)
                    {
                        multiEdit.MultiEditTags.Add(tag);
                    }
                    m_MultiEditTags.Add(multiEdit);
                    PropertiesItemData data = new PropertiesItemData();
                    data.ItemId = profile.Id;
                    data.PropertiesId = det.NodeRolePropertyId;
                    data.XmlData = det.PropertiesXml;
                    m_PropertiesData.Add(data);
                }
                PropertiesItemData baseData = new PropertiesItemData();
                baseData.ItemId = profile.Id;
                baseData.PropertiesId = BaseIds.NodeRolePropertyIds.BaseProperties;
                baseData.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(IBaseItem), baseItem);
                m_PropertiesData.Add(baseData);
            }
            m_WorkingProfileDetails = profile;
            InternalInit(baseItem, null);
        }
        public CustomPropertiesDialog(IBaseItem baseItem, AdvTree sourceTree, bool hideGeneralSection)
        {
            m_MultiEdit = false;
            m_HideGeneralSection = hideGeneralSection;
            InternalInit(baseItem, sourceTree);
        }
        public CustomPropertiesDialog(IBaseItem baseItem, AdvTree sourceTree)
        {
            m_MultiEdit = false;
            InternalInit(baseItem, sourceTree);
            
        }
        public CustomPropertiesDialog(List<Guid> multiEditIds)
        {
            m_MultiEdit = true;
            m_MultiEditRemoveDefaultProps = new List<Guid>();
            m_MultiEditRemovePersonalProps = new List<Guid>();
            m_MultiEditUsageTypes = new Dictionary<Guid, PropertiesUsageTypes>();
            m_MultiEditSetUsage = new List<Guid>();
            m_MultiEditStartItemIds = multiEditIds;
            m_MultiEditTags = new List<IPropertiesItemMultiEdit>();
            InternalInit(null, null);
            advTree1_SelectedIndexChanged(null, null);
            checkBoxXMultiEditSetUsage_CheckedChanged(null, null);
        }
        public CustomPropertiesDialog(Guid defaultPropertiesId)
        {
            m_MultiEdit = false;
            m_DefaultSettingsMode = true;
            m_DefaultPropertiesId = defaultPropertiesId;
            IBaseItem baseItem = DataAccessor.BaseItemGet(defaultPropertiesId);
            if (baseItem == null)
            {
                m_CreateItem = true;
                baseItem = new BaseItem();
                baseItem.ItemId = defaultPropertiesId;
                baseItem.NodeTypeId = BaseIds.NodeTypeIds.Connection;
                baseItem.ImageId = BaseIds.ImageIds.Connection;
            }
            InternalInit(baseItem, null);
        }
        private void InternalInit(IBaseItem baseItem, AdvTree sourceTree)
        {
            InitializeComponent();
            this.tableLayoutPanel1.Visible = m_MultiEdit;
            this.buttonXDefault.Click += new EventHandler(buttonXDefault_Click);
            this.buttonXInherit.Click += new EventHandler(buttonXInherit_Click);
            this.buttonXPersonal.Click += new EventHandler(buttonXPersonal_Click);
            Cursor.Current = Cursors.WaitCursor;
            if (m_DefaultPropertiesData == null)
            {
                m_DefaultPropertiesData = DataAccessor.PropertiesGetAll(DataAccessor.ID_DEFAULT_CONNECTION);
            }
            if (m_DefaultPropertiesData == null)
            {
                m_DefaultPropertiesData = new List<IPropertiesItemData>();
            }
            buttonXPersonal.Visible = EnvironmentAccessor.CurrentEnvironment.EnvironmentType != EnvironmentTypes.Settings;
            checkBoxXMultiEditRemovePersonalProps.Visible = EnvironmentAccessor.CurrentEnvironment.EnvironmentType != EnvironmentTypes.Settings;
            LocalizeControls();
            m_SourceTree = sourceTree;
            if (ProfileAccessor.Profile.PropertiesWindow != null)
            {
                WindowsFormPropertiesHelper.LoadWindowProperties(this, ProfileAccessor.Profile.PropertiesWindow);
                WindowsFormPropertiesHelper.CheckForValidScreen2(this, ProfileAccessor.Profile.PropertiesWindow);
            }
            if (m_ProfileMode)
            {
                buttonXNext.Visible = false;
                buttonXPrevious.Visible = false;
                this.Text = Resources.WorkingProfile_Title;
                m_NodeRoleProperties.Clear();
                m_NodeRoleProperties =
                    NodeRolePropertiesAccessor.GetNodeTypeProperties(BaseIds.NodeTypeIds.Connection);
                if (m_NodeRoleProperties == null)
                {
                    m_NodeRoleProperties = new List<INodeRoleProperties>();
                }
                m_BaseItem = new BaseItem();
                m_BaseItem.NodeTypeId = BaseIds.NodeTypeIds.Connection;
                m_BaseItem.ImageId = BaseIds.ImageIds.Connection;
                m_BaseItem.Private = false;
                tableLayoutPanel1.Visible = false;
                tableLayoutPanel2.Visible = false;
                m_BaseItem = new BaseItem();
                m_BaseItem.ItemId = m_WorkingProfileDetails.Id;
                m_BaseItem.NodeTypeId = BaseIds.NodeTypeIds.Connection;
                m_BaseItem.ImageId = BaseIds.ImageIds.Connection;
                m_BaseItem.Private = false;
                m_BaseItem.Text = m_WorkingProfileDetails.Name;
                m_BaseItem.Description = m_WorkingProfileDetails.Description;
                LoadNodeRoleProperties();
                LoadAssignedRoles(GetAllRoles());
            }
            else if (m_MultiEdit)
            {
                checkBoxXMultiEditInfos.Visible = true;
                labelMultiEditInfos.Visible = true;
                panelMultiEditItems.Visible = true;
                buttonXMultiEditList.Image = CloudAdminResources.Images.notebook_preferences24;
                buttonXNext.Visible = false;
                buttonXPrevious.Visible = false;
                Guid itemId = m_MultiEditStartItemIds[0];
                if (TreeBuilder.m_LinkedItems.ContainsKey(itemId)) itemId = TreeBuilder.m_LinkedItems[itemId];
                IBaseItem baseItemMultiEdit = DataAccessor.BaseItemGet(itemId);
                INodeType nodeType = NodeTypesAccessor.GetNodeType(baseItemMultiEdit.NodeTypeId);
                m_MultiEditNodeType = nodeType;
                this.Text = Resources.MultiEdit_Title + " - " + nodeType.Text;
                m_NodeRoleProperties.Clear();
                m_NodeRoleProperties =
                    NodeRolePropertiesAccessor.GetNodeTypeProperties(baseItemMultiEdit.NodeTypeId);
                if (m_NodeRoleProperties == null)
                {
                    m_NodeRoleProperties = new List<INodeRoleProperties>();
                }
                m_BaseItem = new BaseItem();
                m_BaseItem.ItemId = Guid.Empty;
                m_BaseItem.NodeTypeId = baseItemMultiEdit.NodeTypeId;
                m_BaseItem.ImageId = nodeType.ImageId;
                m_BaseItem.Private = false;
                PropertiesItemData data = new PropertiesItemData();
                data.ItemId = m_BaseItem.ItemId;
                data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof (BaseItem), m_BaseItem);
                data.PropertiesId = BaseIds.NodeRolePropertyIds.BaseProperties;
                m_PropertiesData.Add(data);
                LoadNodeRoleProperties();
                LoadAssignedRoles(GetAllRoles());
                foreach (Guid id in m_MultiEditStartItemIds)
                {
                    MultiEditItems.AddChildIdsForMultiEdit(ref m_MultiEditAffectedItemsIds, id, 0);
                }
            }
            else if (baseItem!=null && baseItem.ItemId == DataAccessor.ID_DEFAULT_CONNECTION)
            {
                buttonXNext.Visible = buttonXPrevious.Visible = false;
                tableLayoutPanel2.Visible = false;
                LoadData(baseItem);
                this.Text = Resources.DefaultConnection_Title;
            }
            else if (baseItem==null)
            {
                m_QuickConnectMode = true;
                this.Text = Resources.QuickConnectDialog_Title;
                buttonXOK.Text = Resources.QuickConnectDialog_ButtonConnect;
                buttonXNext.Visible = buttonXPrevious.Visible = false;
                tableLayoutPanel2.Visible = false;
                m_NodeRoleProperties.Clear();
                m_NodeRoleProperties =
                    NodeRolePropertiesAccessor.GetNodeTypeProperties(BaseIds.NodeTypeIds.Connection);
                if (m_NodeRoleProperties == null)
                {
                    m_NodeRoleProperties = new List<INodeRoleProperties>();
                }
                m_BaseItem = new BaseItem();
                m_BaseItem.ItemId = ConnectionManager.ID_FOR_QUICKCONNECT;
                m_BaseItem.NodeTypeId = BaseIds.NodeTypeIds.Connection;
                m_BaseItem.ImageId = BaseIds.ImageIds.Connection;
                LoadData(m_BaseItem);
            }
            else
            {
                if (baseItem.ItemId == Guid.Empty)
                {
                    m_CreateItem = true;
                    baseItem.ItemId = Guid.NewGuid();
                    if (baseItem.NodeTypeId == BaseIds.NodeTypeIds.Credential)
                    {
                        baseItem.Private = true;
                    }
                    buttonXNext.Enabled = buttonXPrevious.Enabled = false;
                }
                LoadData(baseItem);
                if (m_CreateItem && baseItem.NodeTypeId == BaseIds.NodeTypeIds.Connection)
                {
                    try
                    {
                    ActiveDataForItemProperties folderConns =
                        DataAccessor.GetActiveDataForItemProperties(baseItem.ParentItemId,
                                                                    BaseIds.NodeRolePropertyIds.FolderConnection);
                    FolderConnectionProperties folderConnectionProperties =
                        (FolderConnectionProperties)
                        SerializerFunctions.GetObjectFromXmlString(typeof (FolderConnectionProperties),
                                                                   folderConns.XmlData);
                    if ((int)folderConnectionProperties.Protocol > 0)
                    {
                            IPropertiesItemData data =
                                m_DefaultPropertiesData.Find(
                                    cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.ConnectionProperties);
                            bool isnew = false;
                        if (data == null)
                        {
                                isnew = true;
                                data = new PropertiesItemData();
                                data.ItemId = baseItem.ItemId;
                                data.PropertiesId = BaseIds.NodeRolePropertyIds.ConnectionProperties;
                        }
                        if (data != null)
                        {
                                data.XmlData = SerializerFunctions.GetXmlStringForObject(
                                    typeof (ConnectionProperties), new ConnectionProperties());
                            ConnectionProperties props =
                                    (ConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties), data.XmlData);

                                    props.Protocol = (ConnectionProtocols)((int)folderConnectionProperties.Protocol - 1);
                                data.XmlData = SerializerFunctions.GetXmlStringForObject(
                                    typeof (ConnectionProperties), props);
                                if (!isnew)
                                {
                                    m_PropertiesData.Remove(data);
                                }
                                m_PropertiesData.Add(data);
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            if (m_SourceTree == null)
            {
                buttonXNext.Enabled = false;
                buttonXPrevious.Enabled = false;
            }
            HelpButtonClicked += new CancelEventHandler(CustomPropertiesDialog_HelpButtonClicked);
            HelpRequested += new HelpEventHandler(CustomPropertiesDialog_HelpRequested);
            advTree1.BeforeNodeSelect += new AdvTreeNodeCancelEventHandler(advTree1_BeforeNodeSelect);
            advTree1.SelectedIndexChanged += new EventHandler(advTree1_SelectedIndexChanged);
            FormClosing += new FormClosingEventHandler(CustomPropertiesDialog_FormClosing);
            // Starte den ersten Node
            if (advTree1.Nodes.Count > 0) advTree1.SelectedNode = advTree1.Nodes[0];
            if (panelDetailControl.Controls[0] != null) panelDetailControl.Controls[0].Select();
            Cursor.Current = Cursors.Default;
        }
        private void LoadWorkingProfileData()
        {
            
        }
        private void CustomPropertiesDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            ProfileAccessor.Profile.PropertiesWindow = WindowsFormPropertiesHelper.SaveWindowProperties(this);
        }
        private void CustomPropertiesDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            CustomPropertiesDialog_HelpButtonClicked(null, null);
        }
        void CustomPropertiesDialog_HelpButtonClicked(object sender, CancelEventArgs e)
        {
            if (e!=null) e.Cancel = true;
            if (m_MultiEdit)
            {
                HelpFileCaller.OpenHelpTopic(HelpTopicIds.ProfilePropertiesMulti);
                return;
            }
            if (advTree1.SelectedNode == null) return;
            HelpFileCaller.OpenHelpTopic((HelpTopicIds)((INodeRoleProperties)advTree1.SelectedNode.Tag).HelpTopicId);
        }
        public List<Guid> GetAllRoles()
        {
            List<Guid> activeList = new List<Guid>();
            foreach (INodeRoleProperties role in NodeRolePropertiesAccessor.GetNodeTypeProperties(m_BaseItem.NodeTypeId))
            {
                if (role.ShowAlways) continue;
                INodeRole nodeRole = NodeRolesAccessor.GetNodeRole(role.NodeRoleId);
                if (nodeRole.NotForQuickConnect) continue;
                if (role.DoNotShowOnRootNode && m_BaseItem.ItemId == ConnectionManager.ID_CREDENTIALS_ROOT) continue;
                if (!activeList.Contains(nodeRole.NodeRoleId)) activeList.Add(nodeRole.NodeRoleId);
            }
            return activeList;
        }
        private void LocalizeControls()
        {
            buttonXCancel.Text = CloudAdminResources.Resources.ButtonCancel;
            buttonXOK.Text = CloudAdminResources.Resources.ButtonOK;
            buttonItemPropertiesDefaultRemove.Text = CloudAdminResources.Resources.ButtonRemove;
            buttonItemPropertiesPersonalRemove.Text = CloudAdminResources.Resources.ButtonRemove;
            labelMultiEditInfos.Text = Resources.CustomProperties_MultiEditInfos;
            checkBoxXMultiEditRemoveDefaultProps.Text = Resources.CustomProperties_MultiEditRemoveDefaultProps;
            checkBoxXMultiEditRemovePersonalProps.Text = Resources.CustomProperties_MultiEditRemovePersonalProps;
            checkBoxXMultiEditSetUsage.Text = Resources.CustomProperties_MultiEditSetUsage;
        }
        private void LoadNodeRoleProperties()
        {
            advTree1.Nodes.Clear();
            PropertiesAllowedEnvironmentTypes environmentType = PropertiesAllowedEnvironmentTypes.Settings;
            if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Application)
            {
                environmentType = PropertiesAllowedEnvironmentTypes.Application;
            }
            foreach (INodeRoleProperties role in m_NodeRoleProperties)
            {
                if (m_ProfileMode && (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles  || role.RolePropertiesId == BaseIds.NodeRolePropertyIds.ConnectionProperties || role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)) continue;
                if (m_HideGeneralSection && (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties ||
                                             role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles ||
                                             role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)) continue;
                if (m_QuickConnectMode && (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles || role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)) continue;
                if (m_DefaultSettingsMode && (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles || role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)) continue;
                if (m_BaseItem.ItemId.Equals(ConnectionManager.ID_CONNECTIONS_ROOT) && role.DoNotShowOnRootNode) continue;
                if ((role.AllowedEnvironmentTypes & (int)environmentType) != (int)environmentType) continue;
                Guid roleId = Guid.Empty;
                if (!roleId.Equals(role.ShowOnParentNodeRoleId))
                {
                    bool found = false;
                    Guid itemId = m_BaseItem.ParentItemId;
                    while (!roleId.Equals(itemId))
                    {
                        List<Guid> baseRoleIdList =
                            DataAccessor.BaseItemRolesGet(itemId);
                        if (baseRoleIdList != null && baseRoleIdList.Contains(role.ShowOnParentNodeRoleId))
                        {
                            found = true;
                            break;
                        }
                        IBaseItem baseItem = DataAccessor.BaseItemGet(itemId);
                        if (baseItem != null)
                        {
                            itemId = baseItem.ParentItemId;
                        }
                    }
                    if (!found) continue;
                }
                roleId = Guid.Empty;
                if (!roleId.Equals(role.DoNotShowOnParentNodeRoleId))
                {
                    bool found = false;
                    Guid itemId = m_BaseItem.ParentItemId;
                    while (!roleId.Equals(itemId))
                    {
                        List<Guid> baseRoleIdList =
                            DataAccessor.BaseItemRolesGet(itemId);
                        if (baseRoleIdList != null && baseRoleIdList.Contains(role.DoNotShowOnParentNodeRoleId))
                        {
                            found = true;
                            break;
                        }
                        IBaseItem baseItem = DataAccessor.BaseItemGet(itemId);
                        if (baseItem != null)
                        {
                            itemId = baseItem.ParentItemId;
                        }
                    }
                    if (found) continue;
                }
                AddRole(role);
                if (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity && m_BaseItem.Private)
                {
                    if (m_SecurityNode != null)
                    {
                        m_SecurityNode.Visible = false;
                    }
                }
                if (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                {
                    ((BaseProperties)role.PropertyControl).SetPrivatePublic = new SetPrivatePublic(SetPrivatePublic);
                }
                if (typeof(INodeRolePropertiesBaseItemAccess).IsInstanceOfType(role.PropertyControl))
                {
                    ((INodeRolePropertiesBaseItemAccess)role.PropertyControl).BaseItem = m_BaseItem;
                }
                if (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                {
                    ((BaseRoles) role.PropertyControl).RoleAccessor = this;
                }
            }
        }
        private void LoadAssignedRoles(List<Guid> assignedRoleIds)
        {
            SetNodeRole(NodeRolesAccessor.GetNodeRole(BaseIds.NodeRoleIds.General), true);
            if (assignedRoleIds == null) return;
            foreach (Guid roleId in assignedRoleIds)
            {
                SetNodeRole(NodeRolesAccessor.GetNodeRole(roleId), true);
            }
        }
        public void SetNodeRole(INodeRole roleCategory, bool active)
        {
            if (roleCategory == null) return;
            foreach (Node node in advTree1.Nodes)
            {
                if (((INodeRole)node.Tag).NodeRoleId == roleCategory.NodeRoleId)
                {
                    node.Visible = active;
                    break;
                }
            }
        }
        public void RemoveNodeRolesNotActive(List<Guid> activeIds)
        {
            if (activeIds == null) activeIds = new List<Guid>();
            foreach (Node node in advTree1.Nodes)
            {
                INodeRole nodeRole = (INodeRole) node.Tag;
                if (activeIds.Contains(nodeRole.NodeRoleId)) continue;
                bool isBaseRole = false;
                foreach (INodeRoleProperties role in m_NodeRoleProperties)
                {
                    if (role.NodeRoleId == nodeRole.NodeRoleId && role.ShowAlways)
                    {
                        isBaseRole = true;
                        break;
                    }
                }
                if (isBaseRole) continue;
                node.Visible = false;
            }
        }
        private void AddRole(INodeRoleProperties role)
        {
            Node roleNode = null;
            foreach (Node node in advTree1.Nodes)
            {
                if (((INodeRole)node.Tag).NodeRoleId == role.NodeRoleId)
                {
                    roleNode = node;
                    break;
                }
            }
            if (roleNode == null)
            {
                INodeRole nodeRole = NodeRolesAccessor.GetNodeRole(role.NodeRoleId);
                roleNode = new Node();
                if (string.IsNullOrEmpty(nodeRole.Text))
                {
                    roleNode.Text = NodeTypesAccessor.GetNodeType(m_BaseItem.NodeTypeId).Text;
                }
                else
                {
                    roleNode.Text = nodeRole.Text;
                }
                if (nodeRole.ImageId == Guid.Empty)
                {
                    roleNode.Image = ImagesAccessor.GetImage16(m_BaseItem.ImageId);
                }
                else
                {
                    roleNode.Image = ImagesAccessor.GetImage16(nodeRole.ImageId);
                }
                roleNode.Tag = nodeRole;
                roleNode.Expanded = true;
                roleNode.Visible = false;
                advTree1.Nodes.Add(roleNode);
            }
            if (role.PropertyControl == null  && string.IsNullOrEmpty(role.Text)) return;
            Node node2 = new Node();
            node2.Text = role.Text;
            if (role.PropertyControl != null) ((Control)role.PropertyControl).Dock = DockStyle.Fill;
            node2.Tag = role;
            if (role.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
            {
                m_SecurityNode = node2;
            }
            if (role.ShowAlways)
            {
                List<Guid> baseRoles = GetBaseRolesFromProperties(m_PropertiesData);
                if (baseRoles == null) baseRoles = new List<Guid>();
                if (!baseRoles.Contains(role.NodeRoleId))
                {
                    baseRoles.Add(role.NodeRoleId);
                    IPropertiesItemData data = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles);
                    if (data != null)
                    {
                        m_PropertiesData.Remove(data);
                        data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof (List<Guid>), baseRoles);
                        m_PropertiesData.Add(data);
                    }
                }
            }
            roleNode.Nodes.Add(node2);
        }
        private List<Guid> GetActiveRoles()
        {
            IPropertiesItemUsage usage =
                m_PropertiesUsage.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles);
            if (usage == null || usage.UsageType == PropertiesUsageTypes.Inherited)
            {
                if (m_BaseItem.ItemId != ConfigDataAccessor.SettingsId && m_BaseItem.ParentItemId != Guid.Empty)
                {
                    IPropertiesItemData data = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles);
                    if (data == null)
                    {
                        return (List<Guid>)SerializerFunctions.GetObjectFromXmlString(typeof(List<Guid>), DataAccessor.BaseItemRolesGetInherited(m_BaseItem.ParentItemId).XmlData);
                    }
                }
            }
            return GetBaseRolesFromProperties(m_PropertiesData);
        }

        private List<Guid> GetBaseRolesFromProperties(List<IPropertiesItemData> propList)
        {
            List<Guid> returnValue = null;
            IPropertiesItemData data =
                 propList.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles);
            if (data != null)
            {
                returnValue =
                    (List<Guid>)SerializerFunctions.GetObjectFromXmlString(typeof(List<Guid>), data.XmlData);
            }
            return returnValue;
        }
        private void RemoveRole(INodeRoleProperties role)
        {
            Node removeNode = null;
            foreach (Node node in advTree1.Nodes)
            {
                Node removeChild = null;
                foreach (Node node2 in node.Nodes)
                {
                    if (((INodeRoleProperties)node2.Tag).Equals(role))
                    {
                        removeChild = node2;
                        break;
                    }
                }
                if (removeChild != null)
                {
                    if (removeChild.Parent.Nodes.Count == 1)
                    {
                        removeNode = removeChild.Parent;
                    }
                    removeChild.Remove();
                }
            }
            if (removeNode != null)
            {
                removeNode.Remove();
            }
        }
        private List<IPropertiesItemUsage> UsageChanged()
        {
            List<IPropertiesItemUsage> returnValue = null;
            foreach (IPropertiesItemUsage usage in m_PropertiesUsage)
            {
                bool found = false;
                foreach (IPropertiesItemUsage usageBak in m_PropertiesUsageBackup)
                {
                    if (usage.PropertiesId == usageBak.PropertiesId)
                    {
                        found = true;
                        if (usage.Equals(usageBak)) break;
                        if (returnValue == null) returnValue = new List<IPropertiesItemUsage>();
                        returnValue.Add(usage);
                        break;
                    }
                }
                if (!found)
                {
                    IPropertiesItemUsage data = new PropertiesItemUsage();
                    if (returnValue == null) returnValue = new List<IPropertiesItemUsage>();
                    returnValue.Add(usage);
                }
            }
            return returnValue;
        }
        private List<PropertiesChange> DataChanged(bool ignoreEqualProperties)
        {
            List<PropertiesChange> returnValue = null;
            foreach (IPropertiesItemData data in m_PropertiesData)
            {
                IPropertiesItemData dataBackup =
                    m_PropertiesDataBackup.Find(
                        cp => data.PropertiesId == cp.PropertiesId && data.UserId == cp.UserId);
                if (dataBackup == null)
                {
                    PropertiesChange change = new PropertiesChange();
                    change.newProperties = data;
                    if (returnValue == null) returnValue = new List<PropertiesChange>();
                    if (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                    {
                        returnValue.Insert(0, change);
                    }
                    else
                    {
                        returnValue.Add(change);
                    }
                }
                else
                {
                    if (!data.Equals(dataBackup) || ignoreEqualProperties)
                    {
                        PropertiesChange change = new PropertiesChange();
                        change.oldProperties = dataBackup;
                        change.newProperties = data;
                        if (returnValue == null) returnValue = new List<PropertiesChange>();
                        if (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                        {
                            returnValue.Insert(0, change);
                        }
                        else
                        {
                            returnValue.Add(change);
                        }
                    }
                }
            }
            foreach (IPropertiesItemData dataBackup in m_PropertiesDataBackup)
            {
                IPropertiesItemData data =
                    m_PropertiesData.Find(
                        cp => dataBackup.PropertiesId == cp.PropertiesId && dataBackup.UserId == cp.UserId);
                if (data == null)
                {
                    PropertiesChange change = new PropertiesChange();
                    change.oldProperties = dataBackup;
                    change.newProperties = null;
                    if (returnValue == null) returnValue = new List<PropertiesChange>();
                    returnValue.Add(change);
                }
            }
            return returnValue;
        }
        private bool SaveWorkingProfileData()
        {
            if (m_MultiEditTags == null) return true;
            WorkingProfileSettings profileData = new WorkingProfileSettings();
            profileData.Id = m_BaseItem.ItemId;
            profileData.Name = m_BaseItem.Text;
            if (string.IsNullOrEmpty(profileData.Name)) profileData.Name = "WorkingProfile";
            profileData.Description = m_BaseItem.Description;
            profileData.Details.Clear();
            foreach (
                IPropertiesItemMultiEdit data in
                    m_MultiEditTags)
            {
                IPropertiesItemData interfaceData =
                    m_PropertiesData.Find( cp => data.PropertiesId == cp.PropertiesId );
                if (data.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                {
                    m_BaseItem =
                        (IBaseItem)
                        SerializerFunctions.GetObjectFromXmlString(typeof (BaseItem), interfaceData.XmlData);
                    profileData.Name = m_BaseItem.Text;
                    if (string.IsNullOrEmpty(profileData.Name)) profileData.Name = "WorkingProfile";
                    profileData.Description = m_BaseItem.Description;
                }
                else
                {
                    WorkingProfileDetails details = new WorkingProfileDetails();
                    details.NodeRolePropertyId = data.PropertiesId;
                    foreach (string tag in data.MultiEditTags)
                    {
                        details.PropertyTags.Add(tag);
                    }
                    details.PropertiesXml = interfaceData.XmlData;
                    profileData.Details.Add(details);
                }
            }
            List<WorkingProfileSettings> profileList = ConfigDataAccessor.WorkingProfileSettings;
            WorkingProfileSettings remove =
                profileList.Find(cp => m_WorkingProfileDetails.Id == cp.Id);
            if (remove != null)
            {
                profileList.Remove(remove);
            }
            profileList.Add(profileData);
            ConfigDataAccessor.WorkingProfileSettings = profileList;
            return true;
        }
        private bool SaveMultiEditData()
        {
            bool returnValue = true;
            bool refreshtree = false;
            try
            {
                DataAccessor.StartTransaction();
                if (m_MultiEditItemsDialog != null)
                {
                    m_MultiEditAffectedItemsIds = m_MultiEditItemsDialog.GetAffectedItemIds();
                }
                foreach (Guid itemId in m_MultiEditAffectedItemsIds)
                {
                    Guid itemIdCheck = itemId;
                    if (TreeBuilder.m_LinkedItems.ContainsKey(itemIdCheck))
                        itemIdCheck = TreeBuilder.m_LinkedItems[itemIdCheck];
                    IBaseItem baseItem = DataAccessor.BaseItemGet(itemIdCheck);
                    bool SecReadOnly = DataAccessor.SecurityItemIsAllowedForIdent(itemIdCheck, "_Edit_");
                    bool SecReadOnlyPer = DataAccessor.SecurityItemIsAllowedForIdent(itemIdCheck, "_EditPer_");
                    if (SecReadOnly)
                    {
                        foreach (Guid propId in m_MultiEditRemoveDefaultProps)
                        {
                            DataAccessor.PropertiesRemove(new PropertiesItemData
                            {
                                ItemId = itemIdCheck,
                                PropertiesId = propId,
                                UserId = Guid.Empty
                            });
                        }
                    }
                    foreach (Guid propId in m_MultiEditRemovePersonalProps)
                    {
                        DataAccessor.PropertiesRemove(new PropertiesItemData
                        {
                            ItemId = itemIdCheck,
                            PropertiesId = propId,
                            UserId = DataAccessor.UserId
                        });
                    }
                    foreach (Guid propId in m_MultiEditSetUsage)
                    {
                        DataAccessor.PropertiesUsageSet(new PropertiesItemUsage
                        {
                            ItemId = itemIdCheck,
                            PropertiesId = propId,
                            UserId = DataAccessor.UserId,
                            UsageType = m_MultiEditUsageTypes[propId]
                        });
                    }
                    if (SecReadOnly && m_MultiEditTags != null)
                    {
                        foreach (
                            IPropertiesItemMultiEdit data in
                                m_MultiEditTags)
                        {
                            IPropertiesItemData interfaceData =
                                m_PropertiesData.Find(
                                    cp => data.PropertiesId == cp.PropertiesId && data.UserId == cp.UserId);
                            if (data.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                            {
                                List<Guid> existingRoles = DataAccessor.BaseItemRolesGet(itemIdCheck);
                                if (existingRoles == null) existingRoles = new List<Guid>();
                                List<Guid> checkRoles = GenericListHelper.CopyGuidList(existingRoles);
                                AssignedMultiEditRoles roles =
                                    (AssignedMultiEditRoles)
                                    SerializerFunctions.GetObjectFromXmlString(typeof(AssignedMultiEditRoles), interfaceData.XmlData);
                                foreach (Guid key in roles.MultiEditRoles.Keys)
                                {
                                    CheckState items = roles.MultiEditRoles[key];
                                    if (items == CheckState.Checked)
                                    {
                                        if (!checkRoles.Contains(key))
                                        {
                                            DataAccessor.BaseItemRolesAdd(itemIdCheck, key);
                                        }
                                    }
                                    else if (items == CheckState.Unchecked)
                                    {
                                        if (checkRoles.Contains(key))
                                        {
                                            DataAccessor.BaseItemRolesRemove(itemIdCheck, key);
                                            if (roles.RemoveProperties)
                                            {
                                                foreach (
                                                    INodeRoleProperties property in
                                                        NodeRolePropertiesAccessor.GetNodeRoleProperties(
                                                            baseItem.NodeTypeId,
                                                            key))
                                                {
                                                    DataAccessor.PropertiesRemove(
                                                        new PropertiesItemData
                                                            {
                                                                ItemId = itemIdCheck,
                                                                PropertiesId = property.RolePropertiesId,
                                                                UserId = data.UserId,
                                                                XmlData = string.Empty
                                                            });
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            else if (data.PropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                            {
                                if (!baseItem.Private)
                                {
                                    DataAccessor.SecurityAssignmentsGroupItemRemoveAll(itemIdCheck);
                                    List<SecurityGroupAssignments> groupAssignments =
                                        (List<SecurityGroupAssignments>)
                                        SerializerFunctions.GetObjectFromXmlString(
                                            typeof (List<SecurityGroupAssignments>),
                                            interfaceData.XmlData);
                                    foreach (
                                        SecurityGroupAssignments assignments in groupAssignments)
                                    {
                                        assignments.ItemId = itemIdCheck;
                                        DataAccessor.SecurityIdentsOfGroupSet(assignments);
                                    }
                                }
                            }
                            else
                            {
                                string dbValue = DataAccessor.PropertiesGet(itemIdCheck,
                                                                            data.NodeRole.NodeRoleId,
                                                                            data.PropertiesId,
                                                                            data.UserId.Equals(Guid.Empty)
                                                                                ? PropertiesUsageTypes.Default
                                                                                : PropertiesUsageTypes.Personal);
                                object dbValueObject = SerializerFunctions.GetObjectFromXmlString(data.NodeRole.PropertyDataType, dbValue);
                                object newValueObject = null;
                                if (interfaceData == null)
                                {
                                    newValueObject = DataAccessor.GetDefaultConnectionPropertiesFromType(data.NodeRole.PropertyDataType);
                                    if (newValueObject == null) newValueObject = Activator.CreateInstance(data.NodeRole.PropertyDataType);
                                }
                                else
                                {
                                    newValueObject = SerializerFunctions.GetObjectFromXmlString(data.NodeRole.PropertyDataType, interfaceData.XmlData);
                                }
                                if (data.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                                {
                                    IBaseItem currentBaseItem = DataAccessor.BaseItemGet(itemIdCheck);
                                    IMultiEditCustomizeProperties customProp = (IMultiEditCustomizeProperties) currentBaseItem;
                                    customProp.CustomizeWithMultiEditTags(newValueObject, data.MultiEditTags);
                                    DataAccessor.BaseItemSet(currentBaseItem);
                                    refreshtree = true;
                                }
                                else if (dbValueObject is IMultiEditCustomizeProperties)
                                {
                                    if (dbValueObject is IMultiEditSetItemProps)
                                    {
                                        ((IMultiEditSetItemProps)dbValueObject).SetAttribute("Name", m_BaseItem.Text);
                                    }
                                    if (baseItem.NodeTypeId == BaseIds.NodeTypeIds.Connection && data.PropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment)
                                    {
                                        ConnectionParameter connection = StandardItemHelper.GetConnection(itemIdCheck);
                                        ((AssignedCredentialsProperties)dbValueObject).CustomizeWithMultiEditTags(newValueObject, data.MultiEditTags, connection);
                                    } else
                                    {
                                        ((IMultiEditCustomizeProperties)dbValueObject).CustomizeWithMultiEditTags(newValueObject, data.MultiEditTags);
                                    }
                                    DataAccessor.PropertiesSet(new PropertiesItemData
                                                                   {
                                                                       ItemId = itemIdCheck,
                                                                       PropertiesId = data.PropertiesId,
                                                                       UserId = data.UserId,
                                                                       XmlData =
                                                                           SerializerFunctions.GetXmlStringForObject(
                                                                               data.NodeRole.PropertyDataType,
                                                                               dbValueObject)
                                                                   });
                                }
                            }
                        }
                    }
                }
                DataAccessor.EndTransaction(true);
            }
            catch (Exception ex)
            {
                DataAccessor.EndTransaction(false);
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.MultiEditError, ex);
                returnValue = false;
            }
            if (refreshtree)
            {
                DesktopAccessor.DesktopInterface.RefreshTree();
            }
            return returnValue;
        }
        /// <summary>
        /// Speichert die Daten
        /// </summary>
        /// <param name="saveAllWithoutChanges">Speichert alle Daten auch wenn sie nicht geändert wurden.</param>
        private bool SaveData(bool saveAllWithoutChanges)
        {
            bool returnValue = true;
            if (m_ProfileMode)
            {
                return SaveWorkingProfileData();
            }
            if (m_MultiEdit)
            {
                return SaveMultiEditData();
            }
            try
            {
                DataAccessor.StartTransaction();
                List<IPropertiesControlSave> afterSave = null;
                List<PropertiesChange> changes = DataChanged(saveAllWithoutChanges);
                if (changes != null && changes.Count > 0)
                {
                    foreach (PropertiesChange change in changes)
                    {
                        IPropertiesItemData saveData = null;
                        if (change.newProperties != null)
                        {
                            if ((m_DefaultSettingsMode &&
                                 (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties || change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles ||
                                  change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)) ||
                                (m_QuickConnectMode &&
                                 (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties || change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles ||
                                  change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity))) continue;
                            if (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                            {
                                m_BaseItem =
                                    (IBaseItem)
                                    SerializerFunctions.GetObjectFromXmlString(typeof (BaseItem),
                                                                               change.newProperties.XmlData);
                                if (m_CreateItem)
                                {
                                    returnValue = DataAccessor.BaseItemSet(m_BaseItem);
                                    if (m_SourceTree != null)
                                    {
                                        Node createdNode =
                                            TreeBuilder.CreateNodeFromBaseItem(m_BaseItem,
                                                                               DesktopAccessor.DesktopInterface.
                                                                                   SuperTooltip,
                                                                               ProfileAccessor.Profile.ImageSize);
                                        if (m_CreateCredOutside)
                                        {
                                            m_SourceTree.Nodes[0].Nodes.Add(createdNode);
                                        }
                                        else
                                        {
                                            m_SourceTree.SelectedNode.Nodes.Add(createdNode);
                                            createdNode.EnsureVisible();
                                            m_SourceTree.SelectedNode = createdNode;
                                        }
                                    }
                                }
                                else
                                {
                                    returnValue = DataAccessor.BaseItemSet(m_BaseItem);
                                    if (m_AssignedNode != null)
                                    {
                                        m_BaseItem.SetAssignedNode(m_AssignedNode);
                                        TreeBuilder.RefreshNode(m_BaseItem,
                                                                DesktopAccessor.DesktopInterface.SuperTooltip);
                                    }
                                }
                                TreeBuilder.CheckLinkedObjectsForRefresh(m_BaseItem,
                                                                         DesktopAccessor.DesktopInterface.
                                                                             SuperTooltip,
                                                                         ProfileAccessor.Profile.ImageSize);
                                continue;
                            }
                            else if (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                            {
                                List<Guid> roleIds =
                                    GenericListHelper.CopyGuidList(
                                        (List<Guid>)
                                        SerializerFunctions.GetObjectFromXmlString(typeof (List<Guid>),
                                                                                   change.newProperties.XmlData));
                                List<Guid> basRoleIds = GetBaseRolesFromProperties(m_PropertiesDataBackup);
                                if (basRoleIds == null) basRoleIds = new List<Guid>();
                                List<Guid> oldRoleIds = GenericListHelper.CopyGuidList(basRoleIds);
                                foreach (Guid roleId in roleIds)
                                {
                                    if (!oldRoleIds.Contains(roleId))
                                    {
                                        DataAccessor.BaseItemRolesAdd(m_BaseItem.ItemId, roleId);
                                    }
                                }
                                foreach (Guid roleId in oldRoleIds)
                                {
                                    if (!roleIds.Contains(roleId) &&
                                        !roleId.Equals(BaseIds.NodeRoleIds.General))
                                    {
                                        DataAccessor.BaseItemRolesRemove(m_BaseItem.ItemId, roleId);
                                    }
                                }
                                continue;
                            }
                            else if (change.newProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                            {
                                List<SecurityGroupAssignments> groupAssignments =
                                    (List<SecurityGroupAssignments>)
                                    SerializerFunctions.GetObjectFromXmlString(typeof (List<SecurityGroupAssignments>),
                                                                               change.newProperties.XmlData);
                                foreach (
                                    SecurityGroupAssignments assignments in groupAssignments)
                                {
                                    DataAccessor.SecurityIdentsOfGroupSet(assignments);
                                }
                                if (change.oldProperties == null) continue;
                                foreach (
                                    SecurityGroupAssignments assignments in
                                        (List<SecurityGroupAssignments>)
                                        SerializerFunctions.GetObjectFromXmlString(
                                            typeof (List<SecurityGroupAssignments>), change.oldProperties.XmlData))
                                {
                                    SecurityGroupAssignments newAssignments =
                                        groupAssignments.Find(cp => cp.GroupId == assignments.GroupId);
                                    if (newAssignments == null)
                                    {
                                        assignments.SecurityIdents.Clear();
                                        DataAccessor.SecurityIdentsOfGroupSet(assignments);
                                    }
                                }
                                continue;
                            }
                        }
                        if (change.newProperties == null && change.oldProperties != null)
                        {
                            if (change.oldProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                            {
                                DataAccessor.SecurityAssignmentsGroupItemRemoveAll(change.oldProperties.ItemId);
                            }
                            else if (change.oldProperties.PropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                            {
                                List<Guid> baseRoles = GetBaseRolesFromProperties(m_PropertiesDataBackup);
                                foreach (Guid roleId in baseRoles)
                                {
                                    DataAccessor.BaseItemRolesRemove(change.oldProperties.ItemId, roleId);
                                }
                                DataAccessor.BaseItemRolesRemoveAllInCache(change.oldProperties.ItemId);
                            }
                            else
                            {
                                DataAccessor.PropertiesRemove(change.oldProperties);
                            }
                        }
                        else
                        {
                            if (change.oldProperties == null && change.newProperties != null)
                            {
                                // Eintrag wurde neu angelegt.
                                saveData = (PropertiesItemData) change.newProperties;
                            }
                            else if ((change.newProperties != null && !change.newProperties.Equals(change.oldProperties)))
                            {
                                // Eintrag wurde geändert
                                saveData = (PropertiesItemData) change.newProperties;
                            }
                            else if ((change.newProperties != null && change.oldProperties != null && saveAllWithoutChanges))
                            {
                                // Eintrag wird gespeichert, auch wenn er nicht geändert wurde
                                saveData = (PropertiesItemData) change.newProperties;
                            }
                            if (saveData != null)
                            {
                                saveData.ItemId = m_BaseItem.ItemId;
                                IPropertiesControl propControl = GetPropertiesControl(saveData);
                                if (propControl != null && propControl is IPropertiesControlSave)
                                {
                                    if (afterSave == null) afterSave = new List<IPropertiesControlSave>();
                                    afterSave.Add((IPropertiesControlSave) propControl);
                                }
                                if (m_QuickConnectMode)
                                {
                                    saveData.UserId = DataAccessor.UserId;
                                }
                                DataAccessor.PropertiesSet(saveData);
                            }
                        }
                    }
                }
                List<IPropertiesItemUsage> usageChanges = UsageChanged();
                if (usageChanges != null)
                {
                    if (!m_QuickConnectMode)
                    {
                        foreach (IPropertiesItemUsage usage in usageChanges)
                        {
                            if (usage.PropertiesId != BaseIds.NodeRolePropertyIds.BaseSecurity)
                            {
                                usage.UserId = DataAccessor.UserId;
                            }
                            DataAccessor.PropertiesUsageSet(usage);
                        }
                    }
                }
                if (!m_QuickConnectMode && !m_DefaultSettingsMode )
                {
                    if (afterSave != null)
                    {
                        foreach (IPropertiesControlSave save in afterSave)
                        {
                            save.AfterSave();
                        }
                    }
                }
                DataAccessor.EndTransaction(true);
            }
            catch (Exception)
            {
                DataAccessor.EndTransaction(false);
                returnValue = false;
            }
            return returnValue;
        }
        private IPropertiesControl GetPropertiesControl(IPropertiesItemData saveData)
        {
            foreach (Node node1 in advTree1.Nodes)
            {
                foreach (Node node2 in (node1.Nodes))
                {
                    INodeRoleProperties role =
                        (INodeRoleProperties)node2.Tag;
                    if (role != null && role.RolePropertiesId == saveData.PropertiesId)
                    {
                        return role.PropertyControl;
                    }
                }
            }
            return null;
        }
        private bool LoadData(Guid itemId)
        {
            return LoadData(DataAccessor.BaseItemGet(itemId));
        }
        private bool LoadData(IBaseItem baseItem)
        {
            if (m_SourceTree != null)
            {
                buttonXNext.Enabled = m_SourceTree.SelectedNode.NextVisibleNode != null &&
                                      !m_CreateItem;
                buttonXPrevious.Enabled = m_SourceTree.SelectedNode.PrevVisibleNode != null &&
                                      !m_CreateItem;
            }
            m_BaseItem = baseItem;
            m_NodeType = NodeTypesAccessor.GetNodeType(m_BaseItem.NodeTypeId);
            if (!m_DefaultSettingsMode && !m_QuickConnectMode)
            {
                if (m_CreateItem)
                {
                    m_SecurityReadOnly = false;
                    m_SecurityReadOnlyPersonal = false;
                    if (!DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId, "_CreateSubItems_"))
                    {
                        m_BaseItem.Private = true;
                    }
                }
                else if (m_BaseItem.Private)
                {
                    m_SecurityReadOnly = !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_Private_");
                }
                else
                {
                    m_SecurityReadOnly = !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_Edit_");
                    m_SecurityReadOnlyPersonal = !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_EditPer_");
                }
            }
            m_AssignedNode = baseItem.GetAssignedNode();
            SetTitle(m_BaseItem.Text);
            m_PropertiesData.Clear();
            m_PropertiesData = DataAccessor.PropertiesGetAll(m_BaseItem.ItemId);
            if (m_PropertiesData == null)
            {
                m_PropertiesData = new List<IPropertiesItemData>();
            }
            m_PropertiesUsage.Clear();
            m_PropertiesUsage = DataAccessor.PropertiesUsageGet(m_BaseItem.ItemId);
            if (m_PropertiesUsage == null)
            {
                m_PropertiesUsage = new List<IPropertiesItemUsage>();
            }
            if (m_QuickConnectMode)
            {
                // Alle persönliche Daten auffsplitten
                List<IPropertiesItemData> removeData = new List<IPropertiesItemData>();
                foreach (IPropertiesItemData props in m_PropertiesData )
                {
                    if (props.UserId.Equals(Guid.Empty))
                    {
                        IPropertiesItemData persData =
                            m_PropertiesData.Find(
                                cp => cp.PropertiesId == props.PropertiesId && !cp.UserId.Equals(Guid.Empty));
                        if (persData == null)
                        {
                            props.UserId = Guid.Empty;
                        }
                        else
                        {
                            removeData.Add(props);
                        }
                    } else
                    {
                        props.UserId = Guid.Empty;
                    }
                }
                foreach (IPropertiesItemData props in removeData)
                {
                    m_PropertiesData.Remove(props);
                }
                foreach (IPropertiesItemUsage props in m_PropertiesUsage)
                {
                    props.UserId = Guid.Empty;
                }
            }

            if (!m_CreateItem)
            {
                PropertiesItemData data = new PropertiesItemData();
                data.ItemId = m_BaseItem.ItemId;
                data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(BaseItem), m_BaseItem);
                data.PropertiesId = BaseIds.NodeRolePropertyIds.BaseProperties;
                m_PropertiesData.Add(data);
            }
            List<Guid> baseRoleList;
            if (m_DefaultSettingsMode || m_QuickConnectMode)
            {
                baseRoleList = null;
            }
            else
            {
                baseRoleList = DataAccessor.BaseItemRolesGet(m_BaseItem.ItemId);
            }
            if (baseRoleList != null)
            {
                PropertiesItemData data = new PropertiesItemData();
                data.ItemId = m_BaseItem.ItemId;
                data.PropertiesId = BaseIds.NodeRolePropertyIds.BaseRoles;
                data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof (List<Guid>), baseRoleList);
                m_PropertiesData.Add(data);
            }
            else
            {
                if (m_BaseItem.ItemId == ConfigDataAccessor.SettingsId)
                {
                    PropertiesItemData data = new PropertiesItemData();
                    data.ItemId = m_BaseItem.ItemId;
                    data.PropertiesId = BaseIds.NodeRolePropertyIds.BaseRoles;
                    data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof (List<Guid>), new List<Guid>());
                    m_PropertiesData.Add(data);
                }
            }
            if (!m_DefaultSettingsMode && !m_QuickConnectMode)
            {
                List<SecurityGroupAssignments> groupAssignments =
                    DataAccessor.SecurityAssignmentsItemGet(m_BaseItem.ItemId);
                if (groupAssignments != null && groupAssignments.Count > 0)
                {
                    PropertiesItemData data = new PropertiesItemData();
                    data.ItemId = m_BaseItem.ItemId;
                    data.PropertiesId = BaseIds.NodeRolePropertyIds.BaseSecurity;
                    data.XmlData =
                        SerializerFunctions.GetXmlStringForObject(typeof (List<SecurityGroupAssignments>),
                                                                  DataAccessor.SecurityAssignmentsItemGet(
                                                                      m_BaseItem.ItemId));
                    m_PropertiesData.Add(data);
                }
            }
            m_NodeRoleProperties.Clear();
            m_NodeRoleProperties =
                NodeRolePropertiesAccessor.GetNodeTypeProperties(m_BaseItem.NodeTypeId);
            if (m_NodeRoleProperties == null)
            {
                m_NodeRoleProperties = new List<INodeRoleProperties>();
            }
            LoadNodeRoleProperties();
            if (m_NodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderCredentials)
            {
                LoadAssignedRoles(GetAllRoles());
            }
            else if (!m_DefaultSettingsMode && !m_QuickConnectMode)
            {
                LoadAssignedRoles(GetActiveRoles());
            }
            else
            {
                LoadAssignedRoles(GetAllRoles());
            }
                
            m_PropertiesDataBackup = m_PropertiesData;
            m_PropertiesUsageBackup = m_PropertiesUsage;
            m_PropertiesData = PropertiesItemData.Clone(m_PropertiesDataBackup);
            m_PropertiesUsage = PropertiesItemUsage.Clone(m_PropertiesUsageBackup);
            return true;
        }
        public void SetTitle(string itemName)
        {
            if (m_DefaultSettingsMode || m_QuickConnectMode || m_MultiEdit) return;
            this.Text = m_NodeType.Text;
            if (m_NodeType.NodeTypeId != BaseIds.NodeTypeIds.Settings)
            {
                this.Text = this.Text + " " + Resources.PropertiesDialog_Text;
                this.Text = this.Text + " - " + itemName;
            }
        }
        private void SaveUsageToCache()
        {
            if (advTree1.SelectedNode == null) return;
            if (m_DoNotSaveUsage) return;
            INodeRoleProperties nodeRole = (INodeRoleProperties)advTree1.SelectedNode.Tag;
            IPropertiesItemUsage usage;
            if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
            {
                usage = m_PropertiesUsage.Find(cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == Guid.Empty);
            }
            else
            {
                usage = m_PropertiesUsage.Find(cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == DataAccessor.UserId);
            }
            PropertiesUsageTypes selectedUsage = PropertiesUsageTypes.Inherited;
            if (buttonXDefault.Checked)
            {
                selectedUsage = PropertiesUsageTypes.Default;
            }
            else if (buttonXInherit.Checked)
            {
                selectedUsage = PropertiesUsageTypes.Inherited;
            }
            else if (buttonXPersonal.Checked)
            {
                selectedUsage = PropertiesUsageTypes.Personal;
            }
            if (usage == null)
            {
                usage = new PropertiesItemUsage();
                usage.ItemId = m_BaseItem.ItemId;
                if (nodeRole.RolePropertiesId != BaseIds.NodeRolePropertyIds.BaseSecurity)
                {
                    usage.UserId = DataAccessor.UserId;
                }
                usage.PropertiesId = nodeRole.RolePropertiesId;
            }
            else
            {
                m_PropertiesUsage.Remove(usage);
            }
            usage.UsageType = selectedUsage;
            m_PropertiesUsage.Add(usage);
        }

        private void SavePropertiesToCache()
        {
            if (advTree1.SelectedNode == null) return;
            SaveUsageToCache();
            Guid userId = Guid.Empty;
            if (buttonXPersonal.Checked)
            {
                userId = DataAccessor.UserId;
            }
            
            INodeRoleProperties nodeRole = (INodeRoleProperties)advTree1.SelectedNode.Tag;
            IPropertiesItemData data;
            if (m_MultiEdit)
            {
                if (!m_ProfileMode)
                {
                    if (checkBoxXMultiEditRemoveDefaultProps.Checked)
                    {
                        if (!m_MultiEditRemoveDefaultProps.Contains(nodeRole.RolePropertiesId))
                            m_MultiEditRemoveDefaultProps.Add(nodeRole.RolePropertiesId);
                    }
                    else
                    {
                        if (m_MultiEditRemoveDefaultProps.Contains(nodeRole.RolePropertiesId))
                            m_MultiEditRemoveDefaultProps.Remove(nodeRole.RolePropertiesId);
                    }
                    if (checkBoxXMultiEditRemovePersonalProps.Checked)
                    {
                        if (!m_MultiEditRemovePersonalProps.Contains(nodeRole.RolePropertiesId))
                            m_MultiEditRemovePersonalProps.Add(nodeRole.RolePropertiesId);
                    }
                    else
                    {
                        if (m_MultiEditRemovePersonalProps.Contains(nodeRole.RolePropertiesId))
                            m_MultiEditRemovePersonalProps.Remove(nodeRole.RolePropertiesId);
                    }
                    if (checkBoxXMultiEditSetUsage.Checked)
                    {
                        if (!m_MultiEditSetUsage.Contains(nodeRole.RolePropertiesId)) m_MultiEditSetUsage.Add(nodeRole.RolePropertiesId);
                        if (m_MultiEditUsageTypes.ContainsKey(nodeRole.RolePropertiesId))
                        {
                            m_MultiEditUsageTypes[nodeRole.RolePropertiesId] = (PropertiesUsageTypes)(((KeyValueIntString)comboBoxExMultiEditUsage.SelectedItem).Key);
                        } else
                        {
                            m_MultiEditUsageTypes.Add(nodeRole.RolePropertiesId, (PropertiesUsageTypes)(((KeyValueIntString)comboBoxExMultiEditUsage.SelectedItem).Key));
                        }
                    }
                    else
                    {
                        if (m_MultiEditUsageTypes.ContainsKey(nodeRole.RolePropertiesId))
                        {
                            m_MultiEditUsageTypes.Remove(nodeRole.RolePropertiesId);
                            m_MultiEditSetUsage.Remove(nodeRole.RolePropertiesId);
                        }
                    }
                }

                List<string> multiEditTags = MultiEditHelper.GetMultiEditTags((Control)nodeRole.PropertyControl, null);
                if (multiEditTags != null && multiEditTags.Count > 0)
                {
                    IPropertiesItemMultiEdit multiEditItem =
                        m_MultiEditTags.Find(
                            cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == userId);
                    if (multiEditItem == null)
                    {
                        if (nodeRole.PropertyControl.Properties == null) return;
                        multiEditItem = new PropertiesItemMultiEdit();
                        multiEditItem.UserId = userId;
                        multiEditItem.PropertiesId = nodeRole.RolePropertiesId;
                        multiEditItem.MultiEditTags = multiEditTags;
                        multiEditItem.NodeRole = nodeRole;
                    }
                    else
                    {
                        m_MultiEditTags.Remove(multiEditItem);
                        multiEditItem.MultiEditTags = multiEditTags;
                    }
                    m_MultiEditTags.Add(multiEditItem);
                }
            }
            if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
            {
                m_BaseItem = ((BaseItem)nodeRole.PropertyControl.Properties);
                if (m_CreateItem && m_BaseItem.NodeTypeId == BaseIds.NodeTypeIds.Connection && !m_IgnoreDestinationDefault)
                {
                    IPropertiesItemData conProps =
                        m_PropertiesData.Find(
                            cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.ConnectionProperties);
                    if (conProps == null)
                    {
                        conProps = new PropertiesItemData();
                        conProps.ItemId = m_BaseItem.ItemId;
                        conProps.PropertiesId = BaseIds.NodeRolePropertyIds.ConnectionProperties;
                        ConnectionProperties conProp = new ConnectionProperties();
                        conProp.Destination = m_BaseItem.Text;
                        conProps.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), conProp);
                        m_PropertiesData.Add(conProps);
                    }
                }
            }
            data =
                    m_PropertiesData.Find(
                        cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == userId);
            if (buttonXInherit.Checked == false)
            {
                if (data == null)
                {
                    object checkObject = Activator.CreateInstance(nodeRole.PropertyDataType);
                    if (nodeRole.PropertyControl.Properties  == null)
                    {
                        return;
                    }
                    if ((nodeRole.PropertyControl.Properties.Equals(checkObject) && m_WorkingProfileDetails==null)) return;
                    data = new PropertiesItemData();
                    data.ItemId = m_BaseItem.ItemId;
                    data.UserId = userId;
                    data.PropertiesId = nodeRole.RolePropertiesId;
                }
                else
                {
                    m_PropertiesData.Remove(data);
                }
                if (nodeRole.PropertyControl != null)
                {
                    if (m_MultiEdit && nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                    {
                        data.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(AssignedMultiEditRoles), nodeRole.PropertyControl.Properties);
                    }
                    else
                    {
                        data.XmlData = SerializerFunctions.GetXmlStringForObject(nodeRole.PropertyDataType, nodeRole.PropertyControl.Properties);
                    }
                }
                m_PropertiesData.Add(data);
            }
            
        }
        private void LoadProperties(PropertiesUsageTypes usage)
        {
            bool readOnly = false;
            INodeRoleProperties nodeRole = (INodeRoleProperties)advTree1.SelectedNode.Tag;
            Guid userId = Guid.Empty;
            if (usage == PropertiesUsageTypes.Personal) userId = DataAccessor.UserId;
            if (nodeRole.PropertyControl == null) return;
            if (m_MultiEdit)
            {
                IPropertiesItemMultiEdit multiEditItem =
                    m_MultiEditTags.Find(
                        cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == userId);
                List<string> multiEditTags = null;
                if (multiEditItem == null)
                {
                    multiEditTags = new List<string>();
                }
                else
                {
                    multiEditTags = multiEditItem.MultiEditTags;
                }
                if (m_WorkingProfileDetails==null || !(nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties))
                {
                    MultiEditHelper.SetMultiEditTags((Control)nodeRole.PropertyControl, multiEditTags);
                }
            }

            List<Guid> activeRoleIds = null;
            if (usage == PropertiesUsageTypes.Inherited)
            {
                nodeRole.PropertyControl.ReadOnly = true;
                nodeRole.PropertyControl.Properties = SerializerFunctions.GetObjectFromXmlString(nodeRole.PropertyDataType, m_CurrentInheritedData);
                if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles && !m_MultiEdit)
                {
                    activeRoleIds = (List<Guid>) SerializerFunctions.GetObjectFromXmlString(nodeRole.PropertyDataType, m_CurrentInheritedData);
                    LoadAssignedRoles(activeRoleIds);
                    RemoveNodeRolesNotActive(activeRoleIds);
                }
            }
            else
            {
                IPropertiesItemData data =
                    m_PropertiesData.Find(
                        cp => cp.PropertiesId == nodeRole.RolePropertiesId && cp.UserId == userId );
                if (nodeRole.PropertyControl is IPropertiesItemCreate)
                {
                    ((IPropertiesItemCreate)nodeRole.PropertyControl).CreateItem = m_CreateItem;
                }
                if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                {
                    bool before = m_NodeChangedByCode;
                    m_NodeChangedByCode = true;
                    if (m_CreateItem || m_WorkingProfileDetails != null)
                    {
                        nodeRole.PropertyControl.Properties = m_BaseItem;
                    }
                    else
                    {
                        nodeRole.PropertyControl.Properties =
                        SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), (data == null) ? string.Empty : data.XmlData);
                    }
                    m_NodeChangedByCode = before;
                    if (nodeRole.PropertyControl != null && m_SecurityReadOnly && !m_CreateItem)
                    {
                        nodeRole.PropertyControl.ReadOnly = true;
                    }
                }
                else if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                {
                    if (!m_MultiEdit)
                    {
                        Node savedNode = advTree1.SelectedNode;
                        ((BaseRoles) nodeRole.PropertyControl).LoadRoles();
                        if (data != null)
                        {
                            activeRoleIds =
                                (List<Guid>) SerializerFunctions.GetObjectFromXmlString(typeof (List<Guid>), data.XmlData);
                        }
                        else if (m_BaseItem.ParentItemId.Equals(Guid.Empty))
                        {
                            activeRoleIds = new List<Guid>();
                        }
                        else
                        {
                            activeRoleIds =
                                (List<Guid>)
                                SerializerFunctions.GetObjectFromXmlString(typeof (List<Guid>),
                                                                           DataAccessor.BaseItemRolesGetInherited(
                                                                               m_BaseItem.ParentItemId).XmlData);
                        }
                        LoadAssignedRoles(activeRoleIds);
                        RemoveNodeRolesNotActive(activeRoleIds);
                        nodeRole.PropertyControl.Properties = activeRoleIds;
                        m_NodeChangedByCode = true;
                        advTree1.SelectedNode = savedNode;
                        m_NodeChangedByCode = false;
                    }
                }
                else
                {
                    object propObj = data == null ? null :  SerializerFunctions.GetObjectFromXmlString(nodeRole.PropertyDataType, data.XmlData);
                    if (propObj == null)
                    {
                        IPropertiesItemData defData =
                            m_DefaultPropertiesData.Find(cp => cp.PropertiesId == nodeRole.RolePropertiesId);
                        propObj = defData == null
                                      ? null
                                      : SerializerFunctions.GetObjectFromXmlString(nodeRole.PropertyDataType,
                                                                                   defData.XmlData);
                    }
                    if (usage == PropertiesUsageTypes.Default)
                    {
                        nodeRole.PropertyControl.Properties = propObj;
                        readOnly = false;
                        if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                        {
                            activeRoleIds = (List<Guid>) propObj;
                        }
                    } else if (usage == PropertiesUsageTypes.Personal)
                    {
                        nodeRole.PropertyControl.Properties = propObj;
                        readOnly = false;
                    }
                }
                if (usage != PropertiesUsageTypes.Personal)
                {
                    if (nodeRole.PropertyControl != null && m_SecurityReadOnly && !m_CreateItem && !m_BaseItem.Private)
                    {
                        readOnly = true;
                    }
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                    {
                        // Berechtigungen hat nur ein Admin
                        readOnly = readOnly || !DataAccessor.SecurityItemIsAllowedForIdent(
                            SecurityIdents.SecurityItemAdmin);
                    }

                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment)
                    {
                        if (usage == PropertiesUsageTypes.Default)
                        {
                            bool canChange;
                            if (m_CreateItem)
                            {
                                canChange =
                                    DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId,
                                                                               SecurityIdents.ChangeOfDefaultCreds);
                            }
                            else
                            {
                                canChange = DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId,
                                                                                       SecurityIdents.ChangeOfDefaultCreds);
                            }
                            if (!canChange)
                                readOnly = true;
                        }
                        if (m_QuickConnectMode || m_MultiEdit)
                            readOnly = false;

                    }
                }
                else
                {
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment)
                    {
                        bool canChange;
                        if (m_CreateItem)
                        {
                            canChange =
                                DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId,
                                                                           SecurityIdents.ChangeOfPersonalCreds);
                        }
                        else
                        {
                            canChange = DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId,
                                                                                   SecurityIdents.ChangeOfPersonalCreds);
                        }
                        if (m_QuickConnectMode || m_MultiEdit)
                        {
                            readOnly = false;
                        }
                        else
                        {
                            readOnly = !canChange;
                        }
                    }
                    else 
                    {
                        if (nodeRole.PropertyControl != null && m_SecurityReadOnlyPersonal && !m_CreateItem && !m_BaseItem.Private)
                        {
                            readOnly = true;
                        }
                    }
                }
                if (nodeRole.PropertyControl != null)
                {
                    nodeRole.PropertyControl.ReadOnly = readOnly;
                }
            }
        }
        private void buttonXOK_Click(object sender, EventArgs e)
        {
            SavePropertiesToCache();
            if (m_QuickConnectMode)
            {
                SaveData(true);
                ConnectionParameter conPar = PropertiesHelper.ConvertPropertiesListToConnectionParameter(m_PropertiesData);
                String[] tokens = conPar.ConnectionProperties.Destination.Trim().Split(new Char[] { ' ' });
                foreach (string t in tokens) 
                {
                    conPar.ConnectionProperties.Destination = t;
                    conPar.BaseItem.Text = t;
                    if (conPar.DisplayProperties.AutoSize && !conPar.DisplayProperties.ShowInTab)
                    {
                        conPar.ConnPlace = ConnectionPlace.Taskbar;
                    }
                    else if (!conPar.DisplayProperties.AutoSize && !conPar.DisplayProperties.ShowInTab)
                    {
                        conPar.ConnPlace = ConnectionPlace.Window;
                    }
                    else if (conPar.DisplayProperties.ShowInTab)
                    {
                        conPar.ConnPlace = ConnectionPlace.Desktop;
                    }
                    if (conPar.ConnectionCredentialsProperties != null && !conPar.ConnectionCredentialsProperties.CredentialsId.Equals(Guid.Empty))
                    {
                        conPar.CredentialsParameter =
                            StandardItemHelper.GetCredentials(conPar.ConnectionCredentialsProperties.CredentialsId);
                    }
                    ConnectionManagerAccessor.ConnectionManager.Connect(conPar);
                }
                DialogResult = DialogResult.OK;
            }
            else
            {
                if (!SaveData(false))
                {
                    DialogResult = DialogResult.Cancel;
                }
                else
                {
                    DialogResult = DialogResult.OK;
                }

            }
        }

        public bool Save(bool closePropertiesDialog, bool saveAllWithoutChanges)
        {
            SavePropertiesToCache();
            bool returnValue = SaveData(saveAllWithoutChanges);
            if (returnValue)
            {
                m_CreateItem = false;
            }
            if (m_LastSelectedPropertyControl != null)
            {
                if (typeof(INodeRolePropertiesBaseItemAccess).IsInstanceOfType(m_LastSelectedPropertyControl.PropertyControl))
                {
                    ((INodeRolePropertiesBaseItemAccess)m_LastSelectedPropertyControl.PropertyControl).BaseItem = m_BaseItem;
                }
            }
            if (closePropertiesDialog)
            {
                DialogResult = DialogResult.OK;
                Close();
            }
            return returnValue;
        }
        private void advTree1_BeforeNodeSelect(object sender, AdvTreeNodeCancelEventArgs e)
        {
            if (e.Node == null) return;
            if (e.Node.Nodes != null && e.Node.Nodes.Count > 0)
            {
                if (e.Action == eTreeAction.Keyboard && advTree1.SelectedNode.Parent == e.Node)
                {
                    Node prevNode = advTree1.SelectedNode.Parent.PrevNode;
                    while (prevNode != null)
                    {
                        if (prevNode.IsVisible)
                        {
                            advTree1.SelectedNode = prevNode.Nodes[prevNode.Nodes.Count - 1];
                            e.Cancel = true;
                            return;
                        }
                        prevNode = prevNode.PrevNode;
                    }
                }
                advTree1.SelectedNode = e.Node.Nodes[0];
                e.Cancel = true;
                return;
            }
            SavePropertiesToCache();
        }
        private void advTree1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_NodeChangedByCode) return;
            if (advTree1.SelectedNode == null) return;
            m_DoNotSaveUsage = false;
            tableLayoutPanel2.SuspendLayout();
            bool borderButtons = false;
            IPropertiesItemData dataPersonal = null;
            IPropertiesItemData dataDefault = null;
            labelXDetailHeader.Text = advTree1.SelectedNode.Parent.Text + " - " + advTree1.SelectedNode.Text;
            if (typeof(INodeRoleProperties).IsInstanceOfType(advTree1.SelectedNode.Tag))
            {
                INodeRoleProperties nodeRole = (INodeRoleProperties)advTree1.SelectedNode.Tag;
                if (nodeRole != m_LastSelectedPropertyControl)
                {
                    m_LastSelectedPropertyControl = nodeRole;
                    panelDetailControl.Controls.Clear();
                    panelDetailControl.Controls.Add((Control)nodeRole.PropertyControl);
                    if (nodeRole.PropertyControl is ICustomPropertiesDialogOKEnabled)
                    {
                        ((ICustomPropertiesDialogOKEnabled)nodeRole.PropertyControl).OKEnabled +=
                            new CustomPropertiesDialogOKEnabled(OKButtonEnabled);
                    }
                    if (nodeRole.PropertyControl is IPropertiesItemAccessSave)
                    {
                        ((IPropertiesItemAccessSave) nodeRole.PropertyControl).SaveOperator = this;
                    }
                    if (nodeRole.PropertyControl is IPropertiesItemSetTitle)
                    {
                        ((IPropertiesItemSetTitle) nodeRole.PropertyControl).SetTitleOperator = this;
                    }
                    if (nodeRole.PropertyControl is IPropertiesControlMultiEditMode)
                    {
                        ((IPropertiesControlMultiEditMode) nodeRole.PropertyControl).MultiEdit = m_MultiEdit;
                    }
                    if (nodeRole.PropertyControl is IPropertiesControlWorkingProfileMode)
                    {
                        ((IPropertiesControlWorkingProfileMode) nodeRole.PropertyControl).WorkingProfileMode = m_WorkingProfileDetails != null;
                    }
                    if (m_DefaultSettingsMode || m_QuickConnectMode)
                    {
                        if (nodeRole.PropertyControl is IPropertiesControlSettingsMode)
                        {
                            ((IPropertiesControlSettingsMode) nodeRole.PropertyControl).SettingsMode = true;
                        }
                    }
                    if (!(nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties && m_WorkingProfileDetails != null))
                    {
                        if (panelDetailControl.Controls.Count > 0)
                        {
                            if (panelDetailControl.Controls[0] is TableLayoutPanel)
                            {
                                if (m_MultiEdit)
                                {
                                    tableLayoutPanel1.ColumnStyles[0].Width = 25;
                                }
                                else
                                {
                                    tableLayoutPanel1.ColumnStyles[0].Width = 15;
                                }
                            }
                            MultiEditHelper.SetMultiEditCheckBoxes(panelDetailControl.Controls[0],
                                                                   m_MultiEdit);
                        }
                    }
                }
                buttonXDefault.Enabled = false;
                if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.No)
                {
                    buttonXInherit.Enabled = false;
                    buttonXPersonal.Enabled = false;
                }
                else if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultOnly)
                {
                    if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Settings)
                    {
                        buttonXDefault.Enabled = true;
                        buttonXInherit.Enabled = false;
                        buttonXPersonal.Enabled = false;
                    }
                    else
                    {
                        buttonXDefault.Enabled = false;
                        buttonXInherit.Enabled = false;
                        buttonXPersonal.Enabled = true;
                    }
                }
                else if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited)
                {
                    buttonXInherit.Enabled = true;
                    buttonXPersonal.Enabled = false;
                }
                else if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All)
                {
                    buttonXInherit.Enabled = true;
                    buttonXPersonal.Enabled = true;
                }
                else if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.InheritedPersonal)
                {
                    buttonXInherit.Enabled = false;
                    buttonXPersonal.Enabled = true;
                }
                if (m_BaseItem.ParentItemId == Guid.Empty)
                {
                    buttonXInherit.Enabled = false;
                }
                if (buttonXPersonal.Enabled)
                {
                    if (m_CreateItem)
                    {
                        if (!DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId, "_EditPer_"))
                        {
                            buttonXPersonal.Enabled = false;
                        }
                    }
                    else
                    {
                        if (!DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_EditPer_"))
                        {
                            buttonXPersonal.Enabled = false;
                        }
                    }
                }
                buttonXInherit.Text = Resources.Properties_InheritedValues;
                buttonXPersonal.Text = Resources.Properties_PersonalValues;
                buttonXDefault.Text = Resources.Properties_DefaultValues;
                if (m_BaseItem.Private)
                {
                    if (m_MultiEdit)
                    {
                        buttonXPersonal.Visible = EnvironmentAccessor.CurrentEnvironment.EnvironmentType !=
                                                  EnvironmentTypes.Settings;
                    }
                    else
                    {
                        buttonXPersonal.Enabled = false;
                        buttonXPersonal.Visible = false;
                    }
                } else
                {
                    buttonXPersonal.Visible = EnvironmentAccessor.CurrentEnvironment.EnvironmentType !=
                                                  EnvironmentTypes.Settings;
                }
                IPropertiesItemUsage usage;
                if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                {
                    bool canChangeSecurity =
                        DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.SecurityItemAdmin);
                    buttonXInherit.Enabled = canChangeSecurity && !m_BaseItem.ParentItemId.Equals(Guid.Empty);
                    buttonXDefault.Enabled = canChangeSecurity;
                }
                else
                {
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment)
                    {
                        bool canChangeCreds;
                        if (m_CreateItem)
                        {
                            canChangeCreds =
                                DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId, SecurityIdents.ChangeOfCreds);
                        }
                        else
                        {
                            canChangeCreds =
                                DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.ChangeOfCreds);
                        }
                        buttonXInherit.Enabled = canChangeCreds && !m_BaseItem.ParentItemId.Equals(Guid.Empty);
                        buttonXDefault.Enabled = canChangeCreds;
                        if (buttonXPersonal.Visible)
                        {
                            buttonXPersonal.Enabled = canChangeCreds;
                        }
                    }
                    else if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                    {
                        bool canChangeRoles;
                        if (m_CreateItem)
                        {
                            canChangeRoles =
                                DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ParentItemId, SecurityIdents.ChangeOfRoles);
                        }
                        else
                        {
                            canChangeRoles =
                                DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.ChangeOfRoles);
                        }
                        buttonXInherit.Enabled = canChangeRoles && !m_BaseItem.ParentItemId.Equals(Guid.Empty);
                        buttonXDefault.Enabled = canChangeRoles;
                        if (!canChangeRoles)
                        {
                            borderButtons = true;
                            buttonXDefault.Enabled = true;
                        }
                    }
                    else if (nodeRole.AllowedUsageType != PropertiesAllowedUsageTypes.DefaultOnly)
                    {
                        buttonXDefault.Enabled = true;
                    }
                }
                if (buttonXInherit.Enabled || nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All || nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited)
                {
                    ActiveDataForItemProperties activeData;
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles)
                    {
                        activeData = DataAccessor.BaseItemRolesGetInherited(m_BaseItem.ParentItemId);
                    }
                    else if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity)
                    {
                        activeData = DataAccessor.GetActiveSecurityAssignmentsForItem(m_BaseItem.ParentItemId);
                    }
                    else
                    {
                        activeData = DataAccessor.GetActiveDataForItemProperties(m_BaseItem.ParentItemId, nodeRole.RolePropertiesId);
                    }
                    if (activeData!=null)
                    {
                        if (!m_BaseItem.ParentItemId.Equals(Guid.Empty))
                        {
                            buttonXInherit.Text += string.Format(Resources.Properties_InheritedItem, activeData.BaseItem.Text);
                            m_CurrentInheritedData = activeData.XmlData;
                        } else
                        {
                            m_CurrentInheritedData = string.Empty;
                            buttonXInherit.Text += Resources.Properties_DataNotPossible;
                            buttonXInherit.Enabled = false;
                        }
                    } else
                    {
                        m_CurrentInheritedData = string.Empty;
                        buttonXInherit.Text += Resources.Properties_DataNotPossible;
                        buttonXInherit.Enabled = false;
                    }
                } else
                {
                    buttonXInherit.Text += Resources.Properties_DataNotPossible;
                }
                if (buttonXPersonal.Enabled)
                {
                    dataPersonal = m_PropertiesData.Find(
                        cp =>
                        cp.PropertiesId == nodeRole.RolePropertiesId &&
                        !Guid.Empty.Equals(cp.UserId));
                    if (dataPersonal == null)
                    {
                        if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.ProfileSettings_Common && EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Application)
                        {
                            buttonXPersonal.Text += Resources.Properties_DataExists;
                        } else
                        {
                        buttonXPersonal.Text += Resources.Properties_DataNotDefined;
                    }
                    } else
                    {
                        buttonXPersonal.Text += Resources.Properties_DataExists;
                    }
                    buttonItemPropertiesPersonalRemove.Enabled = dataPersonal != null && DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_EditPer_");

                }
                else
                {
                    buttonXPersonal.Text += Resources.Properties_DataNotPossible;
                }
                if (buttonXDefault.Enabled)
                {
                    dataDefault = m_PropertiesData.Find(
                        cp => cp.PropertiesId == nodeRole.RolePropertiesId && Guid.Empty.Equals(cp.UserId));
                    if (dataDefault == null)
                    {
                        if (borderButtons)
                            buttonXDefault.Enabled = false;
                        if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.ProfileSettings_Common && EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Settings)
                        {
                            buttonXDefault.Text += Resources.Properties_DataExists;
                        }
                        else
                        {
                            buttonXDefault.Text += Resources.Properties_DataNotDefined;
                        }
                    } else
                    {
                        buttonXDefault.Text += Resources.Properties_DataExists;
                        if (borderButtons)
                            buttonXInherit.Enabled = false;
                    }
                    buttonItemPropertiesDefaultRemove.Enabled = dataDefault != null && nodeRole.RolePropertiesId != BaseIds.NodeRolePropertyIds.BaseProperties && DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, "_Edit_");
                }
                else
                {
                    buttonXDefault.Text += Resources.Properties_DataNotPossible;
                }

                usage =
                    m_PropertiesUsage.Find(cp => cp.PropertiesId == nodeRole.RolePropertiesId);
                if (usage != null)
                {
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment && 
                        !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.ChangeOfCreds))
                    {
                        m_PropertiesUsage.Remove(usage);
                        usage = null;
                    }
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseRoles &&
                        !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.ChangeOfRoles))
                    {
                        m_PropertiesUsage.Remove(usage);
                        usage = null;
                    }
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseSecurity &&
                        !DataAccessor.SecurityItemIsAllowedForIdent(m_BaseItem.ItemId, SecurityIdents.SecurityItemAdmin))
                    {
                        m_PropertiesUsage.Remove(usage);
                        usage = null;
                    }
                }
                if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultOnly)
                {
                    usage = new PropertiesItemUsage();
                    if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Settings)
                    {
                        usage.UsageType = PropertiesUsageTypes.Default;
                    } else
                    {
                        usage.UsageType = PropertiesUsageTypes.Personal;
                    }
                }
                if (usage != null)
                {
                    SetButtons(usage.UsageType);
                } else if (buttonXPersonal.Enabled && dataPersonal != null)
                {
                    SetButtons(PropertiesUsageTypes.Personal);
                } else if (dataDefault != null)
                {
                    if (buttonXDefault.Enabled)
                    {
                        SetButtons(PropertiesUsageTypes.Default);
                    } else
                    {
                        if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All || nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited)
                        {
                            buttonXDefault.Enabled = true;
                            m_DoNotSaveUsage = true;
                        }
                        SetButtons(PropertiesUsageTypes.Default);
                    }
                } else if (buttonXInherit.Enabled)
                {
                    SetButtons(PropertiesUsageTypes.Inherited);
                } else 
                {
                    if (!String.IsNullOrEmpty(m_CurrentInheritedData) && (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All || nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited))
                    {
                        buttonXInherit.Enabled = true;
                        m_DoNotSaveUsage = true;
                        SetButtons(PropertiesUsageTypes.Inherited);
                    } else
                    {
                        SetButtons(PropertiesUsageTypes.Default);
                    }
                }
                if (m_MultiEdit && !m_ProfileMode)
                {
                    comboBoxExMultiEditUsage.Items.Clear();
                    if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.No ||
                        nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited ||
                        nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All ||
                        nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.InheritedPersonal)
                    {
                        comboBoxExMultiEditUsage.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.Default, Resources.PropertiesUsage_Default));
                    }
                    if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited ||
                        nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All)
                    {
                        comboBoxExMultiEditUsage.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.Inherited, Resources.PropertiesUsage_Inherited));
                    }
                    if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.All ||
                        (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultOnly && EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Application))
                    {
                        comboBoxExMultiEditUsage.Items.Add(new KeyValueIntString((int)PropertiesUsageTypes.Personal, Resources.PropertiesUsage_Personal));
                    }
                    checkBoxXMultiEditRemoveDefaultProps.Checked = m_MultiEditRemoveDefaultProps.Contains(nodeRole.RolePropertiesId);
                    checkBoxXMultiEditRemovePersonalProps.Checked = m_MultiEditRemovePersonalProps.Contains(nodeRole.RolePropertiesId);
                    checkBoxXMultiEditSetUsage.Checked = m_MultiEditSetUsage.Contains(nodeRole.RolePropertiesId);
                    if (nodeRole.RolePropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties)
                    {
                        checkBoxXMultiEditRemoveDefaultProps.Enabled = false;
                    } else
                    {
                        checkBoxXMultiEditRemoveDefaultProps.Enabled = true;
                    }
                    if (nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.No ||
                        nodeRole.AllowedUsageType == PropertiesAllowedUsageTypes.DefaultInherited )
                    {
                        checkBoxXMultiEditRemovePersonalProps.Enabled = false;
                    }
                    else
                    {
                        checkBoxXMultiEditRemovePersonalProps.Enabled = true;
                    }
                    if (checkBoxXMultiEditSetUsage.Checked)
                    {
                        try
                        {
                            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExMultiEditUsage,
                                (int)m_MultiEditUsageTypes[nodeRole.RolePropertiesId]);
                        } catch (Exception)
                        {
                            comboBoxExMultiEditUsage.SelectedIndex = 0;
                        }
                    } else
                    {
                        comboBoxExMultiEditUsage.SelectedIndex = 0;
                    }
                }
            }
            else
            {
                panelDetailControl.Controls.Clear();
            }
            tableLayoutPanel2.ResumeLayout();
        }
        private void buttonXDefault_Click(object sender, EventArgs e)
        {
            if (buttonXDefault.Checked) return;
            SavePropertiesToCache();
            SetButtons(PropertiesUsageTypes.Default);
            SaveUsageToCache();
        }
        private void buttonXInherit_Click(object sender, EventArgs e)
        {
            if (buttonXInherit.Checked) return;
            SavePropertiesToCache();
            SetButtons(PropertiesUsageTypes.Inherited);
            SaveUsageToCache();
        }
        private void buttonXPersonal_Click(object sender, EventArgs e)
        {
            if (buttonXPersonal.Checked) return;
            SavePropertiesToCache();
            SetButtons(PropertiesUsageTypes.Personal);
            SaveUsageToCache();
        }
        private void SetButtons(PropertiesUsageTypes usage)
        {
            if (usage == PropertiesUsageTypes.Default)
            {
                buttonXDefault.Checked = true;
                buttonXInherit.Checked = false;
                buttonXPersonal.Checked = false;
            }
            else if (usage == PropertiesUsageTypes.Inherited)
            {
                buttonXDefault.Checked = false;
                buttonXInherit.Checked = true;
                buttonXPersonal.Checked = false;
            }
            else if (usage == PropertiesUsageTypes.Personal)
            {
                buttonXDefault.Checked = false;
                buttonXInherit.Checked = false;
                buttonXPersonal.Checked = true;
            }
            LoadProperties(usage);
        }
        private void buttonXPrevious_Click(object sender, EventArgs e)
        {
            Node node = m_SourceTree.SelectedNode;
            do
            {
                node = node.PrevVisibleNode;
                if (node == null) return;
            } while (((Guid)node.DataKey) == BaseIds.ImageIds.Session);
            SwitchSourceNode(node);
        }
        private void buttonXNext_Click(object sender, EventArgs e)
        {
            Node node = m_SourceTree.SelectedNode;
            do
            {
                node = node.NextVisibleNode;
                if (node == null) return;
            } while (((Guid)node.DataKey) == BaseIds.ImageIds.Session);
            SwitchSourceNode(node);
        }
        private void SwitchSourceNode(Node switchTo)
        {
            SavePropertiesToCache();
            if (SaveData(false) && m_SourceTree != null)
            {

                m_SourceTree.SelectedNode = switchTo;
                Guid switchId =
                    (Guid)
                    switchTo.Tag;
                if (TreeBuilder.m_LinkedItems.ContainsKey(switchId))
                    switchId = TreeBuilder.m_LinkedItems[switchId];
                IBaseItem baseIT = DataAccessor.BaseItemGet(switchId);
                if (baseIT.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink)
                {
                    baseIT = DataAccessor.BaseItemGet(new Guid(baseIT.ExternalId));
                }
                if (baseIT != null) switchId = baseIT.ItemId; 
                LoadData(switchId);
                if (advTree1.Nodes.Count > 0) advTree1.SelectedNode = advTree1.Nodes[0];
            }
        }
        private void buttonItemPropertiesDefaultRemove_Click(object sender, EventArgs e)
        {
            if (typeof(INodeRoleProperties).IsInstanceOfType(advTree1.SelectedNode.Tag))
            {
                if (buttonXInherit.Enabled)
                {
                    buttonXInherit_Click(null, null);
                }
                INodeRoleProperties role = (INodeRoleProperties)advTree1.SelectedNode.Tag;
                IPropertiesItemData propItem =
                    m_PropertiesData.Find(
                        cp =>
                        cp.PropertiesId == role.RolePropertiesId &&
                        Guid.Empty.Equals(cp.UserId));
                if (propItem != null) m_PropertiesData.Remove(propItem);
                advTree1_SelectedIndexChanged(null, null);
            }
        }
        private void buttonItemPropertiesPersonalRemove_Click(object sender, EventArgs e)
        {
            if (typeof(INodeRoleProperties).IsInstanceOfType(advTree1.SelectedNode.Tag))
            {
                if (buttonXInherit.Enabled)
                {
                    buttonXInherit_Click(null, null);
                }
                else if (buttonXDefault.Enabled)
                {
                    buttonXDefault_Click(null, null);
                }
                INodeRoleProperties role = (INodeRoleProperties)advTree1.SelectedNode.Tag;
                IPropertiesItemData propItem =
                    m_PropertiesData.Find(
                        cp =>
                        cp.PropertiesId == role.RolePropertiesId &&
                        !Guid.Empty.Equals(cp.UserId));
                if (propItem != null) m_PropertiesData.Remove(propItem);
                advTree1_SelectedIndexChanged(null, null);
            }
        }
        public void SetPrivatePublic(bool isPrivate)
        {
            if (m_MultiEdit) return;
            m_BaseItem.Private = isPrivate;
            if (m_SecurityNode != null)
            {
                m_SecurityNode.Visible = !isPrivate;
            }
            m_IgnoreDestinationDefault = true;
            SavePropertiesToCache();
            m_IgnoreDestinationDefault = false;
            advTree1_SelectedIndexChanged(null, null);
        }
        public void OKButtonEnabled(bool enabled)
        {
            buttonXOK.Enabled = enabled;
        }

        public void SetQuickConnectInfo(string destination, ConnectionProtocols protocol,ConnectionPlace connPlace, bool showInTab, Guid credId)
        {
            
            IPropertiesItemData item = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseProperties);
            if ((item != null))
            {
                m_PropertiesData.Remove(item);
            }
            BaseItem bi = (BaseItem)SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), item.XmlData);
            bi.Text = destination;
            item.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(BaseItem), bi);
            m_PropertiesData.Add(item);
            item = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.BaseDisplay);
            if ((item != null))
            {
                m_PropertiesData.Remove(item);
            }
            DisplayProperties dp = null;
            if (item == null)
            {
                item = new PropertiesItemData();
                item.ItemId = m_BaseItem.ItemId;
                item.PropertiesId = BaseIds.NodeRolePropertyIds.BaseDisplay;
                dp = new DisplayProperties();
            }
            else
            {
                dp = (DisplayProperties)SerializerFunctions.GetObjectFromXmlString(typeof(DisplayProperties), item.XmlData);
            }
            dp.ConnectionPlace = connPlace;
            dp.ShowInTab = showInTab;
            item.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(DisplayProperties), dp);
            m_PropertiesData.Add(item);

            item = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.ConnectionProperties);
            if ((item != null))
            {
                m_PropertiesData.Remove(item);
            }
            ConnectionProperties cpo = null;
            if (item == null)
            {
                item = new PropertiesItemData();
                item.ItemId = m_BaseItem.ItemId;
                item.PropertiesId = BaseIds.NodeRolePropertyIds.ConnectionProperties;
                cpo = new ConnectionProperties();
            }
            else
            {
                cpo = (ConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties), item.XmlData);
            }
            cpo.Destination = destination;
            cpo.Protocol = protocol;
            item.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), cpo);
            m_PropertiesData.Add(item);

            item = m_PropertiesData.Find(cp => cp.PropertiesId == BaseIds.NodeRolePropertyIds.CredAssignment);
            if ((item != null))
            {
                m_PropertiesData.Remove(item);
            }
            AssignedCredentialsProperties ap = null;
            if (item == null)
            {
                item = new PropertiesItemData();
                item.ItemId = m_BaseItem.ItemId;
                item.PropertiesId = BaseIds.NodeRolePropertyIds.CredAssignment;
                ap = new AssignedCredentialsProperties();
            }
            else
            {
                ap = (AssignedCredentialsProperties)SerializerFunctions.GetObjectFromXmlString(typeof(AssignedCredentialsProperties), item.XmlData);
            }
            ap.CredentialsId = credId;
            item.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(AssignedCredentialsProperties), ap);
            m_PropertiesData.Add(item);

            m_PropertiesDataBackup = m_PropertiesData;
            m_PropertiesData = PropertiesItemData.Clone(m_PropertiesDataBackup);
            advTree1_SelectedIndexChanged(null, null);
        }

        private void buttonXMultiEditList_Click(object sender, EventArgs e)
        {
            if (m_MultiEditItemsDialog == null)
            {
                m_MultiEditItemsDialog = new MultiEditItems(m_MultiEditNodeType);
                m_MultiEditItemsDialog.ShowAffectedItemsInTree(m_MultiEditStartItemIds, m_MultiEditAffectedItemsIds);
            }
            m_MultiEditItemsDialog.ShowDialog(this);
        }
        private void checkBoxXMultiEditSetUsage_CheckedChanged(object sender, EventArgs e)
        {
            comboBoxExMultiEditUsage.Enabled = checkBoxXMultiEditSetUsage.Checked;
        }

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.labelMultiEditInfos = new System.Windows.Forms.Label();
            this.checkBoxXMultiEditInfos = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonXNext = new DevComponents.DotNetBar.ButtonX();
            this.buttonXPrevious = new DevComponents.DotNetBar.ButtonX();
            this.buttonXOK = new DevComponents.DotNetBar.ButtonX();
            this.buttonXCancel = new DevComponents.DotNetBar.ButtonX();
            this.advTree1 = new DevComponents.AdvTree.AdvTree();
            this.nodeConnector1 = new DevComponents.AdvTree.NodeConnector();
            this.elementStyle1 = new DevComponents.DotNetBar.ElementStyle();
            this.expandableSplitter1 = new DevComponents.DotNetBar.ExpandableSplitter();
            this.elementStyle6 = new DevComponents.DotNetBar.ElementStyle();
            this.panelExHeader = new DevComponents.DotNetBar.PanelEx();
            this.panelMultiEditItems = new System.Windows.Forms.Panel();
            this.buttonXMultiEditList = new DevComponents.DotNetBar.ButtonX();
            this.labelXDetailHeader = new DevComponents.DotNetBar.LabelX();
            this.label2 = new System.Windows.Forms.Label();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonX2 = new DevComponents.DotNetBar.ButtonX();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.buttonXPersonal = new DevComponents.DotNetBar.ButtonX();
            this.buttonItemPropertiesPersonalRemove = new DevComponents.DotNetBar.ButtonItem();
            this.buttonXInherit = new DevComponents.DotNetBar.ButtonX();
            this.buttonXDefault = new DevComponents.DotNetBar.ButtonX();
            this.buttonItemPropertiesDefaultRemove = new DevComponents.DotNetBar.ButtonItem();
            this.buttonX1 = new DevComponents.DotNetBar.ButtonX();
            this.panelDetailControl = new System.Windows.Forms.Panel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxXMultiEditRemoveDefaultProps = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxXMultiEditRemovePersonalProps = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxXMultiEditSetUsage = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.comboBoxExMultiEditUsage = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.advTree1)).BeginInit();
            this.panelExHeader.SuspendLayout();
            this.panelMultiEditItems.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.labelMultiEditInfos);
            this.panel1.Controls.Add(this.checkBoxXMultiEditInfos);
            this.panel1.Controls.Add(this.buttonXNext);
            this.panel1.Controls.Add(this.buttonXPrevious);
            this.panel1.Controls.Add(this.buttonXOK);
            this.panel1.Controls.Add(this.buttonXCancel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 416);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(694, 37);
            this.panel1.TabIndex = 4;
            // 
            // labelMultiEditInfos
            // 
            this.labelMultiEditInfos.AutoSize = true;
            this.labelMultiEditInfos.Location = new System.Drawing.Point(32, 15);
            this.labelMultiEditInfos.Name = "labelMultiEditInfos";
            this.labelMultiEditInfos.Size = new System.Drawing.Size(35, 13);
            this.labelMultiEditInfos.TabIndex = 10;
            this.labelMultiEditInfos.Text = "label1";
            this.labelMultiEditInfos.Visible = false;
            // 
            // checkBoxXMultiEditInfos
            // 
            this.checkBoxXMultiEditInfos.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
            this.checkBoxXMultiEditInfos.BackgroundStyle.Class = "";
            this.checkBoxXMultiEditInfos.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXMultiEditInfos.Enabled = false;
            this.checkBoxXMultiEditInfos.Location = new System.Drawing.Point(3, 10);
            this.checkBoxXMultiEditInfos.Name = "checkBoxXMultiEditInfos";
            this.checkBoxXMultiEditInfos.Size = new System.Drawing.Size(20, 21);
            this.checkBoxXMultiEditInfos.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxXMultiEditInfos.TabIndex = 9;
            this.checkBoxXMultiEditInfos.Tag = "MultiEdit:DisplayWidth";
            this.checkBoxXMultiEditInfos.Visible = false;
            // 
            // buttonXNext
            // 
            this.buttonXNext.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXNext.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXNext.Location = new System.Drawing.Point(82, 10);
            this.buttonXNext.Name = "buttonXNext";
            this.buttonXNext.Size = new System.Drawing.Size(75, 23);
            this.buttonXNext.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXNext.TabIndex = 3;
            this.buttonXNext.Text = ">>";
            this.buttonXNext.Click += new System.EventHandler(this.buttonXNext_Click);
            // 
            // buttonXPrevious
            // 
            this.buttonXPrevious.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXPrevious.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXPrevious.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXPrevious.Location = new System.Drawing.Point(1, 10);
            this.buttonXPrevious.Name = "buttonXPrevious";
            this.buttonXPrevious.Size = new System.Drawing.Size(75, 23);
            this.buttonXPrevious.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXPrevious.TabIndex = 2;
            this.buttonXPrevious.Text = "<<";
            this.buttonXPrevious.Click += new System.EventHandler(this.buttonXPrevious_Click);
            // 
            // buttonXOK
            // 
            this.buttonXOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXOK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXOK.Location = new System.Drawing.Point(537, 10);
            this.buttonXOK.Name = "buttonXOK";
            this.buttonXOK.Size = new System.Drawing.Size(75, 23);
            this.buttonXOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXOK.TabIndex = 0;
            this.buttonXOK.Text = "OK";
            this.buttonXOK.Click += new System.EventHandler(this.buttonXOK_Click);
            // 
            // buttonXCancel
            // 
            this.buttonXCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonXCancel.Location = new System.Drawing.Point(618, 10);
            this.buttonXCancel.Name = "buttonXCancel";
            this.buttonXCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonXCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCancel.TabIndex = 1;
            this.buttonXCancel.Text = "Cancel";
            // 
            // advTree1
            // 
            this.advTree1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline;
            this.advTree1.AllowDrop = true;
            this.advTree1.BackColor = System.Drawing.SystemColors.Window;
            this.advTree1.BackgroundStyle.Class = "TreeBorderKey";
            this.advTree1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.advTree1.Dock = System.Windows.Forms.DockStyle.Left;
            this.advTree1.DragDropEnabled = false;
            this.advTree1.DragDropNodeCopyEnabled = false;
            this.advTree1.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.advTree1.Location = new System.Drawing.Point(0, 0);
            this.advTree1.Name = "advTree1";
            this.advTree1.NodesConnector = this.nodeConnector1;
            this.advTree1.NodeStyle = this.elementStyle1;
            this.advTree1.PathSeparator = ";";
            this.advTree1.Size = new System.Drawing.Size(168, 416);
            this.advTree1.Styles.Add(this.elementStyle1);
            this.advTree1.TabIndex = 0;
            this.advTree1.Text = "advTree1";
            // 
            // nodeConnector1
            // 
            this.nodeConnector1.LineColor = System.Drawing.SystemColors.ControlText;
            // 
            // elementStyle1
            // 
            this.elementStyle1.Class = "";
            this.elementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle1.Name = "elementStyle1";
            this.elementStyle1.TextColor = System.Drawing.SystemColors.ControlText;
            // 
            // expandableSplitter1
            // 
            this.expandableSplitter1.BackColor2 = System.Drawing.Color.FromArgb(101, 147, 207);
            this.expandableSplitter1.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandableSplitter1.ExpandableControl = this.advTree1;
            this.expandableSplitter1.ExpandFillColor = System.Drawing.Color.FromArgb(101, 147, 207);
            this.expandableSplitter1.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.ExpandLineColor = System.Drawing.Color.FromArgb(0, 0, 0);
            this.expandableSplitter1.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.GripDarkColor = System.Drawing.Color.FromArgb(0, 0, 0);
            this.expandableSplitter1.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.GripLightColor = System.Drawing.Color.FromArgb(227, 239, 255);
            this.expandableSplitter1.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.expandableSplitter1.HotBackColor = System.Drawing.Color.FromArgb(252, 151, 61);
            this.expandableSplitter1.HotBackColor2 = System.Drawing.Color.FromArgb(255, 184, 94);
            this.expandableSplitter1.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.expandableSplitter1.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.expandableSplitter1.HotExpandFillColor = System.Drawing.Color.FromArgb(101, 147, 207);
            this.expandableSplitter1.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.HotExpandLineColor = System.Drawing.Color.FromArgb(0, 0, 0);
            this.expandableSplitter1.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.HotGripDarkColor = System.Drawing.Color.FromArgb(101, 147, 207);
            this.expandableSplitter1.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.HotGripLightColor = System.Drawing.Color.FromArgb(227, 239, 255);
            this.expandableSplitter1.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.expandableSplitter1.Location = new System.Drawing.Point(168, 0);
            this.expandableSplitter1.Name = "expandableSplitter1";
            this.expandableSplitter1.Size = new System.Drawing.Size(8, 416);
            this.expandableSplitter1.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.expandableSplitter1.TabIndex = 5;
            this.expandableSplitter1.TabStop = false;
            // 
            // elementStyle6
            // 
            this.elementStyle6.BackColor = System.Drawing.Color.FromArgb(234, 240, 226);
            this.elementStyle6.BackColor2 = System.Drawing.Color.FromArgb(183, 201, 151);
            this.elementStyle6.BackColorGradientAngle = 90;
            this.elementStyle6.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle6.BorderBottomWidth = 1;
            this.elementStyle6.BorderColor = System.Drawing.Color.DarkGray;
            this.elementStyle6.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle6.BorderLeftWidth = 1;
            this.elementStyle6.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle6.BorderRightWidth = 1;
            this.elementStyle6.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle6.BorderTopWidth = 1;
            this.elementStyle6.Class = "";
            this.elementStyle6.CornerDiameter = 4;
            this.elementStyle6.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle6.Description = "Green";
            this.elementStyle6.Name = "elementStyle6";
            this.elementStyle6.PaddingBottom = 1;
            this.elementStyle6.PaddingLeft = 1;
            this.elementStyle6.PaddingRight = 1;
            this.elementStyle6.PaddingTop = 1;
            this.elementStyle6.TextColor = System.Drawing.Color.Black;
            // 
            // panelExHeader
            // 
            this.panelExHeader.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelExHeader.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.panelExHeader.Controls.Add(this.panelMultiEditItems);
            this.panelExHeader.Controls.Add(this.labelXDetailHeader);
            this.panelExHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelExHeader.Location = new System.Drawing.Point(176, 0);
            this.panelExHeader.Name = "panelExHeader";
            this.panelExHeader.Size = new System.Drawing.Size(518, 44);
            this.panelExHeader.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelExHeader.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelExHeader.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelExHeader.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelExHeader.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelExHeader.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelExHeader.Style.GradientAngle = 90;
            this.panelExHeader.TabIndex = 2;
            // 
            // panelMultiEditItems
            // 
            this.panelMultiEditItems.Controls.Add(this.buttonXMultiEditList);
            this.panelMultiEditItems.Dock = System.Windows.Forms.DockStyle.Right;
            this.panelMultiEditItems.Location = new System.Drawing.Point(318, 0);
            this.panelMultiEditItems.Name = "panelMultiEditItems";
            this.panelMultiEditItems.Size = new System.Drawing.Size(200, 44);
            this.panelMultiEditItems.TabIndex = 2;
            this.panelMultiEditItems.Visible = false;
            // 
            // buttonXMultiEditList
            // 
            this.buttonXMultiEditList.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXMultiEditList.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXMultiEditList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXMultiEditList.Location = new System.Drawing.Point(0, 0);
            this.buttonXMultiEditList.Name = "buttonXMultiEditList";
            this.buttonXMultiEditList.Size = new System.Drawing.Size(200, 44);
            this.buttonXMultiEditList.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXMultiEditList.TabIndex = 2;
            this.buttonXMultiEditList.Text = "Affected Items";
            this.buttonXMultiEditList.Click += new System.EventHandler(this.buttonXMultiEditList_Click);
            // 
            // labelXDetailHeader
            // 
            this.labelXDetailHeader.BackgroundStyle.Class = "";
            this.labelXDetailHeader.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXDetailHeader.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXDetailHeader.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXDetailHeader.Location = new System.Drawing.Point(0, 0);
            this.labelXDetailHeader.Name = "labelXDetailHeader";
            this.labelXDetailHeader.PaddingLeft = 6;
            this.labelXDetailHeader.Size = new System.Drawing.Size(518, 44);
            this.labelXDetailHeader.TabIndex = 0;
            this.labelXDetailHeader.Text = "labelX1";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(175, 45);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(166, 15);
            this.label2.TabIndex = 1;
            this.label2.Text = "Folder 1A";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 5;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.00124F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.330236F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33704F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.00124F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.330236F));
            this.tableLayoutPanel2.Controls.Add(this.buttonX2, 4, 1);
            this.tableLayoutPanel2.Controls.Add(this.label4, 3, 1);
            this.tableLayoutPanel2.Controls.Add(this.label3, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.buttonXPersonal, 3, 0);
            this.tableLayoutPanel2.Controls.Add(this.buttonXInherit, 2, 0);
            this.tableLayoutPanel2.Controls.Add(this.buttonXDefault, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.label2, 2, 1);
            this.tableLayoutPanel2.Controls.Add(this.buttonX1, 1, 1);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(176, 98);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(518, 45);
            this.tableLayoutPanel2.TabIndex = 15;
            // 
            // buttonX2
            // 
            this.buttonX2.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonX2.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonX2.Location = new System.Drawing.Point(489, 45);
            this.buttonX2.Margin = new System.Windows.Forms.Padding(0);
            this.buttonX2.Name = "buttonX2";
            this.buttonX2.Size = new System.Drawing.Size(29, 15);
            this.buttonX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonX2.TabIndex = 21;
            this.buttonX2.Text = "X";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(347, 45);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(139, 15);
            this.label4.TabIndex = 19;
            this.label4.Text = "Not defined";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(3, 45);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(139, 15);
            this.label3.TabIndex = 2;
            this.label3.Text = "Exists";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonXPersonal
            // 
            this.buttonXPersonal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXPersonal.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel2.SetColumnSpan(this.buttonXPersonal, 2);
            this.buttonXPersonal.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXPersonal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonXPersonal.Location = new System.Drawing.Point(344, 0);
            this.buttonXPersonal.Margin = new System.Windows.Forms.Padding(0);
            this.buttonXPersonal.Name = "buttonXPersonal";
            this.buttonXPersonal.Size = new System.Drawing.Size(174, 45);
            this.buttonXPersonal.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXPersonal.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemPropertiesPersonalRemove});
            this.buttonXPersonal.TabIndex = 4;
            this.buttonXPersonal.Text = "Personal";
            // 
            // buttonItemPropertiesPersonalRemove
            // 
            this.buttonItemPropertiesPersonalRemove.Name = "buttonItemPropertiesPersonalRemove";
            this.buttonItemPropertiesPersonalRemove.Text = "Remove";
            this.buttonItemPropertiesPersonalRemove.Click += new System.EventHandler(this.buttonItemPropertiesPersonalRemove_Click);
            // 
            // buttonXInherit
            // 
            this.buttonXInherit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXInherit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXInherit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXInherit.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonXInherit.Location = new System.Drawing.Point(172, 0);
            this.buttonXInherit.Margin = new System.Windows.Forms.Padding(0);
            this.buttonXInherit.Name = "buttonXInherit";
            this.buttonXInherit.Size = new System.Drawing.Size(172, 45);
            this.buttonXInherit.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXInherit.TabIndex = 3;
            this.buttonXInherit.Text = "<div align=\"center\">Inherit</div><div align=\"center\">\r\n<i>(Folder 1A)</i></div>";
            // 
            // buttonXDefault
            // 
            this.buttonXDefault.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXDefault.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel2.SetColumnSpan(this.buttonXDefault, 2);
            this.buttonXDefault.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXDefault.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonXDefault.Location = new System.Drawing.Point(0, 0);
            this.buttonXDefault.Margin = new System.Windows.Forms.Padding(0);
            this.buttonXDefault.Name = "buttonXDefault";
            this.buttonXDefault.Size = new System.Drawing.Size(172, 45);
            this.buttonXDefault.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXDefault.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemPropertiesDefaultRemove});
            this.buttonXDefault.TabIndex = 6;
            this.buttonXDefault.Text = "Default";
            // 
            // buttonItemPropertiesDefaultRemove
            // 
            this.buttonItemPropertiesDefaultRemove.Name = "buttonItemPropertiesDefaultRemove";
            this.buttonItemPropertiesDefaultRemove.Text = "Remove";
            this.buttonItemPropertiesDefaultRemove.Click += new System.EventHandler(this.buttonItemPropertiesDefaultRemove_Click);
            // 
            // buttonX1
            // 
            this.buttonX1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonX1.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonX1.Location = new System.Drawing.Point(145, 45);
            this.buttonX1.Margin = new System.Windows.Forms.Padding(0);
            this.buttonX1.Name = "buttonX1";
            this.buttonX1.Size = new System.Drawing.Size(27, 15);
            this.buttonX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonX1.TabIndex = 3;
            this.buttonX1.Text = "X";
            // 
            // panelDetailControl
            // 
            this.panelDetailControl.AutoScroll = true;
            this.panelDetailControl.BackColor = System.Drawing.Color.White;
            this.panelDetailControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelDetailControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelDetailControl.Location = new System.Drawing.Point(176, 143);
            this.panelDetailControl.Name = "panelDetailControl";
            this.panelDetailControl.Padding = new System.Windows.Forms.Padding(6);
            this.panelDetailControl.Size = new System.Drawing.Size(518, 273);
            this.panelDetailControl.TabIndex = 1;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.99998F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.00002F));
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXMultiEditRemoveDefaultProps, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXMultiEditRemovePersonalProps, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXMultiEditSetUsage, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExMultiEditUsage, 1, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(176, 44);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(518, 54);
            this.tableLayoutPanel1.TabIndex = 0;
            this.tableLayoutPanel1.Visible = false;
            // 
            // checkBoxXMultiEditRemoveDefaultProps
            // 
            this.checkBoxXMultiEditRemoveDefaultProps.BackgroundStyle.Class = "";
            this.checkBoxXMultiEditRemoveDefaultProps.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXMultiEditRemoveDefaultProps.Dock = System.Windows.Forms.DockStyle.Left;
            this.checkBoxXMultiEditRemoveDefaultProps.Location = new System.Drawing.Point(3, 3);
            this.checkBoxXMultiEditRemoveDefaultProps.Name = "checkBoxXMultiEditRemoveDefaultProps";
            this.checkBoxXMultiEditRemoveDefaultProps.Size = new System.Drawing.Size(252, 21);
            this.checkBoxXMultiEditRemoveDefaultProps.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxXMultiEditRemoveDefaultProps.TabIndex = 0;
            this.checkBoxXMultiEditRemoveDefaultProps.Text = "Remove Default Properties";
            // 
            // checkBoxXMultiEditRemovePersonalProps
            // 
            this.checkBoxXMultiEditRemovePersonalProps.BackgroundStyle.Class = "";
            this.checkBoxXMultiEditRemovePersonalProps.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXMultiEditRemovePersonalProps.Dock = System.Windows.Forms.DockStyle.Left;
            this.checkBoxXMultiEditRemovePersonalProps.Location = new System.Drawing.Point(261, 3);
            this.checkBoxXMultiEditRemovePersonalProps.Name = "checkBoxXMultiEditRemovePersonalProps";
            this.checkBoxXMultiEditRemovePersonalProps.Size = new System.Drawing.Size(254, 21);
            this.checkBoxXMultiEditRemovePersonalProps.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxXMultiEditRemovePersonalProps.TabIndex = 1;
            this.checkBoxXMultiEditRemovePersonalProps.Text = "Remove Personal Properties";
            // 
            // checkBoxXMultiEditSetUsage
            // 
            this.checkBoxXMultiEditSetUsage.BackgroundStyle.Class = "";
            this.checkBoxXMultiEditSetUsage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXMultiEditSetUsage.Dock = System.Windows.Forms.DockStyle.Left;
            this.checkBoxXMultiEditSetUsage.Location = new System.Drawing.Point(3, 30);
            this.checkBoxXMultiEditSetUsage.Name = "checkBoxXMultiEditSetUsage";
            this.checkBoxXMultiEditSetUsage.Size = new System.Drawing.Size(252, 21);
            this.checkBoxXMultiEditSetUsage.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxXMultiEditSetUsage.TabIndex = 2;
            this.checkBoxXMultiEditSetUsage.Text = "Set Usage";
            this.checkBoxXMultiEditSetUsage.CheckedChanged += new System.EventHandler(this.checkBoxXMultiEditSetUsage_CheckedChanged);
            // 
            // comboBoxExMultiEditUsage
            // 
            this.comboBoxExMultiEditUsage.DisplayMember = "Value";
            this.comboBoxExMultiEditUsage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExMultiEditUsage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExMultiEditUsage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExMultiEditUsage.FormattingEnabled = true;
            this.comboBoxExMultiEditUsage.ItemHeight = 14;
            this.comboBoxExMultiEditUsage.Location = new System.Drawing.Point(261, 30);
            this.comboBoxExMultiEditUsage.Name = "comboBoxExMultiEditUsage";
            this.comboBoxExMultiEditUsage.Size = new System.Drawing.Size(254, 20);
            this.comboBoxExMultiEditUsage.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExMultiEditUsage.TabIndex = 3;
            // 
            // CustomPropertiesDialog
            // 
            this.AcceptButton = this.buttonXOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonXCancel;
            this.ClientSize = new System.Drawing.Size(694, 453);
            this.Controls.Add(this.panelDetailControl);
            this.Controls.Add(this.tableLayoutPanel2);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.panelExHeader);
            this.Controls.Add(this.expandableSplitter1);
            this.Controls.Add(this.advTree1);
            this.Controls.Add(this.panel1);
            this.DoubleBuffered = true;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CustomPropertiesDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "CustomPropertiesDialog";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.advTree1)).EndInit();
            this.panelExHeader.ResumeLayout(false);
            this.panelMultiEditItems.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Panel panel1;
        private DevComponents.DotNetBar.ButtonX buttonXNext;
        private DevComponents.DotNetBar.ButtonX buttonXPrevious;
        private DevComponents.DotNetBar.ButtonX buttonXOK;
        private DevComponents.DotNetBar.ButtonX buttonXCancel;
        private DevComponents.AdvTree.AdvTree advTree1;
        private DevComponents.AdvTree.NodeConnector nodeConnector1;
        private DevComponents.DotNetBar.ElementStyle elementStyle1;
        private DevComponents.DotNetBar.ExpandableSplitter expandableSplitter1;
        private DevComponents.DotNetBar.ElementStyle elementStyle6;
        private DevComponents.DotNetBar.PanelEx panelExHeader;
        private DevComponents.DotNetBar.LabelX labelXDetailHeader;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private DevComponents.DotNetBar.ButtonX buttonX2;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        private DevComponents.DotNetBar.ButtonX buttonXPersonal;
        private DevComponents.DotNetBar.ButtonX buttonXInherit;
        private DevComponents.DotNetBar.ButtonX buttonXDefault;
        private System.Windows.Forms.Label label2;
        private DevComponents.DotNetBar.ButtonX buttonX1;
        private System.Windows.Forms.Panel panelDetailControl;
        private DevComponents.DotNetBar.ButtonItem buttonItemPropertiesDefaultRemove;
        private DevComponents.DotNetBar.ButtonItem buttonItemPropertiesPersonalRemove;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXMultiEditRemoveDefaultProps;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXMultiEditRemovePersonalProps;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXMultiEditSetUsage;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExMultiEditUsage;
        private System.Windows.Forms.Label labelMultiEditInfos;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXMultiEditInfos;
        private System.Windows.Forms.Panel panelMultiEditItems;
        private DevComponents.DotNetBar.ButtonX buttonXMultiEditList;
    }
}
