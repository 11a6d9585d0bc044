/*
 * Builds two pages of an item's properties dialog. BaseProperties edits the item's name,
 * description and private flag. BaseRoles shows a check box for each role that the dialog's role
 * accessor lists, reports each user change to that accessor, and keeps roles of one group mutually
 * exclusive. In both classes, m_Loading is raised while the Properties setter fills the controls,
 * so the change handlers ignore those updates. Hidden check boxes tagged "MultiEdit:..." get
 * checked when the user edits the field they sit beside.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Roles
{
    public delegate void SetPrivatePublic(bool isPrivate);

    /// <summary>
    /// The general page: name, description and whether the item is private (Properties is the
    /// item, a BaseItem). A change of name retitles the dialog, a change of Private is reported
    /// through SetPrivatePublic.
    /// </summary>
    public class BaseProperties : UserControl, IPropertiesControl, IPropertiesItemSetTitle
    {
        private readonly TextBoxX m_Name = new TextBoxX { Dock = DockStyle.Fill };
        private readonly TextBoxX m_Description = new TextBoxX { Dock = DockStyle.Fill, Multiline = true, Height = 80 };
        private readonly CheckBoxX m_Private = new CheckBoxX { Text = "Private (only for me)", AutoSize = true };
        /// <summary>
        /// The hidden tagged boxes record user edits of the field in their row and sit in column 0
        /// beside it; the name field has no such box.
        /// </summary>
        private readonly CheckBoxX m_MultiEditDescription = new CheckBoxX { Tag = "MultiEdit:Description", Visible = false, AutoSize = true };
        private readonly CheckBoxX m_MultiEditPrivate = new CheckBoxX { Tag = "MultiEdit:Private", Visible = false, AutoSize = true };
        private BaseItem m_Item;
        private bool m_Loading;

        public BaseProperties()
        {
            // Column 0 holds the multi-edit boxes and column 1 the labels. Column 2 takes the
            // remaining width and holds the editors; the Private box has no label and sits
            // directly in column 2.
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 3 };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            table.Controls.Add(new Label { Text = "Name:", AutoSize = true, Anchor = AnchorStyles.Left }, 1, 0);
            table.Controls.Add(m_Name, 2, 0);
            table.Controls.Add(m_MultiEditDescription, 0, 1);
            table.Controls.Add(new Label { Text = "Description:", AutoSize = true, Anchor = AnchorStyles.Left }, 1, 1);
            table.Controls.Add(m_Description, 2, 1);
            table.Controls.Add(m_MultiEditPrivate, 0, 2);
            table.Controls.Add(m_Private, 2, 2);
            Controls.Add(table);
            // Only user edits retitle the dialog, because the setter raises m_Loading while
            // loading a name, and nothing happens until SetTitleOperator is assigned.
            m_Name.TextChanged += (s, e) => { if (!m_Loading && SetTitleOperator != null) SetTitleOperator.SetTitle(m_Name.Text); };
            m_Description.TextChanged += (s, e) => { if (!m_Loading) m_MultiEditDescription.Checked = true; };
            m_Private.CheckedChanged += (s, e) =>
            {
                if (m_Loading)
                    return;
                // The box is marked as changed before the callback runs, and only for user clicks.
                m_MultiEditPrivate.Checked = true;
                if (SetPrivatePublic != null)
                    SetPrivatePublic(m_Private.Checked);
            };
        }

        public SetPrivatePublic SetPrivatePublic { get; set; }

        public ICustomPropertiesDialogSetTitle SetTitleOperator { get; set; }

        public object Properties
        {
            get
            {
                // Starts from a copy of the loaded item so that fields this page does not show
                // come back unchanged; with nothing loaded, a fresh BaseItem is used.
                BaseItem item = m_Item == null ? new BaseItem() : (BaseItem)m_Item.Clone();
                item.Text = m_Name.Text;
                item.Description = m_Description.Text;
                item.Private = m_Private.Checked;
                return item;
            }
            set
            {
                IBaseItem item = value as IBaseItem;
                // An IBaseItem that is not a BaseItem is converted by serializing it to XML under
                // its own type and reading that XML back as a BaseItem, so only members matching
                // BaseItem's XML carry over. A value that is not an IBaseItem clears m_Item and
                // shows empty fields.
                m_Item = item == null ? null : item as BaseItem ?? (BaseItem)SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), SerializerFunctions.GetXmlStringForObject(item.GetType(), item));
                // Raised so that the handlers wired in the constructor neither retitle the dialog
                // nor mark fields as changed during loading.
                m_Loading = true;
                m_Name.Text = item == null ? string.Empty : item.Text ?? string.Empty;
                m_Description.Text = item == null ? string.Empty : item.Description ?? string.Empty;
                m_Private.Checked = item != null && item.Private;
                m_Loading = false;
            }
        }

        public bool ReadOnly
        {
            set
            {
                m_Name.ReadOnly = value;
                m_Description.ReadOnly = value;
                // A check box has no read-only mode, so it is disabled instead.
                m_Private.Enabled = !value;
            }
        }
    }

    /// <summary>
    /// The roles page: a box per role the item can take; roles of one group exclude each other.
    /// Checking a role shows its pages in the dialog. Properties is the list of the checked role
    /// ids; while several items are edited it is an AssignedMultiEditRoles, whose three-state
    /// boxes add, remove or leave each role.
    /// </summary>
    public class BaseRoles : UserControl, IPropertiesControl, IPropertiesControlMultiEditMode
    {
        private readonly FlowLayoutPanel m_Panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoScroll = true };
        /// <summary>
        /// Checked by RoleChanged on any user change of a role box, in either mode.
        /// </summary>
        private readonly CheckBoxX m_MultiEditRoles = new CheckBoxX { Tag = "MultiEdit:Roles", Visible = false, Text = "Change the roles", AutoSize = true };
        /// <summary>
        /// Shown only in multi-edit mode; its state is returned as
        /// AssignedMultiEditRoles.RemoveProperties.
        /// </summary>
        private readonly CheckBoxX m_RemoveProperties = new CheckBoxX { Text = "Remove the properties of removed roles", AutoSize = true, Visible = false };
        private readonly List<CheckBoxX> m_Boxes = new List<CheckBoxX>();
        private IPropertiesDialogRoleAccessor m_RoleAccessor;
        private bool m_MultiEdit;
        private bool m_Loading;

        public BaseRoles()
        {
            Controls.Add(m_Panel);
        }

        public IPropertiesDialogRoleAccessor RoleAccessor
        {
            get { return m_RoleAccessor; }
            set
            {
                // Each new accessor rebuilds the boxes, so checked states from an earlier accessor
                // are lost until Properties is set again.
                m_RoleAccessor = value;
                LoadRoles();
            }
        }

        public bool MultiEdit
        {
            set
            {
                // Converts the existing boxes. In multi-edit each box becomes three-state and
                // starts indeterminate; switching back only removes the third state.
                m_MultiEdit = value;
                m_RemoveProperties.Visible = value;
                foreach (CheckBoxX box in m_Boxes)
                {
                    box.ThreeState = value;
                    if (value)
                        box.CheckState = CheckState.Indeterminate;
                }
            }
        }

        /// <summary>Lists the roles the dialog's item can take.</summary>
        public void LoadRoles()
        {
            // m_MultiEditRoles is re-added first and m_RemoveProperties last, so they stay at the
            // top and bottom of the top-down list.
            m_Panel.Controls.Clear();
            m_Boxes.Clear();
            m_Panel.Controls.Add(m_MultiEditRoles);
            if (m_RoleAccessor == null)
                return;
            foreach (Guid roleId in m_RoleAccessor.GetAllRoles())
            {
                // Role ids the registry does not resolve get no box.
                INodeRole role = NodeRolesAccessor.GetNodeRole(roleId);
                if (role == null)
                    continue;
                // The role is kept in Tag, and Properties and RoleChanged read its id and group
                // from there. New boxes follow the current mode.
                CheckBoxX box = new CheckBoxX { Text = role.Text, Tag = role, AutoSize = true, ThreeState = m_MultiEdit };
                if (m_MultiEdit)
                    box.CheckState = CheckState.Indeterminate;
                box.CheckStateChanged += RoleChanged;
                m_Boxes.Add(box);
                m_Panel.Controls.Add(box);
            }
            m_Panel.Controls.Add(m_RemoveProperties);
        }

        public object Properties
        {
            get
            {
                // Every box's state is recorded under its role id, including indeterminate ones.
                if (m_MultiEdit)
                {
                    AssignedMultiEditRoles roles = new AssignedMultiEditRoles { RemoveProperties = m_RemoveProperties.Checked };
                    foreach (CheckBoxX box in m_Boxes)
                        roles.MultiEditRoles[((INodeRole)box.Tag).NodeRoleId] = box.CheckState;
                    return roles;
                }
                // Outside multi-edit, the result lists the ids of the checked boxes in the order
                // the accessor listed the roles.
                List<Guid> ids = new List<Guid>();
                foreach (CheckBoxX box in m_Boxes)
                {
                    if (box.Checked)
                        ids.Add(((INodeRole)box.Tag).NodeRoleId);
                }
                return ids;
            }
            set
            {
                // Only a List<Guid> is applied; null or any other value leaves the boxes
                // untouched, and ids without a box are ignored.
                List<Guid> ids = value as List<Guid>;
                if (ids == null)
                    return;
                // Suppresses RoleChanged, so loading neither reports roles to the accessor nor
                // marks the roles as changed.
                m_Loading = true;
                foreach (CheckBoxX box in m_Boxes)
                    box.Checked = ids.Contains(((INodeRole)box.Tag).NodeRoleId);
                m_Loading = false;
            }
        }

        public bool ReadOnly
        {
            set
            {
                foreach (CheckBoxX box in m_Boxes)
                    box.Enabled = !value;
            }
        }

        private void RoleChanged(object sender, EventArgs e)
        {
            if (m_Loading)
                return;
            CheckBoxX changed = (CheckBoxX)sender;
            INodeRole role = (INodeRole)changed.Tag;
            // Any user change marks the roles as changed, in either mode.
            m_MultiEditRoles.Checked = true;
            // In multi-edit mode nothing is reported or excluded here; the choice is returned
            // later through Properties.
            if (m_MultiEdit)
                return;
            // Raised so that unchecking other boxes in the loop below does not re-enter this
            // handler for each of them.
            m_Loading = true;
            // For example, if roles A and B share group G and A is checked, checking B unchecks A
            // and tells the accessor A is off; after the loop it reports B as on. Roles with an
            // empty group id never exclude others, and unchecking a role excludes nothing.
            if (changed.Checked && role.NodeRoleGroupId != Guid.Empty)
            {
                foreach (CheckBoxX box in m_Boxes)
                {
                    INodeRole other = (INodeRole)box.Tag;
                    if (box != changed && box.Checked && other.NodeRoleGroupId == role.NodeRoleGroupId)
                    {
                        box.Checked = false;
                        m_RoleAccessor.SetNodeRole(other, false);
                    }
                }
            }
            // Lowered before the changed role is reported, so the handler reacts to the user's
            // next click.
            m_Loading = false;
            if (m_RoleAccessor != null)
                m_RoleAccessor.SetNodeRole(role, changed.Checked);
        }
    }
}
