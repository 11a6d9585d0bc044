using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;

namespace CloudAdminAPI.DataObjects
{
    /// <summary>
    /// The usage kinds of a property set. Public is the import options' name for Default (shared
    /// values), Local the older name for Personal.
    /// </summary>
    public enum PropertiesUsageTypes
    {
        Default = 0,
        Public = Default,
        Inherited = 1,
        Personal = 2,
        Local = Personal,
        CurrentProperties = 3,
        InheritedOverrided = 4,
        InheritedCredential = 5,
        Deactivated = 6,
        NotUsed = 7
    }

    /// <summary>Stored usage of a property set; equal when all four values are equal.</summary>
    [Serializable]
    public class PropertiesItemUsage : IPropertiesItemUsage, ICloneable
    {
        public Guid ItemId { get; set; }
        public Guid PropertiesId { get; set; }
        public Guid UserId { get; set; }
        public PropertiesUsageTypes UsageType { get; set; }

        public object Clone()
        {
            return MemberwiseClone();
        }

        public static List<IPropertiesItemUsage> Clone(List<IPropertiesItemUsage> list)
        {
            if (list == null)
                return null;
            List<IPropertiesItemUsage> copy = new List<IPropertiesItemUsage>();
            foreach (IPropertiesItemUsage item in list)
                copy.Add(new PropertiesItemUsage { ItemId = item.ItemId, PropertiesId = item.PropertiesId, UserId = item.UserId, UsageType = item.UsageType });
            return copy;
        }

        public override bool Equals(object obj)
        {
            IPropertiesItemUsage other = obj as IPropertiesItemUsage;
            return other != null && ItemId == other.ItemId && PropertiesId == other.PropertiesId && UserId == other.UserId && UsageType == other.UsageType;
        }

        public override int GetHashCode()
        {
            return ItemId.GetHashCode() ^ PropertiesId.GetHashCode() ^ UserId.GetHashCode();
        }
    }
}
