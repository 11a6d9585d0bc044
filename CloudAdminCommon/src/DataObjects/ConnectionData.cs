using System;
using System.Collections.Generic;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;

namespace CloudAdminCommon.DataObjects
{
    /// <summary>
    /// Base of the program's own property data objects: two objects are equal when their stored
    /// XML is, and a multi-edit takes over the members named by the tags.
    /// </summary>
    [Serializable]
    public abstract class PropertiesDataObject : IMultiEditCustomizeProperties, ICloneable
    {
        public override bool Equals(object obj)
        {
            return obj != null && obj.GetType() == GetType() &&
                SerializerFunctions.GetXmlStringForObject(GetType(), this) == SerializerFunctions.GetXmlStringForObject(GetType(), obj);
        }

        public override int GetHashCode()
        {
            return GetType().GetHashCode();
        }

        public void CustomizeWithMultiEditTags(object customized, List<string> multiEditTags)
        {
            MultiEditHelper.CopyTaggedMembers(this, customized, multiEditTags);
        }

        public object Clone()
        {
            return SerializerFunctions.GetObjectFromXmlString(GetType(), SerializerFunctions.GetXmlStringForObject(GetType(), this));
        }
    }

    /// <summary>Where a connection goes: host, protocol and the free fields.</summary>
    [Serializable]
    public class ConnectionProperties : PropertiesDataObject
    {
        public string Destination { get; set; } = string.Empty;
        public ConnectionProtocols Protocol { get; set; }
        public string IpAddress { get; set; } = string.Empty;
        public string MACAddress { get; set; } = string.Empty;
        public int Port { get; set; }
        public string Url { get; set; } = string.Empty;
        public string Custom1 { get; set; } = string.Empty;
        public string Custom2 { get; set; } = string.Empty;
        public string Custom3 { get; set; } = string.Empty;
    }

    /// <summary>How a connection is shown: place, tab, size and tab colour (empty or "random": a random colour).</summary>
    [Serializable]
    public class DisplayProperties : PropertiesDataObject
    {
        public ConnectionPlace ConnectionPlace { get; set; } = ConnectionPlace.FullScreen;
        public bool ShowInTab { get; set; } = true;
        public bool AutoSize { get; set; } = true;
        public int ResolutionX { get; set; } = 1024;
        public int ResolutionY { get; set; } = 768;
        public string TabColor { get; set; } = string.Empty;
    }

    /// <summary>The credentials item a connection or application uses; SSO uses the logged-on Windows account instead.</summary>
    [Serializable]
    public class AssignedCredentialsProperties : PropertiesDataObject
    {
        public Guid CredentialsId { get; set; }
        public bool SSO { get; set; }

        /// <summary>The connection's own values are not needed to take over the tagged members.</summary>
        public void CustomizeWithMultiEditTags(object customized, List<string> multiEditTags, ConnectionParameter connection)
        {
            CustomizeWithMultiEditTags(customized, multiEditTags);
        }
    }

    /// <summary>A credentials item: the password is protected with vSecureIT2.</summary>
    [Serializable]
    public class CredentialsProperties : PropertiesDataObject
    {
        public string Username { get; set; } = string.Empty;
        public string Domain { get; set; } = string.Empty;
        public byte[] Password { get; set; }
        public bool AlwaysPromptForPassword { get; set; }
        /// <summary>The account is local to the target computer (its name is the domain).</summary>
        public bool UseLocalComputer { get; set; }
    }

    /// <summary>An external application: program, arguments (with the ExtAppManager placeholders) and folder.</summary>
    [Serializable]
    public class ExtAppProperties : PropertiesDataObject
    {
        public string Filename { get; set; } = string.Empty;
        public string Arguments { get; set; } = string.Empty;
        public string WorkingDirectory { get; set; } = string.Empty;
    }

    /// <summary>The protocol preset of a folder: None, or ConnectionProtocols value + 1.</summary>
    public enum FolderConnectionProtocols
    {
        None = 0,
        RDP,
        ICA,
        VNC,
        SSH,
        Telnet,
        HTTP
    }

    /// <summary>Protocol preset for new connections in a folder.</summary>
    [Serializable]
    public class FolderConnectionProperties : PropertiesDataObject
    {
        public FolderConnectionProtocols Protocol { get; set; }
    }

