using System;
using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>The main window as the data and plug-in code sees it (DesktopAccessor.DesktopInterface).</summary>
    public interface IDesktop
    {
        /// <summary>Ids of the security groups the logged-on user belongs to.</summary>
        List<Guid> GetAssignedGroupsForCurrentUser();
    }
}
