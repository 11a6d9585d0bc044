using System;
using DevComponents.AdvTree;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>
    /// One entry of the navigation tree: folder, connection, credential, application, link or
    /// setting. Sequence (manual position) and Sort (children sorted by name) are read here and
    /// set on the concrete BaseItem.
    /// </summary>
    public interface IBaseItem
    {
        Guid ItemId { get; set; }
        Guid ParentItemId { get; set; }
        Guid NodeTypeId { get; set; }
        Guid ImageId { get; set; }
        Guid UserId { get; set; }
        string ExternalId { get; set; }
        string Text { get; set; }
        string Description { get; set; }
        bool Private { get; set; }
        bool Sort { get; }
        int Sequence { get; }

        /// <summary>The tree node currently showing this item, if any.</summary>
        Node GetAssignedNode();
        void SetAssignedNode(Node node);
    }
}
