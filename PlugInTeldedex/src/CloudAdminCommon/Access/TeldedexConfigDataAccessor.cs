/*
 * Reads and writes one settings object, stored as an XML string in a properties store under a
 * fixed settings item id and property id. The static property deserializes the stored XML on every
 * get and serializes the value on every set. An instance returned by the getter is detached from
 * the store, so changes made to it are kept only once the object is assigned back to the property.
 */
using System;
using CloudAdminAPI;
using CloudAdminAPI.DataObjects;
using CommonHelper;
using PlugInTeldedex.DataObjects;

namespace CloudAdminCommon.Access
{
    public class TeldedexConfigDataAccessor
    {
        /// <summary>
        /// The getter never returns null: if the stored XML is absent or does not deserialize, the
        /// caller gets a new TeldedexSettings with default values.
        /// </summary>
        public static TeldedexSettings TeldedexSettings
        {
            get
            {
                TeldedexSettings teldedexSettings = (TeldedexSettings) CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(typeof(TeldedexSettings), DataAccessor.PropertiesGet(ConfigDataAccessor.SettingsId, CloudAdminAPI.BaseIds.NodeTypeIds.Settings, BaseIds.NodeRolePropertyIds.EnvironmentSettings_Teldedex));
                if (teldedexSettings == null)
                    return new TeldedexSettings();
                return teldedexSettings;
            }
            set
            {
                // Each set serializes the whole object, so there is no way to update one field
                // alone: a caller reads the object, changes it and assigns it back.
                DataAccessor.PropertiesSet(new PropertiesItemData()
                {
                    ItemId = ConfigDataAccessor.SettingsId,
                    PropertiesId = BaseIds.NodeRolePropertyIds.EnvironmentSettings_Teldedex,
                    UserId = Guid.Empty,
                    XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(TeldedexSettings), value)
                });
            }
        }
    }
}
