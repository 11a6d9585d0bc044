using System;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>
    /// One property set of an item as XML. UserId Guid.Empty holds the shared value, another id
    /// the personal value of that user.
    /// </summary>
    public interface IPropertiesItemData
    {
        Guid ItemId { get; set; }
        Guid PropertiesId { get; set; }
        Guid UserId { get; set; }
        string XmlData { get; set; }
    }
}
