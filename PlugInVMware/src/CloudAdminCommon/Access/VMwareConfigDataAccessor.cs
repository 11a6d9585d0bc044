/*
 * Reads and writes the VMware settings as one XML property record on the settings item. The getter
 * deserializes the stored XML, and the setter serializes the given object and stores it with the
 * current user's id.
 */
using PlugInVMware;
using PlugInVMware.DataObjects;
namespace CloudAdminCommon.Access
{
	public class VMwareConfigDataAccessor
	{
		public static VMwareSettings VMwareSettings
		{
			get
			{
				var value =
					(VMwareSettings)CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(typeof(VMwareSettings),
						DataAccessor.PropertiesGet(ConfigDataAccessor.SettingsId,
						CloudAdminAPI.BaseIds.NodeTypeIds.Settings,
						CloudAdminAPI.BaseIds.NodeRolePropertyIds.UserSettings_VMware));
				// Falls back to a new default instance when deserialization yields null, so
				// callers never receive null.
				return value == null ? new VMwareSettings() : value;
			}
			set
			{
				var pData =
					new CloudAdminAPI.DataObjects.PropertiesItemData()
					{
						// Important: not set ItemTypeId, SortOrder (both not used in this example)
						ItemId = ConfigDataAccessor.SettingsId,
						PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.UserSettings_VMware,
						UserId = DataAccessor.UserId,
						XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(VMwareSettings), value)
					};
				// The whole settings object is serialized here, so changing one field means
				// getting, modifying and setting the complete object.
				DataAccessor.PropertiesSet(pData);
			}
		}
	}
}