    /// <summary>The data of a credentials item as a connection uses it.</summary>
    public class CredentialsParameter
    {
        public IBaseItem BaseItem { get; set; }
        public CredentialsProperties CredentialsProperties { get; set; }
    }

    /// <summary>
    /// Everything a connection tab needs: the item, its property objects (Properties holds every
    /// property set of the item as an object) and where to show it.
    /// </summary>
    public class ConnectionParameter
    {
        public ConnectionParameter()
        {
            BaseItem = new BaseItem();
            Properties = new List<object>();
            MonitorId = -1;
        }

        /// <summary>Reads the item (or a new one with this id) and its effective properties.</summary>
        public ConnectionParameter(Guid itemId) : this()
        {
            IBaseItem item = CloudAdminCommon.Access.DataAccessor.BaseItemGet(itemId);
            BaseItem = item == null ? new BaseItem { ItemId = itemId, NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection } : (IBaseItem)((BaseItem)item).Clone();
            Properties = CloudAdminCommon.Access.DataAccessor.PropertiesItemGet(itemId, CloudAdminAPI.BaseIds.NodeTypeIds.Connection);
            ConnectionProperties = (ConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(Properties, typeof(ConnectionProperties));
            DisplayProperties = (DisplayProperties)PropertiesHelper.GetPropertyObjectFromList(Properties, typeof(DisplayProperties));
            ConnectionCredentialsProperties = (AssignedCredentialsProperties)PropertiesHelper.GetPropertyObjectFromList_OnlyExisting(Properties, typeof(AssignedCredentialsProperties));
            Protocol = ConnectionProperties.Protocol;
            ConnPlace = DisplayProperties.ConnectionPlace;
            Port = ConnectionProperties.Port;
        }

        public IBaseItem BaseItem { get; set; }
        public List<object> Properties { get; set; }
        public ConnectionProperties ConnectionProperties { get; set; }
        public DisplayProperties DisplayProperties { get; set; }
        public AssignedCredentialsProperties ConnectionCredentialsProperties { get; set; }
        public CredentialsParameter CredentialsParameter { get; set; }

        public ConnectionProtocols Protocol { get; set; }
        public ConnectionPlace ConnPlace { get; set; }
        /// <summary>The tab (dock window) id; set when a tab is restored.</summary>
        public Guid TabId { get; set; }
        /// <summary>Screen index; -1 none, -2 span all screens.</summary>
        public int MonitorId { get; set; }
        public bool UseCustomPosition { get; set; }
        public int PositionX { get; set; }
        public int PositionY { get; set; }
        public bool UseCustomSize { get; set; }
        public bool DoNotSetLocation { get; set; }
        public int Port { get; set; }
        public bool QuickConnect { get; set; }
        public int QuickConnectPort { get; set; }
        public bool DoNotUseSSO { get; set; }
        public bool ConnectUsingHtml { get; set; }
        /// <summary>Extra settings by name ("NewWindowOnly", "ParentConnId", "IgnoreJavaScriptErrors").</summary>
        public Dictionary<string, object> SpecialParameters { get; set; }
    }

    /// <summary>How ConnectionManager.Connect(id, options, ...) changes the item's stored settings.</summary>
    public class ConnectionOptions
    {
        public bool SetCreds { get; set; }
        public Guid CredentialsId { get; set; }
        public bool SetMonitor { get; set; }
        public int Monitor { get; set; }
        public bool SetPlace { get; set; }
        public ConnectionPlace Place { get; set; }
        public bool SetProtocol { get; set; }
        public ConnectionProtocols Protocol { get; set; }
        public Guid TabId { get; set; }
        public bool DoNotSetLocation { get; set; }
        /// <summary>Create the tab now, connect in StartDelayedConnections.</summary>
        public bool DelayConnect { get; set; }
        /// <summary>Also start the application ExtAppId.</summary>
        public bool StartPseudoConnApp { get; set; }
        public Guid ExtAppId { get; set; }
    }

    /// <summary>An external application as it is started.</summary>
    public class ExtAppParameter
    {
        public IBaseItem BaseItem { get; set; }
        public ExtAppProperties ExtAppProperties { get; set; }
        public CredentialsParameter CredentialsParameter { get; set; }
        /// <summary>The arguments with the placeholders replaced.</summary>
        public string Arguments { get; set; }
    }
}
