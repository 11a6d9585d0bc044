using System;
using System.Collections.Generic;
using System.Drawing;
using CloudAdminAPI.DataObjects;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>
    /// A role an item can take (a protocol, a sync source, ...). It groups property pages in the
    /// properties dialog; roles of one group exclude each other.
    /// </summary>
    public interface INodeRole
    {
        Guid NodeRoleId { get; }
        Guid NodeRoleGroupId { get; }
        string Text { get; }
        Guid ImageId { get; }
        /// <summary>The role is left out where all roles are offered at once (quick connect, defaults).</summary>
        bool NotForQuickConnect { get; }
    }

    /// <summary>
    /// One property page of a role: the page's control, the type of the data it edits (stored as
    /// XML under RolePropertiesId) and the rules for showing it.
    /// </summary>
    public interface INodeRoleProperties : ICloneable
    {
        Guid RolePropertiesId { get; }
        Guid NodeRoleId { get; }
        /// <summary>The node types whose items show this page.</summary>
        List<Guid> NodeTypeIdList { get; }
        string Text { get; }
        /// <summary>The page; created on first use, one per instance (Clone gives a fresh one).</summary>
        IPropertiesControl PropertyControl { get; }
        Type PropertyDataType { get; }
        PropertiesAllowedUsageTypes AllowedUsageType { get; }
        /// <summary>PropertiesAllowedEnvironmentTypes flags.</summary>
        int AllowedEnvironmentTypes { get; }
        bool ShowAlways { get; }
        Guid ShowOnParentNodeRoleId { get; }
        Guid DoNotShowOnParentNodeRoleId { get; }
        bool DoNotShowOnRootNode { get; }
        int HelpTopicId { get; }
    }

    /// <summary>An image a plug-in brings for its roles and items.</summary>
    public interface IBaseImage
    {
        Icon Icon { get; }
        Guid ImageId { get; }
    }
}
