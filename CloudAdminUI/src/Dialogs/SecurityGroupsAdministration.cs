/*
 * Manages security groups and their members in a two-level tree: each top-level node is tagged
 * with a SecurityGroup, each child with a SecurityGroupUsers. Most changes reach storage through
 * DataAccessor as they happen, including adding or removing members, removing groups and
 * committing a name or description edit. Creating or copying a group first adds an unsaved
 * placeholder node and stores it only when AfterCellEdit accepts its name. The selection decides
 * which buttons and menu items are enabled, and cell editing temporarily takes away the accept,
 * cancel and Del keys. The filter panel hides members by username or domain, and whether it is
 * shown is restored from and saved to the internal settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.AdvTree;
using CloudAdminCommon.DataObjects;
using CloudAdminAPI.Security;
using CloudAdminCommon.Helper;
using System.Security.Principal;
using CloudAdminCommon.Dialogs.BrowseAD;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Dialog for managing security groups
    /// </summary>
    public class SecurityGroupsAdministration : Office2007Form
    {
        #region Public methods
        public SecurityGroupsAdministration()
        {
            InitializeComponent();

            this.advTree1.SelectionChanged += new EventHandler(this.advTree1_SelectionChanged);
            // The three edit handlers work as a cycle. BeforeCellEdit may veto the edit and takes
            // the accept, cancel and Del keys away. AfterCellEdit validates and stores the text,
            // and AfterCellEditComplete gives the keys back.
            this.advTree1.AfterCellEdit += new DevComponents.AdvTree.CellEditEventHandler(this.advTree1_AfterCellEdit);
            this.advTree1.AfterCellEditComplete += new DevComponents.AdvTree.CellEditEventHandler(this.advTree1_AfterCellEditComplete);
            this.advTree1.BeforeCellEdit += new DevComponents.AdvTree.CellEditEventHandler(this.advTree1_BeforeCellEdit);

            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(this.DialogSecurityGroups_HelpButtonClicked);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.DialogSecurityGroups_HelpRequested);

            this.textBoxFind.GotFocus += new EventHandler(TextBoxFind_GotFocus);
            this.textBoxFind.LostFocus += new EventHandler(TextBoxFind_LostFocus);
            

            // LoadResources runs before LoadData so the image list already holds the images that
            // the new nodes' indices 0 to 2 refer to.
            LoadResources();
            LoadData();

            // Show filter?
            initialFilterSetting = CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings.ShowSecurityGroupsFilter;
            this.buttonXFilter.Checked = initialFilterSetting;
            // Called directly because the filter text is empty at this point, which makes every
            // member visible.
            FilterData();
            // Called once by hand to sync panel visibility with the restored checked state; the
            // Click handler is attached only afterwards, so this call is not a user toggle.
            buttonXFilter_Click(null, null);
            this.buttonXFilter.Click += new EventHandler(buttonXFilter_Click);
            this.FormClosing += new FormClosingEventHandler(SecurityGroupsAdministration_FormClosing);
        }

        /// <summary>
        /// Del is the shortcut of the remove item, so it is disabled while the find box has focus
        /// to keep Del editing the filter text.
        /// </summary>
        void TextBoxFind_LostFocus(object sender, EventArgs e)
        {
            // buttonXRemove's enabled state is kept current by SelectionChanged. Copying it gives
            // the remove item exactly what the current selection allows, e.g. still disabled for a
            // built-in group.
            buttonItemRemove.Enabled = buttonXRemove.Enabled;
        }

        void TextBoxFind_GotFocus(object sender, EventArgs e)
        {
            buttonItemRemove.Enabled = false;
        }

        void SecurityGroupsAdministration_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Writes back only when the toggle differs from the loaded value; the whole settings
            // object is reassigned so the accessor stores the change.
            if (initialFilterSetting != this.buttonXFilter.Checked)
            {
                InternalSettings config = CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings;
                config.ShowSecurityGroupsFilter = this.buttonXFilter.Checked;
                CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings = config;
            }
        }
        #endregion

        #region Event handling
        /// <summary>
        /// Dialog help requested
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="hlpevent">Not used</param>
        private void DialogSecurityGroups_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            DialogSecurityGroups_HelpButtonClicked(null, null);
        }

        /// <summary>
        /// Dialog help button clicked
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void DialogSecurityGroups_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Both F1 and the title-bar help button end here and open the same topic.
            HelpFileCaller.OpenHelpTopic(CloudAdminCommon.Helper.HelpTopicIds.SecurityGroupsDialog);
            // Cancelling stops the default help-button behaviour after the help topic is opened; e
            // is null when called from HelpRequested.
            if (e != null) e.Cancel = true;
        }

        /// <summary>
        /// A group or user can be edited.
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void advTree1_BeforeCellEdit(object sender, DevComponents.AdvTree.CellEditEventArgs e)
        {
            // Member nodes are never editable, and the group whose id equals AdminGroupId cannot
            // be renamed; every other node may be edited.
            if (advTree1.SelectedNode != null && advTree1.SelectedNode.Tag != null)
            {
                // Additional Username cannot be renamed
                if (advTree1.SelectedNode.Tag is SecurityGroupUsers)
                {
                    // Returning before the key removal below leaves AcceptButton, CancelButton and
                    // the Del shortcut in place for a refused edit.
                    e.Cancel = true;
                    return;
                }
                // Administrator group cannot renamed it.
                if (advTree1.SelectedNode.Tag is SecurityGroup && ((SecurityGroup)advTree1.SelectedNode.Tag).GroupId == SecurityGroup.AdminGroupId)
                {
                    e.Cancel = true;
                    return;
                }
            }
            // Remove accept / cancel buttons
            this.AcceptButton = null;
            // Without an accept and cancel button on the form, Enter and Esc go to the cell editor
            // instead of pressing Details or Close.
            this.CancelButton = null;
            // Clearing the shortcuts keeps Del for the text in the editor rather than for the
            // remove item.
            buttonItemRemove.Shortcuts.Clear();
        }

        /// <summary>
        /// Edit group name / description completed
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void advTree1_AfterCellEditComplete(object sender, DevComponents.AdvTree.CellEditEventArgs e)
        {
            // Restores the accept/cancel buttons and the Del shortcut that BeforeCellEdit removed;
            // this must stay paired with that handler or the shortcuts stay lost.
            this.AcceptButton = this.buttonXDetails;
            this.CancelButton = this.buttonXClose;
            buttonItemRemove.Shortcuts.Add(eShortcut.Del);
        }

        /// <summary>
        /// Check group name and description
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void advTree1_AfterCellEdit(object sender, CellEditEventArgs e)
        {
            // Member nodes never reach an edit because BeforeCellEdit cancels them, so only group
            // nodes are handled. The edited cell's Name chooses between renaming and changing the
            // description.
            if (advTree1.SelectedNode != null && advTree1.SelectedNode.Tag is CloudAdminAPI.Security.SecurityGroup)
            {
                if (e.Cell.Name == "Name")
                {
                    if (string.IsNullOrEmpty(e.NewText))
                    {
                        if (string.IsNullOrEmpty(e.Cell.Text))
                        {
                            // Remove only takes the node off the tree. Nothing is deleted from
                            // storage, since a group is first stored further down, once a
                            // non-empty name is accepted.
                            advTree1.SelectedNode.Remove();
                        }
                        else
                        {
                            // Cancelling keeps the stored name in the cell for an existing group,
                            // so a group is never renamed to an empty string.
                            e.Cancel = true;
                        }
                    }
                    else
                    {
                        // An empty NewText on a node whose stored name is also empty means a new
                        // group was abandoned before its first save, so the node is dropped; an
                        // existing group keeps its old name because the edit is cancelled instead.
                        CloudAdminAPI.Security.SecurityGroup securityGroup = ((CloudAdminAPI.Security.SecurityGroup)advTree1.SelectedNode.Tag);

                        // The name is written onto the tagged object before the duplicate check,
                        // and the previous name is put back if the rename is rejected.
                        string previousName = securityGroup.Groupname;
                        securityGroup.Groupname = e.NewText;

                        //Check whether group name already exists
                        List<CloudAdminAPI.Security.SecurityGroup> groups = CloudAdminCommon.Access.DataAccessor.SecurityGroupGetAll();
                        // The comparison is by exact, case-sensitive string equality and skips the
                        // group's own id, so renaming a group to its current name passes.
                        foreach (CloudAdminAPI.Security.SecurityGroup group in groups)
                        {
                            // The groups are read fresh from storage for each rename, so the check
                            // sees every stored group. A new placeholder's Guid.Empty matches no
                            // stored id, so it is compared with all of them.
                            if (group.GroupId != securityGroup.GroupId)
                            {
                                if (group.Groupname == securityGroup.Groupname)
                                {
                                    MessageBox.Show(this,
                                        Properties.Resources.DialogSecurityGroups_GroupNameAlreadyExists,
                                        CloudAdminResources.Resources.Warning,
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning);
                                    securityGroup.Groupname = previousName;
                                    e.Cancel = true;
                                    return;
                                }
                            }
                        }

                        // Create group
                        if (securityGroup.GroupId == Guid.Empty)
                        {
                            // Placeholders from Add and Copy receive their id here, at the first
                            // accepted name, and keep it for later edits.
                            securityGroup.GroupId = Guid.NewGuid();
                        }
                        
                        // Save group
                        CloudAdminCommon.Access.DataAccessor.SecurityGroupSet(securityGroup);

                        // Copy security items
                        if (!m_CopySecurityGroupId.Equals(Guid.Empty))
                        {
                            // Move global assignments
                            List<string> assignments = CloudAdminCommon.Access.DataAccessor.SecurityAssignmentsGroupItemGet(m_CopySecurityGroupId, Guid.Empty);
                            // Reached only after Copy set a source id and the new group has been
                            // stored under its own id. The source's global rights (item id
                            // Guid.Empty) are read and written under the new group's id and name.
                            SecurityGroupAssignments securityGroupAssignments = new SecurityGroupAssignments();
                            securityGroupAssignments.GroupId = securityGroup.GroupId;
                            securityGroupAssignments.SecurityIdents = assignments;
                            securityGroupAssignments.ItemId = Guid.Empty;
                            securityGroupAssignments.GroupName = securityGroup.Groupname;
                            CloudAdminCommon.Access.DataAccessor.SecurityIdentsOfGroupSet(securityGroupAssignments);

                            // Move internal settings
                            assignments = CloudAdminCommon.Access.DataAccessor.SecurityAssignmentsGroupItemGet(m_CopySecurityGroupId, CloudAdminCommon.Access.ConfigDataAccessor.SettingsId);
                            // The same is repeated for the rights the source holds on the settings
                            // item, keyed by ConfigDataAccessor.SettingsId.
                            securityGroupAssignments = new SecurityGroupAssignments();
                            securityGroupAssignments.GroupId = securityGroup.GroupId;
                            securityGroupAssignments.SecurityIdents = assignments;
                            securityGroupAssignments.ItemId = CloudAdminCommon.Access.ConfigDataAccessor.SettingsId;
                            securityGroupAssignments.GroupName = securityGroup.Groupname;
                            CloudAdminCommon.Access.DataAccessor.SecurityIdentsOfGroupSet(securityGroupAssignments);
                        }
                    }
                }
                else if (e.Cell.Name == "Description")
                {
                    CloudAdminAPI.Security.SecurityGroup securityGroup = ((CloudAdminAPI.Security.SecurityGroup)advTree1.SelectedNode.Tag);
                    // The description is stored as typed, empty text included, with no further
                    // check.
                    securityGroup.Description = e.NewText;
                    CloudAdminCommon.Access.DataAccessor.SecurityGroupSet(securityGroup);
                }
            }
            // Cleared after every edit, whether it was accepted, cancelled or for a description,
            // so a pending copy never carries over to a later edit.
            m_CopySecurityGroupId = Guid.Empty;
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Load resources (icons, images, names, titles, ...)
        /// </summary>
        private void LoadResources()
        {
            // Texts
            this.Text = Properties.Resources.DialogSecurityGroups_Title;
            this.Icon = CloudAdminResources.Icons.users2;

            this.columnHeaderName.Text = Properties.Resources.DialogSecurityGroups_ColumnName;
            this.columnHeaderDescription.Text = Properties.Resources.DialogSecurityGroups_ColumnDescription;

            // Images
            imageList1.Images.Add(CloudAdminResources.Images.businesspeople16);
            // With businesspeople16 added just above, this order gives index 0 to built-in groups,
            // 1 to other groups and 2, the next image, to members. CreateTreeNodeGroup and
            // CreateTreeNodeUser use these numbers.
            imageList1.Images.Add(CloudAdminResources.Images.businesspeople2_16);
            imageList1.Images.Add(CloudAdminResources.Images.user_monitor16);

            // Buttons
            buttonXClose.Text = CloudAdminResources.Resources.ButtonClose;
            // Each action appears both on the bottom buttons or the Add drop-down and in the
            // tree's context menu, and both copies get the same text, e.g. buttonItemAD and
            // buttonItemAD2.
            buttonXAdd.Text = CloudAdminResources.Resources.ButtonAddWithDots;
            buttonItemAdd.Text = CloudAdminResources.Resources.ButtonAddWithDots;
            buttonXRemove.Text = CloudAdminResources.Resources.ButtonRemove;
            buttonItemRemove.Text = CloudAdminResources.Resources.ButtonRemove;
            buttonXDetails.Text = Properties.Resources.DialogSecurityGroups_ButtonDetails;
            buttonItemDetails.Text = Properties.Resources.DialogSecurityGroups_ButtonDetails;
            buttonItemRename.Text = Properties.Resources.DialogSecurityGroups_ButtonRename;
            buttonXCopy.Text = Properties.Resources.DialogSecurityGroups_ButtonCopy;
            buttonItemCopy.Text = Properties.Resources.DialogSecurityGroups_ButtonCopy;
            buttonItemAddSecurityGroup.Text = Properties.Resources.DialogSecurityGroups_ButtonAddSecurityGroup;
            buttonItemAddSecurityGroup2.Text = Properties.Resources.DialogSecurityGroups_ButtonAddSecurityGroup;
            buttonItemLocalUser.Text = Properties.Resources.DialogSecurityGroups_ButtonAddLocalAccount;
            buttonItemLocalUser2.Text = Properties.Resources.DialogSecurityGroups_ButtonAddLocalAccount;
            buttonItemUsername.Text = Properties.Resources.DialogSecurityGroups_ButtonAddInternalUsername;
            buttonItemUsername2.Text = Properties.Resources.DialogSecurityGroups_ButtonAddInternalUsername;
            buttonItemAD.Text = Properties.Resources.DialogSecurityGroups_ButtonAddADUser;
            buttonItemAD2.Text = Properties.Resources.DialogSecurityGroups_ButtonAddADUser;

            // Filter
            this.buttonXFilter.Text = CloudAdminUI.Properties.Resources.ButtonFilter;
            this.labelFind.Text = CloudAdminUI.Properties.Resources.FilterFind;
            this.labelFindIn.Text = CloudAdminUI.Properties.Resources.FilterFindIn;
            this.comboBoxFilter.Items.Clear();
            this.comboBoxFilter.Items.Add(CloudAdminUI.Properties.Resources.FilterItem_Username);
            this.comboBoxFilter.Items.Add(CloudAdminUI.Properties.Resources.FilterItem_Domain);
            this.comboBoxFilter.Items.Add(CloudAdminUI.Properties.Resources.FilterItem_All);
            // Starting at index 0 means a search looks at usernames until another field is picked.
            this.comboBoxFilter.SelectedIndex = 0;
        }

        /// <summary>
        /// Load security groups from dadabase
        /// </summary>
        private void LoadData()
        {
            List<CloudAdminAPI.Security.SecurityGroup> securityGroups = CloudAdminCommon.Access.DataAccessor.SecurityGroupGetAll();
            // Groups are shown in the order given by SecurityGroup's own comparison.
            securityGroups.Sort();

            foreach (CloudAdminAPI.Security.SecurityGroup securityGroup in securityGroups)
            {
                // CreateTreeNodeGroup also builds each group's member nodes from GroupUsers
                // without writing them back, since they came from storage.
                CreateTreeNodeGroup(securityGroup);
            }

            // Called with no selection so that every action button starts disabled.
            advTree1_SelectionChanged(null, null);
        }

        /// <summary>
        /// Create a node for security group
        /// </summary>
        /// <param name="group">The group</param>
        /// <returns>The created visual node</returns>
        private DevComponents.AdvTree.Node CreateTreeNodeGroup(SecurityGroup group)
        {
            DevComponents.AdvTree.Node groupNode = new DevComponents.AdvTree.Node();

            // Index 0 and 1 refer to the images added in LoadResources: built-in groups get the
            // first image and an italic style, others the second.
            if (group.BuiltInGroup)
            {
                groupNode.ImageIndex = 0;
                groupNode.Style = elementStyle5;
            }
            else
            {
                groupNode.ImageIndex = 1;
            }
            groupNode.Tag = group;
            groupNode.Text = group.Groupname;
            // The node's own Text fills cell 0 with the name and this added cell becomes cell 1
            // with the description, matching the two columns.
            groupNode.Cells.Add(new DevComponents.AdvTree.Cell(group.Description));
            // Cells are found by these names in the edit handlers and in Copy, so they must stay
            // in sync with the strings checked there.
            groupNode.Cells[0].Name = "Name";
            groupNode.Cells[1].Name = "Description";
            // Nodes are appended at the end, so a group created in this dialog stays below the
            // sorted ones until the dialog is opened again.
            advTree1.Nodes.Add(groupNode);

            // A group without a member list simply gets no child nodes.
            if (group.GroupUsers != null)
            {
                foreach (SecurityGroupUsers groupUser in group.GroupUsers)
                {
                    CreateTreeNodeUser(groupNode, groupUser, false);
                }
            }

            return groupNode;
        }

        /// <summary>
        /// Create a node for security user
        /// </summary>
        /// <param name="parentNode">Parent group node</param>
        /// <param name="user">The user</param>
        /// <param name="addToDatabase">Set to true to add user to database</param>
        /// <returns>true if successule or false if user already exists</returns>
        private bool CreateTreeNodeUser(Node parentNode, SecurityGroupUsers user, bool addToDatabase)
        {
            // The member is bound to the parent group's id before the duplicate check, so the
            // check compares members that already share a group id.
            user.GroupId = ((SecurityGroup)parentNode.Tag).GroupId;

            // Check if identical user is already there
            foreach (object child in parentNode.Nodes)
            {
                // Every child of a group node is a member node, so the cast holds; what counts as
                // the same member is decided by SecurityGroupUsers.Equals.
                Node childNode = (Node)child;
                SecurityGroupUsers u = (SecurityGroupUsers)childNode.Tag;
                if (u.Equals(user))
                {
                    // A duplicate leaves the tree and storage untouched; the add handlers in this
                    // dialog do not look at the result.
                    return false;
                }
            }

            DevComponents.AdvTree.Node userNode = new DevComponents.AdvTree.Node();
            userNode.ImageIndex = 2;
            userNode.Tag = user;

            if (string.IsNullOrEmpty(user.Domain))
            {
                userNode.Text = user.Username;
            }
            else
            {
                // Members with a domain are shown as Domain\Username, for example CORP\jdoe; those
                // without one show the plain name.
                userNode.Text = user.Domain + @"\" + user.Username;
            }
            // The node goes into the tree before any storage call.
            parentNode.Nodes.Add(userNode);

            // Only the add handlers pass true; loading passes false because those members came
            // from storage.
            if (addToDatabase)
            {
                CloudAdminCommon.Access.DataAccessor.SecurityGroupUsersAdd(user);
            }

            return true;
        }

        /// <summary>
        /// Enables/Disables buttons depending on whether a group or user is selected
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void advTree1_SelectionChanged(object sender, EventArgs e)
        {
            // With several groups selected, changed stays false and all actions are disabled,
            // since the add, rename, details and copy actions work on a single group.
            bool changed = false;
            // The first selected node decides the branch. A selection that starts with a member is
            // handled as a member selection even when groups follow. A selection that starts with
            // a group and holds more nodes disables everything.
            if (advTree1.SelectedNodes != null && advTree1.SelectedNodes.Count > 0)
            {
                if (advTree1.SelectedNodes[0].Tag is SecurityGroup)
                {
                    // Group selected.
                    if (advTree1.SelectedNodes.Count > 1)
                    {
                        changed = false;
                    }
                    else
                    {
                        // A single group enables every action; the built-in and admin check
                        // further down may switch remove and copy off again.
                        buttonItemAD.Enabled = true;
                        buttonItemAD2.Enabled = true;
                        buttonItemLocalUser.Enabled = true;
                        buttonItemLocalUser2.Enabled = true;
                        buttonItemUsername.Enabled = true;
                        buttonItemUsername2.Enabled = true;
                        buttonItemRename.Enabled = true;
                        buttonItemRemove.Enabled = true;
                        buttonXRemove.Enabled = true;
                        buttonItemDetails.Enabled = true;
                        buttonXDetails.Enabled = true;
                        buttonXCopy.Enabled = true;
                        buttonItemCopy.Enabled = true;
                        changed = true;
                    }
                }
                else if (advTree1.SelectedNodes[0].Tag is SecurityGroupUsers)
                {
                    // User selected
                    buttonItemAD.Enabled = false;
                    // A member can only be removed, since details, rename, copy and adding members
                    // all need a group.
                    buttonItemAD2.Enabled = false;
                    buttonItemLocalUser.Enabled = false;
                    buttonItemLocalUser2.Enabled = false;
                    buttonItemUsername.Enabled = false;
                    buttonItemUsername2.Enabled = false;
                    buttonXRemove.Enabled = true;
                    buttonItemRemove.Enabled = true;
                    buttonXDetails.Enabled = false;
                    buttonItemRename.Enabled = false;
                    buttonItemDetails.Enabled = false;
                    buttonXCopy.Enabled = false;
                    buttonItemCopy.Enabled = false;
                    changed = true;
                }
            }

            // Also reached when nothing is selected or when the first node has neither tag type.
            if (!changed)
            {
                buttonXDetails.Enabled = false;
                buttonXRemove.Enabled = false;
                buttonItemRemove.Enabled = false;
                buttonItemRename.Enabled = false;
                buttonItemDetails.Enabled = false;
                buttonItemAD.Enabled = false;
                buttonItemAD2.Enabled = false;
                buttonItemLocalUser.Enabled = false;
                buttonItemLocalUser2.Enabled = false;
                buttonItemUsername.Enabled = false;
                buttonItemUsername2.Enabled = false;
                buttonXCopy.Enabled = false;
                buttonItemCopy.Enabled = false;
            }


            // Runs after the general rules so that built-in groups and the admin group can never
            // be removed or copied, whatever state was set above.
            if (advTree1.SelectedNodes != null && advTree1.SelectedNodes.Count > 0 && advTree1.SelectedNodes[0].Tag is SecurityGroup)
            {
                if (((SecurityGroup)advTree1.SelectedNodes[0].Tag).BuiltInGroup || ((SecurityGroup)advTree1.SelectedNodes[0].Tag).GroupId == SecurityGroup.AdminGroupId)
                {
                    buttonXRemove.Enabled = false;
                    buttonItemRemove.Enabled = false;
                    buttonXCopy.Enabled = false;
                    buttonItemCopy.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Rename the selected group or user
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemRename_Click(object sender, EventArgs e)
        {
            // Rename works on whichever cell is selected; index 0 is the name and 1 the
            // description.
            if (advTree1.SelectedNode.SelectedCell.Name == "Name")
            {
                // This edit passes through the same BeforeCellEdit and AfterCellEdit checks as a
                // click in the cell, so member names and the admin group's name stay protected.
                advTree1.SelectedNode.BeginEdit(0);
            }
            else if (advTree1.SelectedNode.SelectedCell.Name == "Description")
            {
                advTree1.SelectedNode.BeginEdit(1);
            }
        }

        /// <summary>
        /// Remove the selected group or user
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemRemove_Click(object sender, EventArgs e)
        {
            // The context-menu item and its Del shortcut share the button's removal path.
            buttonXRemove_Click(null, null);
        }

        /// <summary>
        /// Remove the selected group or user
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonXRemove_Click(object sender, EventArgs e)
        {
            // Only SelectedNode picks the branch, so a group is removed on its own, after
            // confirmation, even if more nodes are selected.
            if (advTree1.SelectedNode.Tag is SecurityGroup)
            {
                SecurityGroup securityGroup = (SecurityGroup)advTree1.SelectedNode.Tag;

                // Are you sure?
                DevComponents.DotNetBar.TaskDialogInfo taskDialogInfo = new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                        eTaskDialogIcon.Delete,
                        Properties.Resources.DialogSecurityGroups_Title,
                        string.Format(Properties.Resources.DialogSecurityGroups_DeleteGroup, securityGroup.Groupname),
                        eTaskDialogButton.Yes | eTaskDialogButton.No);

                if (DevComponents.DotNetBar.TaskDialog.Show(this, taskDialogInfo) == DevComponents.DotNetBar.eTaskDialogResult.Yes)
                {
                    // Storage is changed first; removing the tree node then takes its member nodes
                    // with it.
                    CloudAdminCommon.Access.DataAccessor.SecurityGroupRemove(securityGroup.GroupId);
                    advTree1.SelectedNode.Remove();
                }
            }
            else if (advTree1.SelectedNode.Tag is SecurityGroupUsers)
            {
                // The last remaining member cannot be removed from a group whose id is Guid.Empty,
                // which the dialog shows as a warning instead.
                if (((SecurityGroup)advTree1.SelectedNode.Parent.Tag).GroupId == Guid.Empty && advTree1.SelectedNode.Parent.Nodes.Count == 1)
                {
                    // Cannot remove last group user!
                    DevComponents.DotNetBar.TaskDialog.Show(this, 
                        new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", 
                            eTaskDialogIcon.Delete, 
                            Properties.Resources.DialogSecurityGroups_Title,
                            Properties.Resources.DialogSecurityGroups_DeleteLastGroupUser, 
                            eTaskDialogButton.Ok));
                }
                else
                {
                    // Are you sure?
                    DevComponents.DotNetBar.TaskDialogInfo taskDialogInfo = new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                            eTaskDialogIcon.Delete,
                            Properties.Resources.DialogSecurityGroups_Title,
                            Properties.Resources.DialogSecurityGroups_DeleteGroupUser,
                            eTaskDialogButton.Yes | eTaskDialogButton.No);

                    // After one confirmation every selected member node is removed, including
                    // members of other groups when several are selected. The child count used for
                    // the last-member check also counts members hidden by the filter.
                    if (DevComponents.DotNetBar.TaskDialog.Show(this, taskDialogInfo) == DevComponents.DotNetBar.eTaskDialogResult.Yes)
                    {

                        // Remove SelectedNodes
                        List<Node> nodesToRemove = new List<Node>();

                        // Only selected member nodes are removed; selected group nodes are skipped.
                        foreach (Node node in advTree1.SelectedNodes)
                        {
                            if (!(node.Tag is SecurityGroupUsers))
                            {
                                continue;
                            }
                            // Each member is removed from storage one at a time before its node is
                            // queued for removal from the tree.
                            CloudAdminCommon.Access.DataAccessor.SecurityGroupUsersRemove((SecurityGroupUsers)node.Tag);
                            nodesToRemove.Add(node);                            
                        }

                        // Nodes are collected first and removed after the loop, because removing
                        // them while iterating SelectedNodes would change the collection being
                        // enumerated.
                        foreach (Node node in nodesToRemove)
                        {
                            node.Remove();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Add an Active Directory user to security group
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemAD_Click(object sender, EventArgs e)
        {
            DialogUsersAndGroups dlg;
            // The wait cursor covers only the construction of the browse dialog; it is reset
            // before the dialog is shown.
            try
            {
                this.Cursor = Cursors.WaitCursor;
                dlg = new DialogUsersAndGroups(ADBrowseType.ActiveDirectory, true, SecurityObjectDisplayType.SAMName);
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }

            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // Each chosen entry becomes an Active Directory member of the selected group and
                // is stored at once. These add items are enabled only when a single group is
                // selected, so SelectedNode is that group.
                if (dlg.ListViewSelectedItems.Items.Count > 0)
                {
                    foreach (SecurityListViewItem item in dlg.ListViewSelectedItems.Items)
                    {
                        SecurityGroupUsers user = new SecurityGroupUsers();
                        user.UserType = SecurityGroupUserTypes.ActiveDirectoryUser;

                        user.Username = item.DisplayName;
                        user.Domain = item.Domain;
                        user.SID = item.Sid;

                        CreateTreeNodeUser(advTree1.SelectedNode, user, true);
                    }
                }
            }
        }

        /// <summary>
        /// Add a local user
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemLocalUser_Click(object sender, EventArgs e)
        {
            // With true the result is read from AccountInfo, while buttonItemUsername_Click passes
            // false and reads only Username.
            DialogLocalAccountInfo dlg = new DialogLocalAccountInfo(true);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                AccountInfo account = dlg.AccountInfo;

                // A null AccountInfo after OK means the entered account could not be parsed, so
                // nothing is added.
                if (account == null)
                {
                    MessageBox.Show(this,
                        Properties.Resources.DialogAuthorization_LocalAccountInfo_WrongFormat,
                        CloudAdminResources.Resources.Error,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    return;
                }

                SecurityGroupUsers user = new SecurityGroupUsers();
                user.UserType = SecurityGroupUserTypes.LocalAccount;

                // Name, domain and SID come from the parsed account; a non-empty domain makes the
                // node read Domain\Username.
                user.Username = account.DisplayName;
                user.Domain = account.Domain;
                user.SID = account.Sid;

                CreateTreeNodeUser(advTree1.SelectedNode, user, true);
            }
        }

        /// <summary>
        /// Add an internal username
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemUsername_Click(object sender, EventArgs e)
        {
            DialogLocalAccountInfo dlg = new DialogLocalAccountInfo(false);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                SecurityGroupUsers user = new SecurityGroupUsers();
                user.UserType = SecurityGroupUserTypes.InternalUser;
                // An internal user gets only a name; with no domain set here the node shows the
                // plain name.
                user.Username = dlg.Username;

                CreateTreeNodeUser(advTree1.SelectedNode, user, true);
            }
        }

        /// <summary>
        /// Show the details dialog
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonXDetails_Click(object sender, EventArgs e)
        {
            // Only group nodes open the rights dialog. That dialog stores its own changes when OK
            // is pressed, so nothing here reloads afterwards.
            if (advTree1.SelectedNode.Tag is SecurityGroup)
            {
                SecurityGroup securityGroup = (SecurityGroup)advTree1.SelectedNode.Tag;
                
                // The group's id and name are passed so the rights dialog loads and stores that
                // group's global assignment.
                SecurityGlobalAssignments SecurityAssignments = new SecurityGlobalAssignments(securityGroup.GroupId, securityGroup.Groupname);
                SecurityAssignments.ShowDialog();
            }
        }

        /// <summary>
        /// Show the details dialog
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemDetails_Click(object sender, EventArgs e)
        {
            buttonXDetails_Click(null, null);
        }

        /// <summary>
        /// Add a new security group
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonItemAddSecurityGroup_Click(object sender, EventArgs e)
        {
            // Create a dummy group
            SecurityGroup group = new SecurityGroup();
            group.GroupId = Guid.Empty;
            group.Groupname = string.Empty;
            group.Description = string.Empty;
            // The placeholder group has an empty id and name; it is saved only once AfterCellEdit
            // accepts a non-empty name, and removed if the name is left empty.
            Node titleNode = CreateTreeNodeGroup(group);
            // Selecting the placeholder makes it the SelectedNode that the edit handlers read when
            // the name is committed.
            advTree1.SelectedNode = titleNode;

            // Begin edit
            titleNode.BeginEdit();
        }

        /// <summary>
        /// Show the add sub item context menu
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonXAdd_Click(object sender, EventArgs e)
        {
            // Opens the drop-down of add actions when the button itself is clicked.
            buttonXAdd.Expanded = true;
        }

        private void buttonItemAddSecurityGroup2_Click(object sender, EventArgs e)
        {
            // The context-menu copies of the add items reuse the button handlers; their arguments
            // are not read, so null is passed.
            buttonItemAddSecurityGroup_Click(null, null);
        }

        private void buttonItemAD2_Click(object sender, EventArgs e)
        {
            buttonItemAD_Click(null, null);
        }

        private void buttonItemLocalUser2_Click(object sender, EventArgs e)
        {
            buttonItemLocalUser_Click(null, null);
        }

        private void buttonItemUsername2_Click(object sender, EventArgs e)
        {
            buttonItemUsername_Click(null, null);
        }

        /// <summary>
        /// Id of the group being copied, set by buttonXCopy_Click and read by AfterCellEdit;
        /// Guid.Empty means no copy is pending.
        /// </summary>
        Guid m_CopySecurityGroupId = Guid.Empty;
        private void buttonXCopy_Click(object sender, EventArgs e)
        {
            // Create a dummy group
            SecurityGroup group = new SecurityGroup();
            group.GroupId = Guid.Empty;
            // The suggested name appends "(Copy)" without a space, for example "Support" becomes
            // "Support(Copy)".
            group.Groupname = advTree1.SelectedNode.Text + "(Copy)";
            // The source's description is put on the placeholder and stored with it when the name
            // is accepted. The cell is looked up by the name given in CreateTreeNodeGroup.
            group.Description = advTree1.SelectedNode.Cells["Description"].Text;
            if (advTree1.SelectedNode.Tag is CloudAdminAPI.Security.SecurityGroup)
            {
                CloudAdminAPI.Security.SecurityGroup sourceGroup = (CloudAdminAPI.Security.SecurityGroup)advTree1.SelectedNode.Tag;
                // Remembered until the new group's name is accepted in AfterCellEdit, which then
                // copies the source group's assignments.
                m_CopySecurityGroupId = sourceGroup.GroupId;
            }
            // The placeholder is added at the end of the tree and opened for editing. Accepting
            // its name saves it and copies the source's rights.
            Node titleNode = CreateTreeNodeGroup(group);
            advTree1.SelectedNode = titleNode;

            // Begin edit
            titleNode.BeginEdit();
        }

        /// <summary>
        /// Toogle filter visibility
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void buttonXFilter_Click(object sender, EventArgs e)
        {
            // AutoCheckOnClick on the button flips Checked on each click, and the panel's
            // visibility follows it.
            this.panelFilter.Visible = this.buttonXFilter.Checked;
        }

        /// <summary>
        /// Filter data
        /// </summary>
        /// <param name="sender">Not used</param>
        /// <param name="e">Not used</param>
        private void textBoxFind_TextChanged(object sender, EventArgs e)
        {
            // Only text changes refilter, so a new choice in comboBoxFilter applies with the next
            // text change.
            FilterData();
        }

        /// <summary>
        /// Filter trough data using selected filter settings
        /// </summary>
        private void FilterData()
        {
            bool showAll = false;
            // An empty search text shows all members regardless of the selected field.
            if (this.textBoxFind.Text.Length == 0)
            {
                showAll = true;
            }

            // Only members are filtered; group nodes always stay visible, even when none of their
            // members match.
            foreach (Node node in this.advTree1.Nodes)
            {
                // Top-level nodes are groups and their children are members, so both casts hold.
                SecurityGroup group = (SecurityGroup)node.Tag;
                foreach (Node childNode in node.Nodes)
                {
                    if (showAll)
                    {
                        childNode.Visible = true;
                        continue;
                    }

                    SecurityGroupUsers user = (SecurityGroupUsers)childNode.Tag;
                    // The indices follow the order the items are added in LoadResources: 0
                    // username, 1 domain, 2 either.
                    switch (this.comboBoxFilter.SelectedIndex)
                    {
                        case 0:
                            // Username
                            childNode.Visible = user.Username.ToLower().Contains(this.textBoxFind.Text.ToLower());
                            break;
                        case 1:
                            // Domainname
                            childNode.Visible = user.Domain.ToLower().Contains(this.textBoxFind.Text.ToLower());
                            break;
                        case 2:
                            // Both
                            childNode.Visible = user.Username.ToLower().Contains(this.textBoxFind.Text.ToLower()) || user.Domain.ToLower().Contains(this.textBoxFind.Text.ToLower());
                            break;
                        default:
                            // An index outside 0 to 2 leaves the member's visibility as it was.
                            break;
                    }
                }
            }
        }
        #endregion

        #region Private/internal variables
        /// <summary>
        /// Overwritten from the internal settings in the constructor, and compared with the toggle
        /// on closing to decide whether to write it back.
        /// </summary>
        private bool initialFilterSetting = true;
        #endregion

        #region Form management

        /// <summary>
        /// Owns imageList1, which is created with this container, so disposing it frees the images.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only an explicit Dispose releases the component container; a finalizer call goes
            // straight to the base.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets up the layout. The tree has cell editing and multi-select on and gets its context
        /// menu from buttonItem1, and the filter panel starts hidden. Details is the accept button
        /// and Close the cancel button, and the menu items carry F2 for rename, Del for remove and
        /// Alt+Enter for details. The tree's edit and selection handlers, help, focus and the
        /// filter button's Click are attached in the constructor instead.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.advTree1 = new DevComponents.AdvTree.AdvTree();
            this.columnHeaderName = new DevComponents.AdvTree.ColumnHeader();
            this.columnHeaderDescription = new DevComponents.AdvTree.ColumnHeader();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.nodeConnector1 = new DevComponents.AdvTree.NodeConnector();
            this.elementStyle1 = new DevComponents.DotNetBar.ElementStyle();
            this.elementStyle2 = new DevComponents.DotNetBar.ElementStyle();
            this.elementStyle3 = new DevComponents.DotNetBar.ElementStyle();
            this.elementStyle4 = new DevComponents.DotNetBar.ElementStyle();
            this.elementStyle5 = new DevComponents.DotNetBar.ElementStyle();
            this.cell1 = new DevComponents.AdvTree.Cell();
            this.cell2 = new DevComponents.AdvTree.Cell();
            this.buttonXAdd = new DevComponents.DotNetBar.ButtonX();
            this.buttonItemAddSecurityGroup = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemAD = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemLocalUser = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemUsername = new DevComponents.DotNetBar.ButtonItem();
            this.buttonXRemove = new DevComponents.DotNetBar.ButtonX();
            this.buttonXClose = new DevComponents.DotNetBar.ButtonX();
            this.contextMenuBar1 = new DevComponents.DotNetBar.ContextMenuBar();
            this.buttonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemAdd = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemAddSecurityGroup2 = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemAD2 = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemLocalUser2 = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemUsername2 = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemRename = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemRemove = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemDetails = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemCopy = new DevComponents.DotNetBar.ButtonItem();
            this.buttonXDetails = new DevComponents.DotNetBar.ButtonX();
            this.buttonXCopy = new DevComponents.DotNetBar.ButtonX();
            this.buttonXFilter = new DevComponents.DotNetBar.ButtonX();
            this.panelFilter = new System.Windows.Forms.Panel();
            this.comboBoxFilter = new System.Windows.Forms.ComboBox();
            this.labelFindIn = new System.Windows.Forms.Label();
            this.textBoxFind = new System.Windows.Forms.TextBox();
            this.labelFind = new System.Windows.Forms.Label();
            this.panelButtons = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.advTree1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).BeginInit();
            this.panelFilter.SuspendLayout();
            this.panelButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // advTree1
            // 
            this.advTree1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline;
            this.advTree1.AllowDrop = true;
            this.advTree1.BackColor = System.Drawing.SystemColors.Window;
            this.advTree1.BackgroundStyle.Class = "TreeBorderKey";
            this.advTree1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.advTree1.CellEdit = true;
            this.advTree1.Columns.Add(this.columnHeaderName);
            this.advTree1.Columns.Add(this.columnHeaderDescription);
            this.contextMenuBar1.SetContextMenuEx(this.advTree1, this.buttonItem1);
            this.advTree1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.advTree1.DragDropEnabled = false;
            this.advTree1.ImageList = this.imageList1;
            this.advTree1.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.advTree1.Location = new System.Drawing.Point(10, 42);
            this.advTree1.MultiSelect = true;
            this.advTree1.Name = "advTree1";
            this.advTree1.NodesConnector = this.nodeConnector1;
            this.advTree1.NodeStyle = this.elementStyle1;
            this.advTree1.PathSeparator = ";";
            this.advTree1.Size = new System.Drawing.Size(611, 334);
            this.advTree1.Styles.Add(this.elementStyle1);
            this.advTree1.Styles.Add(this.elementStyle2);
            this.advTree1.Styles.Add(this.elementStyle3);
            this.advTree1.Styles.Add(this.elementStyle4);
            this.advTree1.Styles.Add(this.elementStyle5);
            this.advTree1.TabIndex = 1;
            this.advTree1.Text = "advTree1";
            // 
            // columnHeaderName
            // 
            this.columnHeaderName.Name = "columnHeaderName";
            this.columnHeaderName.Text = "Name";
            this.columnHeaderName.Width.Absolute = 250;
            this.columnHeaderName.Width.Relative = 50;
            // 
            // columnHeaderDescription
            // 
            this.columnHeaderDescription.Name = "columnHeaderDescription";
            this.columnHeaderDescription.Text = "Description";
            this.columnHeaderDescription.Width.Absolute = 300;
            this.columnHeaderDescription.Width.Relative = 50;
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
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
            // elementStyle2
            // 
            this.elementStyle2.BackColor = System.Drawing.Color.FromArgb(221, 230, 247);
            this.elementStyle2.BackColor2 = System.Drawing.Color.FromArgb(138, 168, 228);
            this.elementStyle2.BackColorGradientAngle = 90;
            this.elementStyle2.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle2.BorderBottomWidth = 1;
            this.elementStyle2.BorderColor = System.Drawing.Color.DarkGray;
            this.elementStyle2.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle2.BorderLeftWidth = 1;
            this.elementStyle2.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle2.BorderRightWidth = 1;
            this.elementStyle2.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle2.BorderTopWidth = 1;
            this.elementStyle2.Class = "";
            this.elementStyle2.CornerDiameter = 4;
            this.elementStyle2.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle2.Description = "Blue";
            this.elementStyle2.Name = "elementStyle2";
            this.elementStyle2.PaddingBottom = 1;
            this.elementStyle2.PaddingLeft = 1;
            this.elementStyle2.PaddingRight = 1;
            this.elementStyle2.PaddingTop = 1;
            this.elementStyle2.TextColor = System.Drawing.Color.Black;
            // 
            // elementStyle3
            // 
            this.elementStyle3.BackColor = System.Drawing.Color.FromArgb(77, 108, 152);
            this.elementStyle3.BackColor2 = System.Drawing.Color.Navy;
            this.elementStyle3.BackColorGradientAngle = 90;
            this.elementStyle3.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle3.BorderBottomWidth = 1;
            this.elementStyle3.BorderColor = System.Drawing.Color.Navy;
            this.elementStyle3.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle3.BorderLeftWidth = 1;
            this.elementStyle3.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle3.BorderRightWidth = 1;
            this.elementStyle3.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle3.BorderTopWidth = 1;
            this.elementStyle3.Class = "";
            this.elementStyle3.CornerDiameter = 4;
            this.elementStyle3.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle3.Description = "BlueNight";
            this.elementStyle3.Name = "elementStyle3";
            this.elementStyle3.PaddingBottom = 1;
            this.elementStyle3.PaddingLeft = 1;
            this.elementStyle3.PaddingRight = 1;
            this.elementStyle3.PaddingTop = 1;
            this.elementStyle3.TextColor = System.Drawing.Color.White;
            // 
            // elementStyle4
            // 
            this.elementStyle4.BackColor = System.Drawing.Color.FromArgb(255, 244, 213);
            this.elementStyle4.BackColor2 = System.Drawing.Color.FromArgb(255, 216, 105);
            this.elementStyle4.BackColorGradientAngle = 90;
            this.elementStyle4.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle4.BorderBottomWidth = 1;
            this.elementStyle4.BorderColor = System.Drawing.Color.DarkGray;
            this.elementStyle4.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle4.BorderLeftWidth = 1;
            this.elementStyle4.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle4.BorderRightWidth = 1;
            this.elementStyle4.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.elementStyle4.BorderTopWidth = 1;
            this.elementStyle4.Class = "";
            this.elementStyle4.CornerDiameter = 4;
            this.elementStyle4.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle4.Description = "Yellow";
            this.elementStyle4.Name = "elementStyle4";
            this.elementStyle4.PaddingBottom = 1;
            this.elementStyle4.PaddingLeft = 1;
            this.elementStyle4.PaddingRight = 1;
            this.elementStyle4.PaddingTop = 1;
            this.elementStyle4.TextColor = System.Drawing.Color.Black;
            // 
            // elementStyle5
            // 
            this.elementStyle5.Class = "";
            this.elementStyle5.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.elementStyle5.Name = "elementStyle5";
            // 
            // cell1
            // 
            this.cell1.Name = "cell1";
            this.cell1.StyleMouseOver = null;
            this.cell1.Text = "Allow everything on all computers";
            // 
            // cell2
            // 
            this.cell2.Name = "cell2";
            this.cell2.StyleMouseOver = null;
            this.cell2.Text = "Allow to connect to all machines without any changes";
            // 
            // buttonXAdd
            // 
            this.buttonXAdd.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXAdd.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXAdd.Location = new System.Drawing.Point(3, 7);
            this.buttonXAdd.Name = "buttonXAdd";
            this.buttonXAdd.Size = new System.Drawing.Size(90, 23);
            this.buttonXAdd.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXAdd.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemAddSecurityGroup,
            this.buttonItemAD,
            this.buttonItemLocalUser,
            this.buttonItemUsername});
            this.buttonXAdd.TabIndex = 0;
            this.buttonXAdd.Text = "Add...";
            this.buttonXAdd.Click += new System.EventHandler(this.buttonXAdd_Click);
            // 
            // buttonItemAddSecurityGroup
            // 
            this.buttonItemAddSecurityGroup.Name = "buttonItemAddSecurityGroup";
            this.buttonItemAddSecurityGroup.Text = "Security Group";
            this.buttonItemAddSecurityGroup.Click += new System.EventHandler(this.buttonItemAddSecurityGroup_Click);
            // 
            // buttonItemAD
            // 
            this.buttonItemAD.BeginGroup = true;
            this.buttonItemAD.Name = "buttonItemAD";
            this.buttonItemAD.Text = "Active Directory User/Group";
            this.buttonItemAD.Click += new System.EventHandler(this.buttonItemAD_Click);
            // 
            // buttonItemLocalUser
            // 
            this.buttonItemLocalUser.Name = "buttonItemLocalUser";
            this.buttonItemLocalUser.Text = "Local User Account";
            this.buttonItemLocalUser.Click += new System.EventHandler(this.buttonItemLocalUser_Click);
            // 
            // buttonItemUsername
            // 
            this.buttonItemUsername.Name = "buttonItemUsername";
            this.buttonItemUsername.Text = "Internal Username";
            this.buttonItemUsername.Click += new System.EventHandler(this.buttonItemUsername_Click);
            // 
            // buttonXRemove
            // 
            this.buttonXRemove.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXRemove.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXRemove.Location = new System.Drawing.Point(99, 7);
            this.buttonXRemove.Name = "buttonXRemove";
            this.buttonXRemove.Size = new System.Drawing.Size(80, 23);
            this.buttonXRemove.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXRemove.TabIndex = 1;
            this.buttonXRemove.Text = "Remove";
            this.buttonXRemove.Click += new System.EventHandler(this.buttonXRemove_Click);
            // 
            // buttonXClose
            // 
            this.buttonXClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXClose.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonXClose.Location = new System.Drawing.Point(530, 9);
            this.buttonXClose.Name = "buttonXClose";
            this.buttonXClose.Size = new System.Drawing.Size(80, 23);
            this.buttonXClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXClose.TabIndex = 5;
            this.buttonXClose.Text = "Close";
            // 
            // contextMenuBar1
            // 
            this.contextMenuBar1.AntiAlias = true;
            this.contextMenuBar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItem1});
            this.contextMenuBar1.Location = new System.Drawing.Point(325, 264);
            this.contextMenuBar1.Name = "contextMenuBar1";
            this.contextMenuBar1.Size = new System.Drawing.Size(75, 25);
            this.contextMenuBar1.Stretch = true;
            this.contextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.contextMenuBar1.TabIndex = 6;
            this.contextMenuBar1.TabStop = false;
            this.contextMenuBar1.Text = "contextMenuBar1";
            // 
            // buttonItem1
            // 
            this.buttonItem1.AutoExpandOnClick = true;
            this.buttonItem1.Name = "buttonItem1";
            this.buttonItem1.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemAdd,
            this.buttonItemRename,
            this.buttonItemRemove,
            this.buttonItemDetails,
            this.buttonItemCopy});
            this.buttonItem1.Text = "buttonItem1";
            // 
            // buttonItemAdd
            // 
            this.buttonItemAdd.Name = "buttonItemAdd";
            this.buttonItemAdd.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemAddSecurityGroup2,
            this.buttonItemAD2,
            this.buttonItemLocalUser2,
            this.buttonItemUsername2});
            this.buttonItemAdd.Text = "Add";
            // 
            // buttonItemAddSecurityGroup2
            // 
            this.buttonItemAddSecurityGroup2.Name = "buttonItemAddSecurityGroup2";
            this.buttonItemAddSecurityGroup2.Text = "SecurityGroup";
            this.buttonItemAddSecurityGroup2.Click += new System.EventHandler(this.buttonItemAddSecurityGroup2_Click);
            // 
            // buttonItemAD2
            // 
            this.buttonItemAD2.BeginGroup = true;
            this.buttonItemAD2.Name = "buttonItemAD2";
            this.buttonItemAD2.Text = "Active Dir";
            this.buttonItemAD2.Click += new System.EventHandler(this.buttonItemAD2_Click);
            // 
            // buttonItemLocalUser2
            // 
            this.buttonItemLocalUser2.Name = "buttonItemLocalUser2";
            this.buttonItemLocalUser2.Text = "Local User Account";
            this.buttonItemLocalUser2.Click += new System.EventHandler(this.buttonItemLocalUser2_Click);
            // 
            // buttonItemUsername2
            // 
            this.buttonItemUsername2.Name = "buttonItemUsername2";
            this.buttonItemUsername2.Text = "Internal Username";
            this.buttonItemUsername2.Click += new System.EventHandler(this.buttonItemUsername2_Click);
            // 
            // buttonItemRename
            // 
            this.buttonItemRename.Name = "buttonItemRename";
            this.buttonItemRename.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F2);
            this.buttonItemRename.Text = "Rename";
            this.buttonItemRename.Click += new System.EventHandler(this.buttonItemRename_Click);
            // 
            // buttonItemRemove
            // 
            this.buttonItemRemove.Name = "buttonItemRemove";
            this.buttonItemRemove.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
            this.buttonItemRemove.Text = "Remove";
            this.buttonItemRemove.Click += new System.EventHandler(this.buttonItemRemove_Click);
            // 
            // buttonItemDetails
            // 
            this.buttonItemDetails.Name = "buttonItemDetails";
            this.buttonItemDetails.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.AltEnter);
            this.buttonItemDetails.Text = "Details";
            this.buttonItemDetails.Click += new System.EventHandler(this.buttonItemDetails_Click);
            // 
            // buttonItemCopy
            // 
            this.buttonItemCopy.BeginGroup = true;
            this.buttonItemCopy.Name = "buttonItemCopy";
            this.buttonItemCopy.Text = "Copy";
            // 
            // buttonXDetails
            // 
            this.buttonXDetails.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXDetails.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXDetails.Location = new System.Drawing.Point(185, 7);
            this.buttonXDetails.Name = "buttonXDetails";
            this.buttonXDetails.Size = new System.Drawing.Size(80, 23);
            this.buttonXDetails.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXDetails.TabIndex = 2;
            this.buttonXDetails.Text = "Details...";
            this.buttonXDetails.Click += new System.EventHandler(this.buttonXDetails_Click);
            // 
            // buttonXCopy
            // 
            this.buttonXCopy.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXCopy.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXCopy.Location = new System.Drawing.Point(271, 7);
            this.buttonXCopy.Name = "buttonXCopy";
            this.buttonXCopy.Size = new System.Drawing.Size(80, 23);
            this.buttonXCopy.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCopy.TabIndex = 3;
            this.buttonXCopy.Text = "Copy";
            this.buttonXCopy.Click += new System.EventHandler(this.buttonXCopy_Click);
            // 
            // buttonXFilter
            // 
            this.buttonXFilter.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXFilter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonXFilter.AutoCheckOnClick = true;
            this.buttonXFilter.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXFilter.Location = new System.Drawing.Point(357, 7);
            this.buttonXFilter.Name = "buttonXFilter";
            this.buttonXFilter.Size = new System.Drawing.Size(80, 23);
            this.buttonXFilter.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXFilter.TabIndex = 4;
            this.buttonXFilter.Text = "Filter";
            // 
            // panelFilter
            // 
            this.panelFilter.Controls.Add(this.comboBoxFilter);
            this.panelFilter.Controls.Add(this.labelFindIn);
            this.panelFilter.Controls.Add(this.textBoxFind);
            this.panelFilter.Controls.Add(this.labelFind);
            this.panelFilter.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelFilter.Location = new System.Drawing.Point(10, 10);
            this.panelFilter.Name = "panelFilter";
            this.panelFilter.Size = new System.Drawing.Size(611, 32);
            this.panelFilter.TabIndex = 0;
            this.panelFilter.Visible = false;
            // 
            // comboBoxFilter
            // 
            this.comboBoxFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxFilter.FormattingEnabled = true;
            this.comboBoxFilter.Location = new System.Drawing.Point(227, 5);
            this.comboBoxFilter.Name = "comboBoxFilter";
            this.comboBoxFilter.Size = new System.Drawing.Size(207, 21);
            this.comboBoxFilter.TabIndex = 3;
            // 
            // labelFindIn
            // 
            this.labelFindIn.AutoSize = true;
            this.labelFindIn.Location = new System.Drawing.Point(182, 8);
            this.labelFindIn.Name = "labelFindIn";
            this.labelFindIn.Size = new System.Drawing.Size(15, 13);
            this.labelFindIn.TabIndex = 2;
            this.labelFindIn.Text = "in";
            // 
            // textBoxFind
            // 
            this.textBoxFind.Location = new System.Drawing.Point(58, 5);
            this.textBoxFind.Name = "textBoxFind";
            this.textBoxFind.Size = new System.Drawing.Size(118, 20);
            this.textBoxFind.TabIndex = 1;
            this.textBoxFind.TextChanged += new System.EventHandler(this.textBoxFind_TextChanged);
            // 
            // labelFind
            // 
            this.labelFind.AutoSize = true;
            this.labelFind.Location = new System.Drawing.Point(3, 8);
            this.labelFind.Name = "labelFind";
            this.labelFind.Size = new System.Drawing.Size(27, 13);
            this.labelFind.TabIndex = 0;
            this.labelFind.Text = "Find";
            // 
            // panelButtons
            // 
            this.panelButtons.Controls.Add(this.buttonXClose);
            this.panelButtons.Controls.Add(this.buttonXFilter);
            this.panelButtons.Controls.Add(this.buttonXAdd);
            this.panelButtons.Controls.Add(this.buttonXCopy);
            this.panelButtons.Controls.Add(this.buttonXRemove);
            this.panelButtons.Controls.Add(this.buttonXDetails);
            this.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelButtons.Location = new System.Drawing.Point(10, 376);
            this.panelButtons.Name = "panelButtons";
            this.panelButtons.Size = new System.Drawing.Size(611, 35);
            this.panelButtons.TabIndex = 2;
            // 
            // SecurityGroupsAdministration
            // 
            this.AcceptButton = this.buttonXDetails;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonXClose;
            this.ClientSize = new System.Drawing.Size(631, 421);
            this.Controls.Add(this.contextMenuBar1);
            this.Controls.Add(this.advTree1);
            this.Controls.Add(this.panelFilter);
            this.Controls.Add(this.panelButtons);
            this.DoubleBuffered = true;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SecurityGroupsAdministration";
            this.Padding = new System.Windows.Forms.Padding(10);
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "DialogSecurityGroups";
            ((System.ComponentModel.ISupportInitialize)(this.advTree1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).EndInit();
            this.panelFilter.ResumeLayout(false);
            this.panelFilter.PerformLayout();
            this.panelButtons.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Top-level nodes carry a SecurityGroup in Tag and their children a SecurityGroupUsers,
        /// and every handler reads these tags.
        /// </summary>
        private DevComponents.AdvTree.AdvTree advTree1;
        private DevComponents.AdvTree.ColumnHeader columnHeaderName;
        private DevComponents.AdvTree.ColumnHeader columnHeaderDescription;
        private DevComponents.AdvTree.NodeConnector nodeConnector1;
        private DevComponents.DotNetBar.ElementStyle elementStyle1;
        private DevComponents.DotNetBar.ButtonX buttonXAdd;
        private DevComponents.DotNetBar.ButtonX buttonXRemove;
        /// <summary>
        /// Cancel button with DialogResult.Cancel, so Esc closes the form outside cell editing.
        /// </summary>
        private DevComponents.DotNetBar.ButtonX buttonXClose;
        private DevComponents.AdvTree.Cell cell1;
        private DevComponents.AdvTree.Cell cell2;
        private DevComponents.DotNetBar.ElementStyle elementStyle4;
        private DevComponents.DotNetBar.ElementStyle elementStyle2;
        private DevComponents.DotNetBar.ElementStyle elementStyle3;
        private ImageList imageList1;
        private ContextMenuBar contextMenuBar1;
        private ButtonItem buttonItem1;
        private ButtonItem buttonItemAdd;
        private ButtonItem buttonItemRename;
        /// <summary>
        /// Carries the Del shortcut that cell editing and the find box's focus take away and
        /// restore.
        /// </summary>
        private ButtonItem buttonItemRemove;
        private ButtonItem buttonItemAD;
        private ButtonItem buttonItemLocalUser;
        private ButtonItem buttonItemUsername;
        /// <summary>
        /// The form's accept button, so Enter opens the rights dialog for the selected group
        /// outside cell editing.
        /// </summary>
        private ButtonX buttonXDetails;
        private ButtonItem buttonItemDetails;
        private ButtonItem buttonItemAddSecurityGroup;
        /// <summary>
        /// Italic style given to built-in group nodes.
        /// </summary>
        private ElementStyle elementStyle5;

        #endregion

        private ButtonItem buttonItemAddSecurityGroup2;
        private ButtonItem buttonItemAD2;
        private ButtonItem buttonItemLocalUser2;
        private ButtonItem buttonItemUsername2;
        private ButtonItem buttonItemCopy;
        private ButtonX buttonXCopy;

        /// <summary>
        /// Its checked state decides whether panelFilter shows, and it is saved as
        /// ShowSecurityGroupsFilter when it changed.
        /// </summary>
        private ButtonX buttonXFilter;
        private Panel panelFilter;
        private ComboBox comboBoxFilter;
        private Label labelFindIn;
        /// <summary>
        /// Focus toggles the remove item's Del shortcut, and each text change reruns FilterData.
        /// </summary>
        private TextBox textBoxFind;
        private Label labelFind;
        private Panel panelButtons;
    }
}
