using System;
using CloudAdminAPI.DataObjects;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>How an item uses a property set: its own, inherited, personal, deactivated, ...</summary>
    public interface IPropertiesItemUsage
    {
        Guid ItemId { get; set; }
        Guid PropertiesId { get; set; }
        Guid UserId { get; set; }
        PropertiesUsageTypes UsageType { get; set; }
    }
}
