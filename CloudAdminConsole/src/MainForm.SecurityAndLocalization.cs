/*
 * Creates and edits navigation items through a properties dialog, fills the three "New" menus,
 * sets the window title, turns commands on or off by permission and environment type, and puts
 * localized texts, images and tooltips on the menus. When a "New" entry is clicked, the item
 * selected in the tree becomes the parent of a new BaseItem. The node type comes from the entry's
 * Tag, the private flag is forced by the rules below, and the item goes to CustomPropertiesDialog.
 * The find window is refreshed only when that dialog returns OK. The security pass reads one
 * security ident per command plus a few config switches, while localization only assigns resource
 * strings and pictures.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;

using DevComponents.DotNetBar;

using CloudAdminAPI.Interfaces;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI;

using CloudAdminUI.Dialogs;

using CloudAdminCommon.Config;

using CloudAdminConsole.Properties;

namespace CloudAdminConsole
{
    public partial class MainForm : Form, CloudAdminCommon.Interfaces.IConnectionPanel,
        IDesktop
    {
        /// <summary>
        /// Handles clicks on the entries built by CreateNewSubItems. Nothing happens unless the
        /// sender is a ButtonItem, and that item's Tag must hold an INodeType or the cast throws.
        /// </summary>
        private void menuItem_Click(object sender, EventArgs e)
        {
            if (sender is ButtonItem)
            {
                // context menu clicked.
                INodeType p_oNode = (INodeType)((ButtonItem)sender).Tag;

                // SelectedNode.Tag must hold a boxed Guid, or the unboxing cast throws. The item
                // found here becomes the parent of the new item.
                IBaseItem p_oActiveItem = CloudAdminCommon.Access.DataAccessor.BaseItemGet((Guid)SelectedNode.Tag);

                // The new item is only built in memory here and handed to the dialog. This method
                // stores nothing itself.
                CloudAdminAPI.DataObjects.BaseItem p_oNew = new CloudAdminAPI.DataObjects.BaseItem();
                p_oNew.ImageId = p_oNode.ImageId;
                p_oNew.NodeTypeId = p_oNode.NodeTypeId;
                p_oNew.ParentItemId = p_oActiveItem.ItemId;
                p_oNew.Text = p_oNode.Text;
                // Default privacy: in an offline environment the new item starts private,
                // elsewhere it starts public until one of the checks below forces it.
                p_oNew.Private = CloudAdminCommon.Access.EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Offline;

                // check security -> check create subitem
                if (!CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(p_oNew.ParentItemId,
                    "_CreateSubItems_"))
                {
                    // no rights to add element on given key -> we have to force "private"
                    p_oNew.Private = true;
                }
                // The privacy rules only ever set Private to true and never back to false. For
                // example, in an online environment with create-subitem rights, a credential still
                // ends up private with the private credential image.
                if (p_oNew.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.Credential)
                {
                    // credentials have to be private -> has to be forced here
                    // too if added from context menu.
                    p_oNew.Private = true;
                    // This replaces the node type's image set above, so the icon matches the
                    // forced private state.
                    p_oNew.ImageId = CloudAdminAPI.BaseIds.ImageIds.Credential_Private;
                }
                if (p_oNew.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderFavorites)
                {
                    // on favorite-folders: Always set them private...
                    p_oNew.Private = true;
                }

                // The dialog gets its tree from GetCurrentNavigationTree, whereas both
                // OpenPropertiesDialog overloads pass advTreeNavigation directly.
                CustomPropertiesDialog p_oEditDialog = new CustomPropertiesDialog(p_oNew, GetCurrentNavigationTree());
                if (p_oEditDialog.ShowDialog() == DialogResult.OK)
                {
                    // Only an OK result refreshes the find window, so a cancelled dialog leaves
                    // search results untouched.
                    CheckFindWindowRefresh();
                }
            }
        }
        /// <summary>
        /// Opens the dialog for an existing item. A null item or one whose ItemId is Guid.Empty
        /// returns at once without showing anything.
        /// </summary>
        public void OpenPropertiesDialog(IBaseItem baseItem)
        {
            if (baseItem == null || baseItem.ItemId.Equals(Guid.Empty))
            {
                return;
            }
            CustomPropertiesDialog p_oEditDialog = new CustomPropertiesDialog(baseItem, advTreeNavigation);
            if (p_oEditDialog.ShowDialog() == DialogResult.OK)
            {
                CheckFindWindowRefresh();
            }
        }
        /// <summary>
        /// Returns the Guid the dialog reports in LastCreatedGuid. createCredOutside lets an item
        /// with an empty ItemId through. For example, ItemId Guid.Empty with the flag false returns
        /// Guid.Empty with no dialog, while the same item with the flag true opens the dialog.
        /// </summary>
        public Guid OpenPropertiesDialog(IWin32Window owner,
            IBaseItem baseItem, bool createCredOutside)
        {
            if (baseItem == null || (baseItem.ItemId.Equals(Guid.Empty) && !createCredOutside))
            {
                return Guid.Empty;
            }
            CustomPropertiesDialog p_oEditDialog = new CustomPropertiesDialog(baseItem, advTreeNavigation);
            // The flag is set before ShowDialog so the dialog already has it when it opens.
            p_oEditDialog.CreateCredOutside = createCredOutside;
            if (p_oEditDialog.ShowDialog(this) == DialogResult.OK)
            {
                CheckFindWindowRefresh();
                return p_oEditDialog.LastCreatedGuid;
            }
            // Guid.Empty is returned both for rejected input and for a cancelled dialog, so
            // callers cannot tell the two apart.
            return Guid.Empty;
        }

        /// <summary>
        /// Rebuilds the toolbar, menu and context "New" submenus from one list so all three offer
        /// the same entries. Clearing first keeps repeated calls from piling up entries, and a null
        /// list leaves all three menus empty.
        /// </summary>
        private void CreateNewSubItems(List<ButtonItem> subItems)
        {
            // create items
            buttonItemBarNew.SubItems.Clear();
            buttonItemNew2.SubItems.Clear();
            buttonItemContextNew.SubItems.Clear();

            if (subItems != null)
            {
                foreach (ButtonItem x in subItems)
                {
                    // Each menu gets its own clone, so no ButtonItem instance is shared between
                    // the three collections.
                    buttonItemBarNew.SubItems.Add((ButtonItem)x.Clone());
                    buttonItemNew2.SubItems.Add((ButtonItem)x.Clone());
                    buttonItemContextNew.SubItems.Add((ButtonItem)x.Clone());
                }
            }
            // Lays out the toolbar again after its New submenu items were replaced.
            barToolbar.RecalcLayout();
        }
        /// <summary>
        /// The title is "&lt;environment name&gt; - &lt;program name&gt;", plus " -
        /// &lt;activeContent&gt;" when content is given. For example, environment "Test" and
        /// content "Server1" give "Test - &lt;program name&gt; - Server1", while null or an empty
        /// string gives the two-part title.
        /// </summary>
        private void SetAppTitle(string activeContent)
        {
            Text = CloudAdminCommon.Access.EnvironmentAccessor.CurrentEnvironment.EnvironmentName + " - " + CloudAdminCommon.Access.ProgramName.Fullname;
            if (!string.IsNullOrEmpty(activeContent))
            {
                Text += " - " + activeContent;
            }
        }
        /// <summary>
        /// Only sets Enabled. A later SetGlobalSecurity call recomputes this button from
        /// permissions and settings when the environment is not offline.
        /// </summary>
        public void SetPermissionsActive(bool active)
        {
            buttonItemSecurity.Enabled = active;
        }
        /// <summary>
        /// Each command's Enabled state comes from one security ident check, and some commands copy
        /// another command's state. Visibility is decided by whether the current environment is
        /// offline. The protection mode and update check buttons are only ever disabled here, never
        /// re-enabled.
        /// </summary>
        private void SetGlobalSecurity()
        {
            commandImport.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.ExportImport);
            // Export shares the ExportImport ident with Import, so the two are always enabled
            // together.
            commandExport.Enabled = commandImport.Enabled;

            buttonItemUpgrade.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.Migration2012);

            buttonItemPortableVersion.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.PortableVersion);
            commandOffline.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.OfflineMode);
            buttonItemUsers.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.UserAccountsAdmin);
            buttonItemLoginType.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.ChangeLoginType);

            // Offline environments show only the protection mode button. The other environment
            // types show the security, assigned security groups, login type and users buttons
            // instead.
            bool p_bIsOfflineEnv = CloudAdminCommon.Access.EnvironmentAccessor.CurrentEnvironment.EnvironmentType ==
                EnvironmentTypes.Offline;
            buttonItemSecurity.Visible = !p_bIsOfflineEnv;
            buttonItemAssignedSecurityGroups.Visible = !p_bIsOfflineEnv;
            buttonItemProtectionMode.Visible = p_bIsOfflineEnv;

            // A portable version keeps protection mode disabled even when it is visible.
            if (CloudAdminCommon.Access.ConfigDataAccessor.PortableVersionActive)
            {
                // not allowed for portable version!!!
                buttonItemProtectionMode.Enabled = false;
            }

            // for offline environment "old" security handling is not allowed anymore
            buttonItemLoginType.Visible = !p_bIsOfflineEnv;
            buttonItemUsers.Visible = !p_bIsOfflineEnv;

            // In non-offline environments, security admin needs both the SecurityGroupsAdmin ident
            // and the ActivatePermissions setting. For example, if the ident is allowed but
            // ActivatePermissions is false, the button is disabled. Offline environments keep
            // whatever state the button had, since it is hidden there.
            if (!p_bIsOfflineEnv)
            {
                buttonItemSecurity.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.SecurityGroupsAdmin) &&
                    CloudAdminCommon.Access.ConfigDataAccessor.PermissionsSettings.ActivatePermissions;
            }

            commandChangeLog.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.ChangeLogRead);
            commandErrorLog.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.ErrorLogRead);
            commandSecurityLog.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.SecurityLogRead);

            commandConnectionHistory.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.ConnectionHistoryRead);

            commandQuickConnect.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.QuickConnect);
            // Resetting quick connect follows the QuickConnect permission.
            buttonItemResetQuickConnect.Enabled = commandQuickConnect.Enabled;
            commandLogbook.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.LogbookRead);

            // When NoEnvironmentSwitch is set, the command is disabled whatever the permission,
            // and && skips the security check altogether.
            commandEnvironments.Enabled = !CloudAdminCommon.Access.ConfigDataAccessor.NoEnvironmentSwitch &&
                CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.EnvironmentManagerRead);

            buttonItemDefaultProperties.Enabled = CloudAdminCommon.Access.DataAccessor.SecurityItemIsAllowedForIdent(CloudAdminCommon.Security.SecurityIdents.EditDefaultConnection);

            // Only disables the button. Nothing here turns it back on when the check becomes
            // possible again.
            if (!CloudAdminCommon.Access.ConfigDataAccessor.UpgradeCheckPossible())
            {
                // no update check possible...
                this.buttonItemCheckForUpdates.Enabled = false;
            }
        }
        /// <summary>
        /// Assigns menu, toolbar and tray texts from Resources and pictures from
        /// CloudAdminResources. The only logic is hiding the offline switch in offline environments
        /// and stripping the "&amp;" access-key marker, and sometimes "...", for tooltips and plain
        /// toolbar texts.
        /// </summary>
        private void LocalizeControls()
        {
            buttonItemCheckDuplicateSettings.Text = Resources.Menu_DataOptimizer;
            // The Icon(Icon, Size) constructor picks the icon image closest to 16x16, which is
            // then turned into a Bitmap for the menu item.
            buttonItemCheckDuplicateSettings.Image = new Icon(
                CloudAdminResources.Icons.chart_radar, new Size(16, 16)).ToBitmap();

            buttonItemFile.Text = Resources.Menu_File;
            buttonItemWindows.Text = Resources.Menu_Administration;
            buttonItemObject.Text = Resources.Menu_Edit;
            buttonItemTools.Text = Resources.Menu_Tools;
            buttonItemUpgrade.Text = Resources.Menu_Upgrade2012;
            buttonItemUpgrade.Image = CloudAdminResources.Images.data_into16;
            
            buttonItemAbout.Text = Resources.Command_About;
            buttonItemAbout.Image = new Icon(Resources.app, new Size(16, 16)).ToBitmap();

            // In an offline environment, switching to offline makes no sense, so the command is
            // hidden and its texts are never set.
            if (CloudAdminCommon.Access.EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Offline)
            {
                commandOffline.Visible = false;
            }
            else
            {
                commandOffline.Text = Resources.Command_SwitchToOffline;
                buttonItemOffline2.Text = commandOffline.Text;
                // Tooltips drop the "&" access-key marker, so for example "&Offline" is shown as
                // "Offline".
                buttonItemOffline2.Tooltip = commandOffline.Text.Replace("&", string.Empty);
            }
            buttonItemProtectionMode.Text = Resources.Command_ProtectionMode;

            buttonItemCheckForUpdates.Text = Resources.CheckForUpdatesTitle;

            toolStripDropDownButtonOffline.Image = CloudAdminResources.Images.data_down16;
            commandOffline.Image = CloudAdminResources.Images.data_down16;
            toolStripMenuItemOfflineConfigure.Text = Resources.Command_OfflineConfigureConnect;
            toolStripMenuItemOfflineConfigure.Image = CloudAdminResources.Images.data_refresh16;

            // notify icon
            notifyIcon1.Icon = Resources.app;
            // The tray icon and its text come from the same app icon and program name used for the
            // window.
            notifyIcon1.Text = CloudAdminCommon.Access.ProgramName.Fullname;

            toolStripMenuItemFavorites.Text = Resources.NotifyIcon_Favorites;
            toolStripMenuItemConnections.Text = Resources.NotifyIcon_Connections;
            toolStripMenuItemExApp.Text = Resources.NotifyIcon_ExApp;
            toolStripMenuItemExit.Text = Resources.NotifyIcon_Exit;
            toolStripMenuItemOpen.Text = Resources.NotifyIcon_Open;

            toolStripMenuItemExit.Image = Resources.exit16;
            toolStripMenuItemQuickConnect.Text = Resources.NotifyIcon_QuickConnect;

            toolStripMenuItemConnections.Image = CloudAdminResources.Images.earth16;
            toolStripMenuItemFavorites.Image = CloudAdminResources.Images.star_yellow16;
            toolStripMenuItemExApp.Image = CloudAdminResources.Images.application_network16;
            toolStripMenuItemQuickConnect.Image = CloudAdminResources.Images.magic_wand16;

            // cut toolbar -> copy,...
            buttonItemBarCopy.Tooltip = Resources.Command_Copy.Replace("&", string.Empty);
            buttonItemBarCut.Tooltip = Resources.Command_Cut.Replace("&", string.Empty);
            buttonItemBarDelete.Tooltip = Resources.Command_Delete.Replace("&", string.Empty);
            // Properties, Export and Import also drop "...", so for example "&Properties..."
            // becomes "Properties".
            buttonItemBarEdit.Tooltip = Resources.Command_Properties.Replace("&", string.Empty).Replace("...", string.Empty);
            buttonItemBarExport.Tooltip = Resources.Command_Export.Replace("&", string.Empty).Replace("...", string.Empty);
            buttonItemBarHelp.Tooltip = Resources.Command_Help.Replace("&", string.Empty);
            buttonItemBarImport.Tooltip = Resources.Command_Import.Replace("&", string.Empty).Replace("...", string.Empty);
            buttonItemBarNew.Tooltip = Resources.Command_New.Replace("&", string.Empty);
            buttonItemBarPaste.Tooltip = Resources.Command_Paste.Replace("&", string.Empty);
            buttonItemBarRefresh.Tooltip = Resources.Command_Refresh.Replace("&", string.Empty);

            // These texts are built here rather than taken whole from resources. A resource
            // "Support Forum" becomes "&Support Forum...", which makes S the access key.
            buttonItemSupport.Text = "&" + Resources.SupportForumTitle + "...";
            buttonItemOrderLicense.Text = "&" + Resources.OrderLicenseTitle + "...";

            // The command texts keep their "&" so the menus show access keys.
            commandNew.Text = Resources.Command_New;
            commandRename.Text = Resources.Command_Rename;
            commandDelete.Text = Resources.Command_Delete;
            commandCut.Text = Resources.Command_Cut;
            commandCopy.Text = Resources.Command_Copy;
            commandPaste.Text = Resources.Command_Paste;
            commandImport.Text = Resources.Command_Import;
            commandExport.Text = Resources.Command_Export;
            commandProperties.Text = Resources.Command_Properties;
            buttonItemContextMultiEdit.Text = Resources.Command_MultiEdit;
            commandEnvironments.Text = Resources.Command_Environments;
            commandExit.Text = Resources.Command_Exit;
            commandRefresh.Text = Resources.Command_Refresh;
            commandHelp.Text = Resources.Command_Help;

            commandFind.Text = Resources.Command_Find;
            commandFind.Image = CloudAdminResources.Images.find16;

            buttonItemDefaultProperties.Icon = Resources.templates;
            buttonItemDefaultProperties.Text = Resources.Command_DefaultProperties;
            buttonItemSettings.Text = Resources.Command_Settings;
            buttonItemSecurity.Text = Resources.Command_Security;
            buttonItemAssignedSecurityGroups.Text = Resources.Command_AssignedSecurityGroups;
            buttonItemUsers.Text = Resources.Command_Users;
            buttonItemResetLayout.Text = Resources.Command_ResetLayout;
            buttonItemResetQuickConnect.Text = Resources.Command_ResetQuickConnect;
            buttonItemPortableVersion.Text = Resources.Command_PortableVersion;
            buttonItemSecurityLog.Text = Resources.Command_SecurityLog;
            buttonItemErrorLog.Text = Resources.Command_ErrorLog;
            buttonItemChangeLog.Text = Resources.Command_ChangeLog;
            buttonItemComponentsCheck.Text = Resources.Command_ComponentsCheck;
            buttonItemLogs.Text = Resources.Command_Logs;
            buttonItemWindowOverview.Text = Resources.Command_Overview;
            buttonItemWindowNavigation.Text = Resources.Command_Navigation;
            buttonItemWindowMessages.Text = Resources.Command_Messages;
            buttonItemWindowLogbook.Text = Resources.Command_Logbook;
            buttonItemWindowConnectionHistory.Text = Resources.Command_ConnectionHistory;
            buttonItemLoginType.Text = Resources.Command_LoginType;
            buttonItemLoginTypeInternalUser.Text = Resources.Command_LoginTypeInternalUser;
            buttonItemLoginTypeWindowsAccount.Text = Resources.Command_LoginTypeWindowsAccount;

            // pics for toolbar, notifyicon
            buttonItemPortableVersion.Image = CloudAdminResources.Images.plug_usb16;
            buttonItemSecurityLog.Image = CloudAdminResources.Images.document_lock16;
            buttonItemErrorLog.Image = CloudAdminResources.Images.scroll_error16;
            buttonItemChangeLog.Image = CloudAdminResources.Images.scroll_information16;
            buttonItemComponentsCheck.Image = CloudAdminResources.Images.crystal_ball16;

            buttonItemWindowOverview.Image = CloudAdminResources.Images.plasma_tv16;
            buttonItemWindowNavigation.Image = CloudAdminResources.Images.earth16;
            buttonItemWindowMessages.Image = CloudAdminResources.Images.document_warning16;
            buttonItemWindowLogbook.Image = CloudAdminResources.Images.scroll2_edit16;
            buttonItemWindowConnectionHistory.Image = CloudAdminResources.Images.history16;

            buttonItemQuickConnect.Image = CloudAdminResources.Images.magic_wand16;
            buttonItemSecurity.Image = CloudAdminResources.Images.users16_2;
            buttonItemSettings.Image = CloudAdminResources.Images.preferences16;
            buttonItemLogs.Image = CloudAdminResources.Images.scroll16;

            buttonItemWindowLayoutsViews.Image = CloudAdminResources.Images.folder_window16;

            buttonItemToolbarOverview.Image = CloudAdminResources.Images.plasma_tv16;
            buttonItemToolbarNavigation.Image = CloudAdminResources.Images.earth16;
            buttonItemToolbarFavorites.Image = CloudAdminResources.Images.star_yellow16;
            buttonItemToolbarStatusMessages.Image = CloudAdminResources.Images.document_warning16;
            buttonItemToolbarLogbook.Image = CloudAdminResources.Images.scroll2_edit16;
            buttonItemToolbarConnectionHistory.Image = CloudAdminResources.Images.history16;
            buttonItemToolbarQuickConnect.Image = CloudAdminResources.Images.magic_wand16;
            buttonItemToolbarComponentsCheck.Image = CloudAdminResources.Images.crystal_ball16;
            buttonItemToolbarLogs.Image = CloudAdminResources.Images.scroll16;
            buttonItemToolbarSecurityLog.Image = CloudAdminResources.Images.document_lock16;
            buttonItemToolbarErrorLog.Image = CloudAdminResources.Images.scroll_error16;
            buttonItemToolbarChangeLog.Image = CloudAdminResources.Images.scroll_information16;

            // Tooltips
            buttonItemToolbarOverview.Tooltip = Resources.Command_Overview.Replace("&", string.Empty);
            buttonItemToolbarNavigation.Tooltip = Resources.Command_Navigation.Replace("&", string.Empty);
            buttonItemToolbarFavorites.Tooltip = Resources.Command_Favorites.Replace("&", string.Empty);
            buttonItemToolbarStatusMessages.Tooltip = Resources.Command_Messages.Replace("&", string.Empty);
            buttonItemToolbarLogbook.Tooltip = Resources.Command_Logbook.Replace("&", string.Empty);
            buttonItemToolbarConnectionHistory.Tooltip = Resources.Command_ConnectionHistory.Replace("&", string.Empty);
            buttonItemToolbarFind.Tooltip = Resources.Command_Find.Replace("&", string.Empty);
            buttonItemToolbarComponentsCheck.Tooltip = Resources.Command_ComponentsCheck.Replace("&", string.Empty);
            buttonItemToolbarSecurityLog.Tooltip = Resources.Command_SecurityLog.Replace("&", string.Empty);
            buttonItemToolbarErrorLog.Tooltip = Resources.Command_ErrorLog.Replace("&", string.Empty);
            buttonItemToolbarChangeLog.Tooltip = Resources.Command_ChangeLog.Replace("&", string.Empty);

            // Menü-Text
            buttonItemToolbarOverview.Text = Resources.Command_Overview.Replace("&", string.Empty);
            buttonItemToolbarNavigation.Text = Resources.Command_Navigation.Replace("&", string.Empty);
            buttonItemToolbarStatusMessages.Text = Resources.Command_Messages.Replace("&", string.Empty);
            buttonItemToolbarQuickConnect.Text = Resources.Command_QuickConnect.Replace("&", string.Empty);
            buttonItemToolbarLogbook.Text = Resources.Command_Logbook.Replace("&", string.Empty);
            buttonItemToolbarConnectionHistory.Text = Resources.Command_ConnectionHistory.Replace("&", string.Empty);
            buttonItemToolbarQuickConnect.Text = Resources.Command_QuickConnect.Replace("&", string.Empty);
            buttonItemToolbarFind.Text = Resources.Command_Find.Replace("&", string.Empty);
            buttonItemToolbarComponentsCheck.Text = Resources.Command_ComponentsCheck.Replace("&", string.Empty);
            buttonItemToolbarSecurityLog.Text = Resources.Command_SecurityLog.Replace("&", string.Empty);
            buttonItemToolbarErrorLog.Text = Resources.Command_ErrorLog.Replace("&", string.Empty);
            buttonItemToolbarChangeLog.Text = Resources.Command_ChangeLog.Replace("&", string.Empty);

            // Texts for the protection mode choices shown in offline environments.
            buttonItemProtModeEnvironmentPwd.Text = Resources.ProtectionMode_EnvironmentPwd;
            buttonItemProtModeWindowsAccount.Text = Resources.ProtectionMode_WindowsAccount;
            buttonItemProtModeUsernamePwd.Text = Resources.ProtectionMode_UsernamePwd;
            buttonItemProtModeStandardPwd.Text = Resources.ProtectionMode_StandardPwd;

            // The go-to-connection toolbar entry gets both its text and its picture here.
            buttonItemToolbarGotoConnection.Text = Resources.GotoConnection;
            buttonItemToolbarGotoConnection.Image = CloudAdminResources.Images.server_to_client16;

            // rotate
            buttonItemToolbarRotateWindows.Tooltip = Resources.RotateWindows;
            buttonItemRotate1Sec.Text = Resources.RotateWindows_1sec;
            buttonItemRotate2Sec.Text = Resources.RotateWindows_2sec;
            buttonItemRotate5Sec.Text = Resources.RotateWindows_5sec;
            buttonItemRotate10Sec.Text = Resources.RotateWindows_10sec;
        }
    }
}
