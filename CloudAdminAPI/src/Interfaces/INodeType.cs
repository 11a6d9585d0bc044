using System;
using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>A kind of tree item (folder, connection, credential, ...) and the kinds it may hold.</summary>
    public interface INodeType
    {
        Guid NodeTypeId { get; }
        string Text { get; }
        Guid ImageId { get; }
        /// <summary>The node types that may be created below an item of this type.</summary>
        List<INodeRelation> Childs { get; }
    }

    /// <summary>One allowed child type; ReadOnlyNew means it may stand below but is not offered in the New menu.</summary>
    public interface INodeRelation
    {
        Guid NodeTypeId { get; }
        bool ReadOnlyNew { get; }
    }
}
