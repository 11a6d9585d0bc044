using System;
using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>The node roles (protocols, sync sources, ...) assigned to one item.</summary>
    public interface IBaseItemRoleAssignments
    {
        Guid ItemId { get; set; }
        List<Guid> RoleIds { get; set; }
    }
}
