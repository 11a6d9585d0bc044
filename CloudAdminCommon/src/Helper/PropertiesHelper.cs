using System;
using System.Collections.Generic;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;

namespace CloudAdminCommon.Helper
{
    public static class PropertiesHelper
    {
        /// <summary>The object of the type from the list; when it has none the default connection's, else a new one.</summary>
        public static object GetPropertyObjectFromList(List<object> properties, Type type)
        {
            return GetPropertyObjectFromList_OnlyExisting(properties, type) ?? DataAccessor.GetDefaultConnectionPropertiesFromType(type) ?? Activator.CreateInstance(type);
        }

        /// <summary>The object of the type from the list, or null.</summary>
        public static object GetPropertyObjectFromList_OnlyExisting(List<object> properties, Type type)
        {
            if (properties == null)
                return null;
            return properties.Find(cp => cp != null && cp.GetType() == type);
        }

        /// <summary>
        /// A connection from the property sets edited in the properties dialog (a quick connect):
        /// the item from its BaseProperties, each other set as its page's data object.
        /// </summary>
        public static ConnectionParameter ConvertPropertiesListToConnectionParameter(List<IPropertiesItemData> propertiesList)
        {
            ConnectionParameter parameter = new ConnectionParameter();
            foreach (IPropertiesItemData data in propertiesList)
            {
                if (data.PropertiesId == NodeRolePropertyIds.BaseProperties)
                {
                    parameter.BaseItem = (IBaseItem)SerializerFunctions.GetObjectFromXmlString(typeof(BaseItem), data.XmlData) ?? parameter.BaseItem;
                    continue;
                }
                Type type = NodeRolePropertiesAccessor.GetPropertyDataType(data.PropertiesId);
                if (type == null || NodeRolePropertiesAccessor.IsDialogManaged(data.PropertiesId) || GetPropertyObjectFromList_OnlyExisting(parameter.Properties, type) != null)
                    continue;
                object value = SerializerFunctions.GetObjectFromXmlString(type, data.XmlData);
                if (value != null)
                    parameter.Properties.Add(value);
            }
            foreach (INodeRoleProperties role in NodeRolePropertiesAccessor.GetNodeTypeProperties(NodeTypeIds.Connection))
            {
                if (role.PropertyDataType == null || NodeRolePropertiesAccessor.IsDialogManaged(role.RolePropertiesId) || GetPropertyObjectFromList_OnlyExisting(parameter.Properties, role.PropertyDataType) != null)
                    continue;
                object value = DataAccessor.GetDefaultConnectionPropertiesFromType(role.PropertyDataType);
                if (value != null)
                    parameter.Properties.Add(value);
            }
            parameter.ConnectionProperties = (ConnectionProperties)GetPropertyObjectFromList(parameter.Properties, typeof(ConnectionProperties));
            parameter.DisplayProperties = (DisplayProperties)GetPropertyObjectFromList(parameter.Properties, typeof(DisplayProperties));
            parameter.ConnectionCredentialsProperties = (AssignedCredentialsProperties)GetPropertyObjectFromList_OnlyExisting(parameter.Properties, typeof(AssignedCredentialsProperties));
            parameter.Protocol = parameter.ConnectionProperties.Protocol;
            parameter.ConnPlace = parameter.DisplayProperties.ConnectionPlace;
            parameter.Port = parameter.ConnectionProperties.Port;
            return parameter;
        }
    }

    public static class StandardItemHelper
    {
        /// <summary>The connection item with its properties in force.</summary>
        public static ConnectionParameter GetConnection(Guid itemId)
        {
            ConnectionParameter connection = new ConnectionParameter(itemId);
            new CredArgumentsParser().ParseConnectionCredentials(connection);
            return connection;
        }

        /// <summary>The credentials item with its credentials; null when the id is no credentials item.</summary>
        public static CredentialsParameter GetCredentials(Guid itemId)
        {
            IBaseItem item = DataAccessor.BaseItemGet(itemId);
            if (item == null || item.NodeTypeId != NodeTypeIds.Credential)
                return null;
            CredentialsProperties props = (CredentialsProperties)SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties),
                DataAccessor.PropertiesGet(itemId, item.NodeTypeId, NodeRolePropertyIds.CredentialProperties));
            return new CredentialsParameter { BaseItem = item, CredentialsProperties = props ?? new CredentialsProperties() };
        }
    }

    /// <summary>Fills in the credentials a connection uses before it connects.</summary>
    public class CredArgumentsParser
    {
        /// <summary>
        /// Without credentials of its own the connection gets those of its assigned credentials item;
        /// a credentials item a sync kept as a reference is read from its source (a failure is reported).
        /// </summary>
        public void ParseConnectionCredentials(ConnectionParameter connParams)
        {
            if (connParams.CredentialsParameter == null && connParams.ConnectionCredentialsProperties != null && connParams.ConnectionCredentialsProperties.CredentialsId != Guid.Empty)
                connParams.CredentialsParameter = StandardItemHelper.GetCredentials(connParams.ConnectionCredentialsProperties.CredentialsId);
            string error = string.Empty;
            if (connParams.CredentialsParameter != null && connParams.CredentialsParameter.BaseItem != null && !CredSyncHelper.ResolveCredExternal(connParams.CredentialsParameter, ref error))
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, connParams.BaseItem.Text, error);
        }
    }

    public static partial class CredSyncHelper
    {
        /// <summary>"DOMAIN\user" gives "user"; any other text is the user name as it is.</summary>
        public static string GetUsernameFromFieldUsername(string fieldUsername)
        {
            if (string.IsNullOrEmpty(fieldUsername))
                return string.Empty;
            int separator = fieldUsername.IndexOf('\\');
            return separator < 0 ? fieldUsername : fieldUsername.Substring(separator + 1);
        }

        /// <summary>"DOMAIN\user" gives "DOMAIN"; without a backslash there is no domain.</summary>
        public static string GetDomainFromFieldUsername(string fieldUsername)
        {
            if (string.IsNullOrEmpty(fieldUsername))
                return string.Empty;
            int separator = fieldUsername.IndexOf('\\');
            return separator < 0 ? string.Empty : fieldUsername.Substring(0, separator);
        }
    }
}
