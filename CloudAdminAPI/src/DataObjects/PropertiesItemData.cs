/*
 * Holds one property set's XML for an item and a user, with value equality over all four fields
 * and copy helpers for one record or a whole list.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;

namespace CloudAdminAPI.DataObjects
{
    /// <summary>Stored property set of an item; equal when all four values are equal.</summary>
    [Serializable]
    public class PropertiesItemData : IPropertiesItemData, ICloneable
    {
        public Guid ItemId { get; set; }
        public Guid PropertiesId { get; set; }
        public Guid UserId { get; set; }
        public string XmlData { get; set; }

        public object Clone()
        {
            // Shallow copy; the fields are three Guids and an immutable string, so nothing
            // changeable is shared.
            return MemberwiseClone();
        }

        /// <summary>
        /// A null list gives null. Every entry, whatever IPropertiesItemData class it is, is
        /// rebuilt as a new PropertiesItemData, so editing the copy leaves the originals alone.
        /// </summary>
        public static List<IPropertiesItemData> Clone(List<IPropertiesItemData> list)
        {
            if (list == null)
                return null;
            List<IPropertiesItemData> copy = new List<IPropertiesItemData>();
            foreach (IPropertiesItemData item in list)
                copy.Add(new PropertiesItemData { ItemId = item.ItemId, PropertiesId = item.PropertiesId, UserId = item.UserId, XmlData = item.XmlData });
            return copy;
        }

        public override bool Equals(object obj)
        {
            IPropertiesItemData other = obj as IPropertiesItemData;
            // Any IPropertiesItemData can equal this record; XmlData is compared with ordinal
            // string ==.
            return other != null && ItemId == other.ItemId && PropertiesId == other.PropertiesId && UserId == other.UserId && XmlData == other.XmlData;
        }

        public override int GetHashCode()
        {
            // XmlData is left out of the hash, so records differing only in their XML share a hash
            // code yet are unequal, which still agrees with Equals.
            return ItemId.GetHashCode() ^ PropertiesId.GetHashCode() ^ UserId.GetHashCode();
        }
    }
}
