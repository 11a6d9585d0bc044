/*
 * Loads and stores the HTTP plug-in settings as XML under the shared settings node, through the
 * CloudAdminCommon data accessor.
 */
using CloudAdminAPI;
using CloudAdminAPI.DataObjects;
using CommonHelper.Helper;
using PlugInHttp.DataObjects;

namespace PlugInHttp.Helper
{
    public class HttpConfigDataAccessor
    {
        public static HttpSettings HttpSettings
        {
            get
            {
                // Each read fetches the stored XML and deserializes it again.
                var retVal = (HttpSettings)SerializerFunctions.GetObjectFromXmlString(typeof(HttpSettings), CloudAdminCommon.Access.DataAccessor.PropertiesGet(CloudAdminCommon.Access.ConfigDataAccessor.SettingsId, BaseIds.NodeTypeIds.Settings, BaseIds.NodeRolePropertyIds.UserSettings_Http));
                // When nothing is stored, a default HttpSettings is returned, so this getter never
                // yields null. Changes to a returned object are kept only when it is assigned back
                // through the setter.
                return retVal ?? new HttpSettings();
            }
            set
            {
                // The XML is stored under the current user's id.
                var data = new PropertiesItemData
                {
                    ItemId = CloudAdminCommon.Access.ConfigDataAccessor.SettingsId,
                    PropertiesId = BaseIds.NodeRolePropertyIds.UserSettings_Http,
                    UserId = CloudAdminCommon.Access.DataAccessor.UserId,
                    XmlData = SerializerFunctions.GetXmlStringForObject(typeof(HttpSettings), value),
                };

                CloudAdminCommon.Access.DataAccessor.PropertiesSet(data);
            }
        }
    }
}
