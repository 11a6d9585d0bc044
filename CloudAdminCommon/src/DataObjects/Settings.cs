using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Config;

namespace CloudAdminCommon.DataObjects
{
    /// <summary>Where a connection's toolbar stands. None is Off.</summary>
    public enum ToolbarPosition
    {
        Off = 0,
        None = Off,
        Tab = 1,
        Window = 2
    }

    /// <summary>Whether the navigation tree shows tooltips for connections.</summary>
    public enum ConnectionTooltipTypes
    {
        Standard = 0,
        Disabled = 1
    }

    /// <summary>Which tree the root items are asked for.</summary>
    public enum NavigatorContext
    {
        Navigator = 0,
        LayoutView = 1
    }

    /// <summary>The last search of the find window.</summary>
    public class FindSettings
    {
        public int Attribute { get; set; }
        public string FindText { get; set; } = string.Empty;
        public int InType { get; set; }
    }

    /// <summary>The program's own state kept in the environment for each user: layouts, tree state, protection check values.</summary>
    public class InternalSettings
    {
        public string DockingLayout { get; set; } = string.Empty;
        public string DotNetBarLayout { get; set; } = string.Empty;
        public string DotNetBarDefinition { get; set; } = string.Empty;
        public Guid LastSelectedNode { get; set; }
        public Guid LastSelectedLayoutViewNode { get; set; }
        public List<Guid> ExpandedNodes { get; set; } = new List<Guid>();
        public List<Guid> ExpandedLayoutViewNodes { get; set; } = new List<Guid>();
        /// <summary>The connections open at the end of the last session.</summary>
        public List<ConnStateParams> RestoreConnections { get; set; } = new List<ConnStateParams>();
        public bool CheckForPropertiesUsage { get; set; }
        /// <summary>The columns of a connections CSV export, in order; empty: all columns.</summary>
        public List<string> CsvColumns { get; set; } = new List<string>();
        /// <summary>The internal user's name sealed with the user's password (Base64), checked at login.</summary>
        public string UPConfig { get; set; } = string.Empty;
        public EnvironmentProtectionTypes ProtectionType { get; set; }
        /// <summary>A check text sealed with the environment or user password (Base64), checked at login.</summary>
        public string ProtectionInfo { get; set; } = string.Empty;
        public bool ReconnectAutomaticEnabled { get; set; }
        /// <summary>Minutes between reconnect attempts while offline.</summary>
        public int ReconnectAutomaticTime { get; set; } = 5;
        public bool ShowSecurityGroupsFilter { get; set; }
        public bool ShowComputerLogFilter { get; set; }
        public bool SaveComputerLogFilter { get; set; }
        public List<string> ComputerLogFilterData { get; set; } = new List<string>();
        public FindSettings FindSettings { get; set; } = new FindSettings();
        public bool QuickConnectCloseAfterConnect { get; set; }
        public List<QuickConnectItem> QuickConnectItems { get; set; } = new List<QuickConnectItem>();
        public Guid ActiveWorkingProfile { get; set; }
    }

    /// <summary>Settings of the environment as a whole.</summary>
    public class EnvironmentSettings
    {
        public EnvironmentProtectionTypes ProtectionMode { get; set; }
    }

    /// <summary>General program behaviour.</summary>
    public class ApplicationSettings
    {
        public CloudAdminCommon.Access.SysTrayIconNotificationTypes SysTrayIconNotification { get; set; } = CloudAdminCommon.Access.SysTrayIconNotificationTypes.OnlyMinimize;
        public bool SaveTreeView { get; set; } = true;
        public bool SaveLastSelectedNode { get; set; } = true;
        public bool SaveOfflineDataOnExit { get; set; }
        public bool SaveLayoutAndConnectionsImmediately { get; set; }
        public bool ShowActiveTabInWindowTitle { get; set; }
        public bool ExtendedShortcuts { get; set; }
        public bool SaveFindItems { get; set; } = true;
        public bool SaveQuickConnectHistory { get; set; } = true;
    }

    /// <summary>How connections open, close and are restored.</summary>
    public class ConnectionSettings
    {
        /// <summary>What happens when a connection fails.</summary>
        public enum RetryConnectFailedTypes
        {
            Button = 0,
            ErrorMessageWithRetry = 1,
            AutomaticReconnect = 2
        }

        public bool AutoDisconnectWhenProgramEnds { get; set; }
        public bool ClickOnTabSelectItemInTreeView { get; set; }
        public ConnectionTooltipTypes ConnectionTooltip { get; set; }
        public bool DeactivateDocking { get; set; }
        public bool DoNotShowConnectedIconInTreeView { get; set; }
        public bool RestoreSessionsOnStart { get; set; }
        public bool RestoreSessionsWithoutPrompt { get; set; }
        public bool SelectConnectedTabWhenSelectTreeView { get; set; }
        public bool ShowRestoreConnectionList { get; set; }
        public bool ShowLocalTaskbarFullscreen { get; set; }
        public bool PinConnectionBarInFullscreen { get; set; }
        /// <summary>Milliseconds between thumbnail refreshes; 0: none.</summary>
        public int ThumbnailRefreshInterval { get; set; }
        public RetryConnectFailedTypes RetryConnectFails { get; set; }
        /// <summary>Disconnect codes that start a retry, separated by ';', ',' or ' '.</summary>
        public string RetryReturnCodes { get; set; } = string.Empty;
        /// <summary>Seconds before a retry.</summary>
        public int RetryWaitTime { get; set; } = 5;
        public int RetryMaxAttempts { get; set; } = 3;
        public bool ReconnectUseSameWindow { get; set; } = true;
    }

