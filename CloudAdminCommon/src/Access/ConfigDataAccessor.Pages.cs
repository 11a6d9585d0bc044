/*
 * Builds the settings item's property pages. Each page uses the same property id under which
 * ConfigDataAccessor reads and writes its settings object, so a page and that property share the
 * stored data.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Roles;

namespace CloudAdminCommon.Access
{
    public static partial class ConfigDataAccessor
    {
        /// <summary>
        /// The property pages of the settings item: one per settings object kept under its
        /// property id, in the user settings role (the user's own in a shared environment).
        /// </summary>
        internal static List<INodeRoleProperties> SettingsPages()
        {
            // There are eight pages. The environment, icon, working-profile and internal settings
            // have no page here. Each data argument is a new default instance of its type.
            List<INodeRoleProperties> pages = new List<INodeRoleProperties>
            {
                SettingsPage(UserSettings_Application, "Application", new ApplicationSettings()),
                SettingsPage(UserSettings_Connection, "Connections", new ConnectionSettings()),
                SettingsPage(UserSettings_Layout, "Layout", new LayoutSettings()),
                SettingsPage(UserSettings_QuickSearch, "Quick search", new QuickSearchSettings()),
                SettingsPage(UserSettings_Media, "Screenshots and videos", new MediaSettings()),
                SettingsPage(EnvironmentSettings_Permissions, "Permissions", new PermissionsSettings()),
                SettingsPage(EnvironmentSettings_Log, "Logs", new LogSettings()),
                SettingsPage(EnvironmentSettings_CustomFields, "Custom fields", new ConnectionCustomFieldsSettings())
            };
            return pages;
        }

        private static INodeRoleProperties SettingsPage(Guid id, string text, object data)
        {
            // All pages share the generic control, the DefaultOnly usage and the Settings node
            // type; only the id, text and object differ.
            NodeRoleProperties page = NodeRolePropertiesAccessor.Page(id, text, typeof(GenericPropertiesControl), data, PropertiesAllowedUsageTypes.DefaultOnly, new List<Guid> { NodeTypeIds.Settings });
            // The role is set after Page returns, so the environment-wide pages (Permissions,
            // Logs, Custom fields) get it too.
            page.NodeRoleId = NodeRoleIds.UserSettings;
            return page;
        }
    }
}
