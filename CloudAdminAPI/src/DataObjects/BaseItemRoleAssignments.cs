/*
 * Pairs one item id with the ids of the roles assigned to it, and can be cloned without the copy
 * sharing the list.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;

namespace CloudAdminAPI.DataObjects
{
    [Serializable]
    public class BaseItemRoleAssignments : IBaseItemRoleAssignments, ICloneable
    {
        public Guid ItemId { get; set; }
        public List<Guid> RoleIds { get; set; } = new List<Guid>();

        /// <summary>The copy has its own role list.</summary>
        public object Clone()
        {
            // A null RoleIds stays null in the copy instead of becoming an empty list.
            return new BaseItemRoleAssignments { ItemId = ItemId, RoleIds = RoleIds == null ? null : new List<Guid>(RoleIds) };
        }
    }
}
