using System;
using System.Collections.Generic;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>The main window as the data and plug-in code sees it (DesktopAccessor.DesktopInterface).</summary>
    public interface IDesktop
    {
        /// <summary>Ids of the security groups the logged-on user belongs to.</summary>
        List<Guid> GetAssignedGroupsForCurrentUser();

        /// <summary>The navigation tree; SelectedNodeId is the id of its selected node.</summary>
        AdvTree NavigationTree { get; }
        Guid SelectedNodeId { get; set; }
        SuperTooltip SuperTooltip { get; }

        /// <summary>Turns the Del key of the main menu on or off while another control owns it.</summary>
        void SetDelShortcut(bool on);
        void SwitchOfflineMode(bool offline);
        void RefreshTree();
        /// <summary>Rebuilds the child nodes of the item's node.</summary>
        void RefreshNodeChilds(IBaseItem baseItem);
        void OpenPropertiesDialog(IBaseItem baseItem);
        /// <summary>The layouts of the tool windows and tabs, and of the bars, as the window saves them when it closes.</summary>
        string GetDockingLayout();
        string GetDotNetBarLayout();
    }
}
