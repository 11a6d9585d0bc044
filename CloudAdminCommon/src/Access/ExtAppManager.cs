/*
 * Starts an external application item in a new tab of the connection panel and fills the
 * placeholders in its arguments. Start loads the item, its stored application properties and the
 * credentials to use, then passes those credentials to ParseArgs so the same set fills the
 * arguments. ParseArgs builds a case-insensitive table from the item's name, its connection
 * properties and the credentials, then replaces each %Word% token. AssignedCredentials gives both
 * methods the item's assigned credentials when none are named. ExtAppManagerAccessor exposes one
 * shared instance.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CommonHelper.Helper;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// Starts external applications in tabs of the connection panel and fills the placeholders of
    /// arguments and web form fields: %Name%, %Destination%, %IpAddress%, %Username%, %Domain%
    /// and %Password% (case does not matter).
    /// </summary>
    public class ExtAppManager
    {
        /// <summary>Starts the application item, with the credentials credId (Guid.Empty: those assigned to it); noArgs leaves its arguments out.</summary>
        public void Start(Guid itemId, Guid credId, bool noArgs)
        {
            IConnectionPanel panel = ConnectionManagerAccessor.ConnectionManager.ConnectionPanel;
            IBaseItem item = DataAccessor.BaseItemGet(itemId);
            // Without a panel or a known item, nothing starts and no error is raised.
            if (panel == null || item == null)
                return;
            // When the stored properties deserialize to null, an empty ExtAppProperties is used,
            // so reading Arguments below cannot hit a null object.
            ExtAppParameter parameter = new ExtAppParameter
            {
                BaseItem = item,
                ExtAppProperties = (ExtAppProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ExtAppProperties),
                    DataAccessor.PropertiesGet(itemId, item.NodeTypeId, NodeRolePropertyIds.ExtAppProperties)) ?? new ExtAppProperties(),
                CredentialsParameter = credId == Guid.Empty ? AssignedCredentials(itemId, item.NodeTypeId) : StandardItemHelper.GetCredentials(credId)
            };
            // With noArgs the arguments become an empty string rather than the raw text, and the
            // flag is also passed on to the panel.
            parameter.Arguments = noArgs ? string.Empty : ParseArgs(parameter.ExtAppProperties.Arguments, itemId, parameter.CredentialsParameter);
            panel.StartExtApp(panel.AddNewExtAppDocument(), parameter, noArgs, credId);
        }

        /// <summary>The text with the placeholders of the item (and of the credentials, by default those assigned to it) replaced.</summary>
        public static string ParseArgs(string text, Guid itemId, CredentialsParameter credentials = null)
        {
            // Text without any '%' skips every lookup; null text comes back as an empty string.
            if (string.IsNullOrEmpty(text) || text.IndexOf('%') < 0)
                return text ?? string.Empty;
            IBaseItem item = DataAccessor.BaseItemGet(itemId);
            // Credentials stay null when none were given and none are assigned, so the Username,
            // Domain and Password placeholders become empty.
            if (credentials == null && item != null)
                credentials = AssignedCredentials(itemId, item.NodeTypeId);
            ConnectionProperties connection = item == null ? null : (ConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(ConnectionProperties),
                DataAccessor.PropertiesGet(itemId, item.NodeTypeId, NodeRolePropertyIds.ConnectionProperties));
            CredentialsProperties creds = credentials == null ? null : credentials.CredentialsProperties;
            Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                { "Name", item == null ? string.Empty : item.Text },
                { "Destination", connection == null ? string.Empty : connection.Destination },
                { "IpAddress", connection == null ? string.Empty : connection.IpAddress },
                { "Username", creds == null ? string.Empty : creds.Username },
                { "Domain", creds == null ? string.Empty : creds.Domain },
                { "Password", creds == null ? string.Empty : prileno.vSIT2.vSecureIT2.GetClearTextPassword(creds.Password) }
            };
            // For example, "/u:%username% %Foo%" with Username "admin" gives "/u:admin %Foo%".
            // Unknown names stay as written, a null value becomes empty, and names with digits or
            // underscores do not match the pattern.
            return Regex.Replace(text, "%([A-Za-z]+)%", m =>
            {
                string value;
                return values.TryGetValue(m.Groups[1].Value, out value) ? value ?? string.Empty : m.Value;
            });
        }

        private static CredentialsParameter AssignedCredentials(Guid itemId, Guid nodeTypeId)
        {
            AssignedCredentialsProperties assigned = (AssignedCredentialsProperties)PropertiesHelper.GetPropertyObjectFromList_OnlyExisting(
                DataAccessor.PropertiesItemGet(itemId, nodeTypeId), typeof(AssignedCredentialsProperties));
            // Returns null when nothing is assigned or the assigned id is Guid.Empty.
            return assigned == null || assigned.CredentialsId == Guid.Empty ? null : StandardItemHelper.GetCredentials(assigned.CredentialsId);
        }
    }

    public static class ExtAppManagerAccessor
    {
        /// <summary>
        /// A single instance shared by all callers.
        /// </summary>
        public static ExtAppManager ExtAppManager { get; } = new ExtAppManager();
    }
}
