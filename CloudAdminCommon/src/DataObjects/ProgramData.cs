using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;

namespace CloudAdminCommon.DataObjects
{
    /// <summary>One row of the find window (texts are never null).</summary>
    public class FindItem
    {
        private string m_DisplayName = string.Empty, m_Description = string.Empty, m_DisplayPath = string.Empty, m_TypeText = string.Empty;
        private string m_Destination = string.Empty, m_IpAddress = string.Empty, m_Username = string.Empty;
        private string m_Custom1 = string.Empty, m_Custom2 = string.Empty, m_Custom3 = string.Empty;

        public IBaseItem BaseItem { get; set; }
        public Guid Id { get; set; }
        public Guid NodeType { get; set; }
        public Image TypeImage { get; set; }
        public string DisplayName { get { return m_DisplayName; } set { m_DisplayName = value ?? string.Empty; } }
        public string Description { get { return m_Description; } set { m_Description = value ?? string.Empty; } }
        public string DisplayPath { get { return m_DisplayPath; } set { m_DisplayPath = value ?? string.Empty; } }
        public string TypeText { get { return m_TypeText; } set { m_TypeText = value ?? string.Empty; } }
        public string Destination { get { return m_Destination; } set { m_Destination = value ?? string.Empty; } }
        public string IpAddress { get { return m_IpAddress; } set { m_IpAddress = value ?? string.Empty; } }
        public string Username { get { return m_Username; } set { m_Username = value ?? string.Empty; } }
        public string Custom1 { get { return m_Custom1; } set { m_Custom1 = value ?? string.Empty; } }
        public string Custom2 { get { return m_Custom2; } set { m_Custom2 = value ?? string.Empty; } }
        public string Custom3 { get { return m_Custom3; } set { m_Custom3 = value ?? string.Empty; } }
    }

    public enum ViewRowType
    {
        IncludeFolder,
        ExcludeFolder
    }

    /// <summary>One folder of a view, shown or hidden in the navigation tree.</summary>
    [Serializable]
    public class ViewRowData
    {
        public Guid Id { get; set; }
        public ViewRowType RowType { get; set; }
    }

    /// <summary>A view of the navigation tree: the folders it includes or excludes (stored as XML).</summary>
    [Serializable]
    public class ViewProperties
    {
        public List<ViewRowData> ViewRows { get; set; } = new List<ViewRowData>();

        public bool ContainsIncludeFolder
        {
            get { return ViewRows != null && ViewRows.Exists(cp => cp.RowType == ViewRowType.IncludeFolder); }
        }

        public bool ContainsExcludeFolder
        {
            get { return ViewRows != null && ViewRows.Exists(cp => cp.RowType == ViewRowType.ExcludeFolder); }
        }
    }

    /// <summary>
    /// A quick connect history entry; CustomPassword is the Base64 text of the protected password.
    /// Two entries are the same when host and protocol are; the list shows the host.
    /// </summary>
    [Serializable]
    public class QuickConnectItem
    {
        public string DisplayText { get; set; } = string.Empty;
        public ConnectionProtocols Protocol { get; set; }
        public Guid CredentialsId { get; set; }
        public string CustomUsername { get; set; } = string.Empty;
        public string CustomPassword { get; set; } = string.Empty;
        public ConnectionPlace ConnectionPlace { get; set; }

        public override bool Equals(object obj)
        {
            QuickConnectItem other = obj as QuickConnectItem;
            return other != null && Protocol == other.Protocol && string.Equals(DisplayText, other.DisplayText, StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return (DisplayText ?? string.Empty).ToLowerInvariant().GetHashCode() ^ (int)Protocol;
        }

        public override string ToString()
        {
            return DisplayText;
        }
    }

    /// <summary>The argument of the background deletion of items.</summary>
    public class DeleteItemsData
    {
        public DeleteItemsData(List<Guid> ids, CultureInfo currentCulture, BackgroundWorker bgw)
        {
            Ids = ids;
            CurrentCulture = currentCulture;
            Bgw = bgw;
        }

        public List<Guid> Ids { get; private set; }
        public CultureInfo CurrentCulture { get; private set; }
        public BackgroundWorker Bgw { get; private set; }
    }

    /// <summary>The checks the data optimizer runs.</summary>
    public class DataOptimizerOptions
    {
        public bool DeleteRecursion { get; set; }
        public bool NoParentItem { get; set; }
        public bool PropsWithoutItem { get; set; }
        public bool SamePropsParentAndChild { get; set; }
        public bool SamePropsUseInheritParent { get; set; }
        public bool InvalidFavorites { get; set; }
    }

    /// <summary>Serializable so instances can be copied through the Windows clipboard.</summary>
    [Serializable]
    public class NodesCopyData
    {
        public List<Guid> NodeIds;
        public bool Copy;
        public Guid CopyNodeTypeId;
    }

    /// <summary>A property set before and after an edit (either may be null: added or removed).</summary>
    public class PropertiesChange
    {
        public IPropertiesItemData newProperties;
        public IPropertiesItemData oldProperties;
    }

    /// <summary>
    /// The roles page's data while several items are edited: per role Checked adds it, Unchecked
    /// removes it (with its properties when RemoveProperties), Indeterminate leaves it.
    /// </summary>
    [Serializable]
    public class AssignedMultiEditRoles
    {
        public CommonHelper.Helper.SerializableDictionary<Guid, CheckState> MultiEditRoles { get; set; } = new CommonHelper.Helper.SerializableDictionary<Guid, CheckState>();
        public bool RemoveProperties { get; set; }
    }

    /// <summary>The XML in force for an item and the item it comes from (the item itself or the ancestor it inherits from).</summary>
    public class ActiveDataForItemProperties
    {
        public string XmlData { get; set; }
        public IBaseItem BaseItem { get; set; }
    }
}
