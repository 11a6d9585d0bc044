/*
 * Looks up a stored credential by account: each credential properties record is deserialized and
 * its base item loaded until one matches.
 */
using System;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;

namespace CloudAdminCommon.Helper
{
    public static partial class CredSyncHelper
    {
        /// <summary>The first credentials item with the user name and domain (case ignored); Guid.Empty when there is none.</summary>
        public static Guid SearchUserObject(string username, string domain)
        {
            foreach (IPropertiesItemData data in DataAccessor.PropertiesGetAllByType(NodeRolePropertyIds.CredentialProperties))
            {
                CredentialsProperties props = (CredentialsProperties)SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties), data.XmlData);
                IBaseItem item = DataAccessor.BaseItemGet(data.ItemId);
                // Null counts as empty on both sides, so a null username matches a stored empty
                // one. Records without properties, or without a credential item, are skipped.
                if (props != null && item != null && item.NodeTypeId == NodeTypeIds.Credential &&
                    string.Equals(props.Username ?? string.Empty, username ?? string.Empty, StringComparison.OrdinalIgnoreCase) &&
                    string.Equals(props.Domain ?? string.Empty, domain ?? string.Empty, StringComparison.OrdinalIgnoreCase))
                    return item.ItemId;
            }
            return Guid.Empty;
        }
    }
}
