/*
 * Turns lists typed by API interfaces into new lists of the matching concrete data-object classes,
 * one static method per item kind, with no shared state. Each method copies the items in order
 * through an explicit cast. Every element must really be an instance of the concrete class (or
 * derive from it), or the cast throws InvalidCastException.
 */
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using System.Collections.Generic;
using System.Windows.Forms;

namespace CloudAdminDataAccess
{
    public class ExportHelper
    {
        /// <summary>
        /// A null items list makes the foreach throw, while a null element casts to null and is
        /// kept in the result.
        /// </summary>
        public static List<PropertiesItemUsage> ConvertIPropertiesItemUsageList(List<IPropertiesItemUsage> items)
        {
            List<PropertiesItemUsage> result = new List<PropertiesItemUsage>();
            foreach (var item in items)
            {
                result.Add((PropertiesItemUsage)item);
            }
            return result;

        }

        public static List<PropertiesItemData> ConvertIPropertiesItemDataList(List<IPropertiesItemData> items)
        {
            List<PropertiesItemData> result = new List<PropertiesItemData>();
            foreach (var item in items)
            {
                result.Add((PropertiesItemData)item);
            }
            return result;

        }

        public static List<CloudAdminAPI.DataObjects.BaseItemRoleAssignments> ConvertIBaseItemRoleAssignmentsList(List<IBaseItemRoleAssignments> items)
        {
            List<CloudAdminAPI.DataObjects.BaseItemRoleAssignments> result = new List<CloudAdminAPI.DataObjects.BaseItemRoleAssignments>();
            // Unlike the other converters, a null input here gives an empty list instead of an
            // exception.
            if (items != null)
            {
                foreach (var item in items)
                {
                    result.Add((CloudAdminAPI.DataObjects.BaseItemRoleAssignments)item);
                }
            }
            return result;

        }

        /// <summary>
        /// Elements of a class derived from BaseItem pass the cast and keep their runtime type in
        /// the result.
        /// </summary>
        public static List<CloudAdminAPI.DataObjects.BaseItem> ConvertIBaseItemList(List<IBaseItem> items)
        {
            List<CloudAdminAPI.DataObjects.BaseItem> result = new List<CloudAdminAPI.DataObjects.BaseItem>();
            foreach (var item in items)
            {
                result.Add((CloudAdminAPI.DataObjects.BaseItem)item);
            }
            return result;

        }


    }


}