    /// <summary>The look of the main window and the connection tabs.</summary>
    public class LayoutSettings
    {
        public bool HideStatusBar { get; set; }
        public string NavigationFontName { get; set; } = "Microsoft Sans Serif";
        public float NavigationFontSize { get; set; } = 8.25f;
        public FontStyle NavigationFontStyle { get; set; } = FontStyle.Regular;
        public bool UseAntiAliasNavigationTree { get; set; } = true;
        public bool ShowStatusMessagesInWindow { get; set; }
        public ToolbarPosition ToolbarPositionTab { get; set; } = ToolbarPosition.Tab;
        public ToolbarPosition ToolbarPositionWindow { get; set; } = ToolbarPosition.Window;
        public bool ShowColoredTab { get; set; }
    }

    /// <summary>The live search of the trees.</summary>
    public class QuickSearchSettings
    {
        /// <summary>Milliseconds of typing pause before the search runs.</summary>
        public int SearchBufferExpireTimeout { get; set; } = 500;
        public bool HideLiveSearch { get; set; }
        public bool ExtendNavigationSearch { get; set; }
        public bool UseRegEx { get; set; }
        /// <summary>Folders the navigation search is limited to; empty: all.</summary>
        public List<Guid> SearchFolders { get; set; } = new List<Guid>();
        public bool ShowCollapseButtons { get; set; } = true;
        public bool ShowRemoveButton { get; set; } = true;
    }

    /// <summary>Whether security groups restrict what users may do.</summary>
    public class PermissionsSettings
    {
        public bool ActivatePermissions { get; set; }
    }

    /// <summary>Which logs are kept.</summary>
    public class LogSettings
    {
        public bool ActivateSecurityLog { get; set; }
    }

    /// <summary>Screenshots and video recordings of connections.</summary>
    public class MediaSettings
    {
        public bool CopyScreenshotToClipboard { get; set; }
        public bool DefaultLocationScreenshot { get; set; } = true;
        public string CustomLocationScreenshot { get; set; } = string.Empty;
        public bool ShowConfirmationDialog { get; set; } = true;
        public bool DefaultLocationVideos { get; set; } = true;
        public string CustomLocationVideos { get; set; } = string.Empty;
        /// <summary>Index of the video codec (0-6).</summary>
        public int Codec { get; set; }
        public int FramesPerSecond { get; set; } = 10;
        public int Quality { get; set; } = 70;
    }

    /// <summary>The custom icons items can use.</summary>
    public class IconSettings
    {
        public List<IconParams> Icons { get; set; } = new List<IconParams>();
    }

    /// <summary>A custom icon: the bytes of an .ico file under an image id.</summary>
    public class IconParams
    {
        public Guid Id { get; set; }
        public byte[] IconData { get; set; }

        public Image GetImage16()
        {
            return GetIcon16().ToBitmap();
        }

        public Icon GetIcon16()
        {
            return new Icon(new MemoryStream(IconData), 16, 16);
        }

        public Icon GetIcon32()
        {
            return new Icon(new MemoryStream(IconData), 32, 32);
        }
    }

    /// <summary>Labels of the three custom fields of connections.</summary>
    public class ConnectionCustomFieldsSettings
    {
        public string Custom1Text { get; set; } = string.Empty;
        public string Custom2Text { get; set; } = string.Empty;
        public string Custom3Text { get; set; } = string.Empty;
        /// <summary>The ESX sync fills the custom fields.</summary>
        public bool UseForESXSync { get; set; }
    }

    /// <summary>A named set of property values applied to items in one step; sorted by name.</summary>
    public class WorkingProfileSettings : IComparable
    {
        public Guid Id { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public List<WorkingProfileDetails> Details { get; set; } = new List<WorkingProfileDetails>();

        public int CompareTo(object obj)
        {
            WorkingProfileSettings other = obj as WorkingProfileSettings;
            return other == null ? 1 : string.Compare(Name, other.Name, StringComparison.CurrentCultureIgnoreCase);
        }

        /// <summary>Profiles are the same when their ids are.</summary>
        public override bool Equals(object obj)
        {
            WorkingProfileSettings other = obj as WorkingProfileSettings;
            return other != null && other.Id == Id;
        }

        public override int GetHashCode()
        {
            return Id.GetHashCode();
        }
    }

    /// <summary>The values of one property set in a working profile, limited to the tagged fields.</summary>
    public class WorkingProfileDetails
    {
        public Guid NodeRolePropertyId { get; set; }
        public List<string> PropertyTags { get; set; } = new List<string>();
        public string PropertiesXml { get; set; } = string.Empty;
    }
}
