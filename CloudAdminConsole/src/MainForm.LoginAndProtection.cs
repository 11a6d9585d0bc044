/*
 * Handles the main form's offline reconnect timer, the connection and favorites toolbar menus,
 * changes of login method and environment protection mode, and several commands that open logs,
 * help and web pages. For periodic reconnect, a timer starts a background worker. When the worker
 * reports success, the completion handler stops the timer and leaves offline mode. Login and
 * protection changes both call DataAccessor.ChangeLoginPwdBefore first and ChangeLoginPwdAfter on
 * success, write the new state into ConfigDataAccessor settings and then call RestartApp. An
 * unchanged choice resyncs the checked menu buttons from the current identity or environment. The
 * toolbar menus are rebuilt from the item tree every time their popup opens.
 */
#region using directives

using CloudAdminAPI;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Access;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.User;

using CloudAdminResources;

using CloudAdminUI;
using CloudAdminUI.Dialogs;
using CloudAdminUI.DockControls;

using CommonHelper.Helper;
using CommonHelper.Win32API;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Windows.Forms;

using PlugInSync;

using prileno.vSIT2;

using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using System.Net;

# endregion using directives

namespace CloudAdminConsole
{
  public partial class MainForm : Form, IConnectionPanel, IDesktop
  {

    #region Timer Offline Reconnect

    /// <summary>
    /// Stops a running timer before the dialog opens, so no reconnect attempt fires while the user
    /// is choosing. Only a Yes answer starts the timer again, with the dialog's interval. Any other
    /// answer leaves periodic reconnect switched off.
    /// </summary>
    private void toolStripMenuItemOfflineConfigure_Click(object sender, EventArgs e)
    {
      if (timeOfflineReconnect.Enabled)
      {
        timeOfflineReconnect.Stop();
      }
      OfflineReconnectDialog dialog = new OfflineReconnectDialog();
      if (dialog.ShowDialog() == DialogResult.Yes)
      {
        timeOfflineReconnect.Enabled = true;
        timeOfflineReconnect.Interval = dialog.ReconnectInterval;
        timeOfflineReconnect.Start();
      }
    }

    /// <summary>
    /// Each tick starts at most one reconnect attempt on the background worker.
    /// </summary>
    private void timeOfflineReconnect_Tick(object sender, EventArgs e)
    {
      // A tick that comes while a reconnect attempt still runs (one taking longer than the
      // interval) is skipped, since RunWorkerAsync throws on a busy worker.
      if (!backgroundWorkerOfflineReconnect.IsBusy)
      {
        backgroundWorkerOfflineReconnect.RunWorkerAsync();
      }
    }

    /// <summary>
    /// Runs on the UI thread with the bool set in DoWork. On true, the timer is stopped before the
    /// dialog appears, so no further attempt starts while it is open; then offline mode is switched
    /// off. On false nothing is shown, and the timer keeps ticking for the next attempt.
    /// </summary>
    private void backgroundWorkerOfflineReconnect_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
      if ((bool)e.Result)
      {
        timeOfflineReconnect.Stop();

        TaskDialog.Show(this, new TaskDialogInfo(Text, eTaskDialogIcon.AccessDenied, Properties.Resources.OfflineReconnect_DatabaseAvailable_Header, Properties.Resources.OfflineReconnect_DatabaseAvailable_Info, eTaskDialogButton.Ok));
        SwitchOfflineMode(false);
      }
    }

    /// <summary>
    /// Runs on a worker thread and touches no controls. Only the bool result from
    /// TryReconnectFromOffline crosses back to the completion handler.
    /// </summary>
    private void backgroundWorkerOfflineReconnect_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
      e.Result = CloudAdminCommon.Access.DataAccessor.TryReconnectFromOffline();
    }

    #endregion

    #region Additional

    /// <summary>
    /// The toolbar buttons below only forward to the matching Show methods of the form.
    /// </summary>
    private void buttonItemToolbarOverview_Click(object sender, EventArgs e)
    {
      ShowOverview();
    }

    private void buttonItemToolbarStatusMessages_Click(object sender, EventArgs e)
    {
      ShowMessages();
    }

    private void buttonItemToolbarComponentsCheck_Click(object sender, EventArgs e)
    {
      ShowComponentsCheck();
    }

    private void buttonItemToolbarNavigation_Click(object sender, EventArgs e)
    {
      ShowNavigation();
    }

    /// <summary>
    /// The menu is rebuilt on every popup open, so changes to the tree or to permissions appear
    /// without a separate refresh. If the root folder is not found, the menu ends up empty, because
    /// BuildConnectionsMenu clears it first.
    /// </summary>
    private void buttonItemToolbarNavigation_PopupOpen(object sender, PopupOpenEventArgs e)
    {
      BuildConnectionsMenu(buttonItemToolbarNavigation, CloudAdminCommon.Access.DataAccessor.GetRootItem(CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections));
    }

    private void buttonItemToolbarFavorites_PopupOpen(object sender, PopupOpenEventArgs e)
    {
      BuildFavoritesMenu(buttonItemToolbarFavorites, CloudAdminCommon.Access.DataAccessor.GetRootItem(CloudAdminAPI.BaseIds.NodeTypeIds.FolderFavorites));
    }

    /// <summary>
    /// Recursive. It clears the submenu, then returns with it empty when the start item is null or
    /// lacks "_Read_" permission. Otherwise it adds one button per readable child. Example: a root
    /// holding readable folder A (with connection X inside) and unreadable connection Y yields the
    /// menu A &gt; X, and Y never appears.
    /// </summary>
    private void BuildConnectionsMenu(ButtonItem startMenuItem, IBaseItem startBaseItem)
    {
      startMenuItem.SubItems.Clear();
      if (startBaseItem == null)
      {
        return;
      }

      // Check security for folder, load sub tree if adressed to "Everyone" or some user groups are assigned which the current user is a member of.
      if (!DataAccessor.SecurityItemIsAllowedForIdent(startBaseItem.ItemId, "_Read_"))
      {
        return;
      }

      foreach (IBaseItem originalItem in DataAccessor.BaseItemGetChilds(startBaseItem.ItemId))
      {
        // Each child is checked on its own. An unreadable child is skipped together with its whole
        // subtree, because recursion only happens for added items.
        if (!DataAccessor.SecurityItemIsAllowedForIdent(originalItem.ItemId, "_Read_"))
        {
          continue;
        }

        ButtonItem childMenuItem = new ButtonItem();
        childMenuItem.Text = originalItem.Text;
        // The item id in Tag is what menuItemConnection_Click has to go on to know which
        // connection was picked.
        childMenuItem.Tag = originalItem.ItemId;
        childMenuItem.Image = ImagesAccessor.GetImage16(originalItem.ImageId);

        // Folder entries get a submenu but no Click handler. Only leaf entries open a connection.
        if (originalItem.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections)
        {
          BuildConnectionsMenu(childMenuItem, originalItem);
        }
        else
        {
          childMenuItem.Click += new EventHandler(menuItemConnection_Click);
        }
        startMenuItem.SubItems.Add(childMenuItem);
      }
      // Called once per recursion level, nested levels included, after that level's items are in
      // place.
      barAdministration.RecalcLayout();
    }

    /// <summary>
    /// Mirrors BuildConnectionsMenu but without any permission check. Folder children recurse.
    /// Every other child is a link: its ExternalId holds the Guid of the target item, and the menu
    /// shows the target's own text, image and id.
    /// </summary>
    private void BuildFavoritesMenu(ButtonItem startMenuItem, IBaseItem startBaseItem)
    {
      startMenuItem.SubItems.Clear();
      if (startBaseItem == null)
      {
        return;
      }

      foreach (IBaseItem originalItem in DataAccessor.BaseItemGetChilds(startBaseItem.ItemId))
      {
        ButtonItem childMenuItem = new ButtonItem();
        if (originalItem.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderFavorites)
        {
          childMenuItem.Text = originalItem.Text;
          childMenuItem.Tag = originalItem.ItemId;
          childMenuItem.Image = ImagesAccessor.GetImage16(originalItem.ImageId);
          BuildFavoritesMenu(childMenuItem, originalItem);
        }
        else
        {
          // new Guid throws on a null or malformed ExternalId. Nothing here catches that, so it
          // surfaces from the popup-open handler.
          IBaseItem linkedItem = DataAccessor.BaseItemGet(new Guid(originalItem.ExternalId));
          if (linkedItem == null)
          {
            // A link whose target no longer exists shows a placeholder text, a Guid.Empty tag and
            // the deleted image. It gets no Click handler, so it cannot be opened.
            childMenuItem.Text = Properties.Resources.LinkItemNotFound;
            childMenuItem.Tag = Guid.Empty;
            childMenuItem.Image = ImagesAccessor.GetImage16(CloudAdminAPI.BaseIds.ImageIds.Deleted);
          }
          else
          {
            childMenuItem.Text = linkedItem.Text;
            childMenuItem.Tag = linkedItem.ItemId;
            childMenuItem.Image = ImagesAccessor.GetImage16(linkedItem.ImageId);
            childMenuItem.Click += new EventHandler(menuItemFavorites_Click);
          }
        }
        startMenuItem.SubItems.Add(childMenuItem);
      }
      barAdministration.RecalcLayout();
    }

    /// <summary>
    /// The command's current text decides the direction. When it reads the switch-to-offline text,
    /// the user is asked first and SwitchToOffline runs only on Yes. Any other text is treated as
    /// being offline already.
    /// </summary>
    private void commandOffline_Executed(object sender, EventArgs e)
    {
      // Switch to offline
      if (commandOffline.Text == Properties.Resources.Command_SwitchToOffline)
      {
        if (TaskDialog.Show(this, new TaskDialogInfo(CloudAdminCommon.Access.ProgramName.Fullname, eTaskDialogIcon.Database, Properties.Resources.OfflineMode_Title, Properties.Resources.OfflineMode_SwitchToOffline, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
        {
          CloudAdminCommon.Access.DataAccessor.SwitchToOffline();
        }
      }
      else
      {
        // AppIdle processing will switch to main database again if connection could be established.
        // Otherwise user can configure offline periodical reconnect here.
        toolStripMenuItemOfflineConfigure_Click(null, null);
      }
    }

    private void buttonItemBarNew_Click(object sender, EventArgs e)
    {
      // Control.MousePosition is in screen coordinates, so the popup opens where the cursor is.
      buttonItemBarNew.Popup(Control.MousePosition);
    }

    private void buttonItemLoginTypeUsernamePwd_Click(object sender, EventArgs e)
    {
      ChangeLoginMethod(vCCAuthType.LoginOwn);
    }

    private void buttonItemLoginTypeWindowsAccount_Click(object sender, EventArgs e)
    {
      ChangeLoginMethod(vCCAuthType.Windows);
    }

    /// <summary>
    /// Compares the requested auth type with the current identity's type, counting UserUnknown as
    /// Windows. Example: with an unknown user, choosing the Windows account equals the current
    /// type, so only the buttons are resynced. Choosing the internal user differs and leads to the
    /// confirmation.
    /// </summary>
    private void ChangeLoginMethod(vCCAuthType val)
    {
      vCCAuthType copyVal = ((vCCIdentity)CloudAdminAPI.User.vCCUser.GetUserIdentity()).vCCAuthType;
      if (copyVal == vCCAuthType.UserUnknown)
      {
        copyVal = vCCAuthType.Windows;
      }
      if (val != copyVal)
      {
        if (TaskDialog.Show(this, new TaskDialogInfo("Northwind Console", eTaskDialogIcon.Key, Properties.Resources.LoginMethod_ChangeTitle, Properties.Resources.LoginMethod_ChangeMode, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
        {
          try
          {
            // A false result aborts before any dialog appears. The paired ChangeLoginPwdAfter is
            // reached only after a successful change below.
            if (!DataAccessor.ChangeLoginPwdBefore())
            {
              return;
            }
            if (val == vCCAuthType.Windows)
            {
              DialogChangeLoginUser dialog = new DialogChangeLoginUser(val);
              if (dialog.ShowDialog() != DialogResult.OK)
              {
                return;
              }

              // Set new Identity and Principal
              vCCIdentity identity = null;
              vCCPrincipal principal = null;
              // An integrated logon takes no credentials from the dialog. The identity is created,
              // then vSecureIT2 is initialized, and only then is the principal built from the
              // identity.
              if (dialog.checkBoxIntegrated.Checked)
              {
                identity = new vCCIdentity(true);
                vSecureIT2.Initialize();
                principal = new vCCPrincipal(identity);
              }
              else
              {
                ImpersonateUser imp = null;
                DsDomainTrust domain = null;
                // The combobox domain counts only when an item is selected and the box is enabled.
                // Otherwise the untrusted path further down handles the logon.
                if (dialog.comboBoxDomain.SelectedItem != null && dialog.comboBoxDomain.Enabled)
                {
                  domain = (DsDomainTrust)dialog.comboBoxDomain.SelectedItem;
                }
                if (domain != null)
                {
                  // Domain is specified in combobox
                  try
                  {
                    string domainString;
                    string username;
                    if ((dialog.textBoxUser.Text.IndexOf("@") < 0) && (dialog.textBoxUser.Text.IndexOf("\\") < 0))
                    {
                      // Comcbobox domain is not local domain of local computer
                      // Determine domain suggestions for user logon
                      if (domain.DnsDomainName.EndsWith("(local)"))
                      {
                        domainString = Environment.MachineName;
                        imp = (new ImpersonateUser(dialog.textBoxUser.Text, dialog.textBoxPassword.Text));
                      }
                      else
                      {
                        domainString = domain.DnsDomainName;
                        imp = (new ImpersonateUser(dialog.textBoxUser.Text + "@" + domain.DnsDomainName, dialog.textBoxPassword.Text));
                      }
                      username = dialog.textBoxUser.Text;
                    }
                    else
                    {
                      bool hasbeenremoved;
                      // A qualified name: the helper splits off the domain part. When
                      // hasbeenremoved is false, that part is compared case-insensitively with
                      // each listed item's NetbiosDomainName. The first match replaces it with the
                      // DNS name and rebuilds username as user@DNS.
                      domainString = CommonHelper.Helper.HelperUser.GetDomainWithoutUser(dialog.textBoxUser.Text, out hasbeenremoved);
                      username = dialog.textBoxUser.Text;

                      // Is it a netbios domain?
                      if (!hasbeenremoved)
                      {
                        foreach (CommonHelper.Win32API.DsDomainTrust d in dialog.comboBoxDomain.Items)
                        {
                          if (string.Compare(d.NetbiosDomainName, domainString, true) == 0)
                          {
                            domainString = d.DnsDomainName;
                            username = CommonHelper.Helper.HelperUser.GetUserWithoutDomain(username) + "@" + domainString;
                            break;
                          }
                        }
                      }
                      else
                      {
                        // Is it a local logon?
                        if (domainString.ToLower().EndsWith("domain.local"))
                        {
                          domainString = System.Environment.MachineName;
                          username = HelperUser.GetUserWithoutDomain(username);
                        }
                      }
                      // Test logon with provided credentials
                      imp = (new ImpersonateUser(username, dialog.textBoxPassword.Text));
                      // Once the impersonation object is built, only the bare user name is kept,
                      // so the identity stores user and domain separately.
                      username = HelperUser.GetUserWithoutDomain(username);
                    }

                    // Impersonation is active while the identity is built and
                    // vSecureIT2.Initialize runs, and Undo reverts it afterwards. The principal is
                    // installed on the thread only after that.
                    imp.Impersonate();
                    identity = new vCCIdentity(vCCAuthType.Windows, true, username, domainString, dialog.textBoxPassword.Text);
                    principal = new vCCPrincipal(identity);
                    vSecureIT2.Initialize();
                    imp.Undo();

                    System.Threading.Thread.CurrentPrincipal = principal;
                  }
                  catch (Exception ex)
                  {
                    // Any failure in this block, such as a rejected logon, is logged and the
                    // application restarts. The untrusted branch below only logs.
                    MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.LoginMethod_ChangeMode_Error, ex);
                    RestartApp();
                    return;
                  }
                }
                else
                {
                  // Use untrusted logon without domain in combobox (just provided with username in dialog itself
                  try
                  {
                    // The domain starts as the typed combobox text. A qualified user name replaces
                    // it. Example: a name of the form "DOMAIN\admin" is split by the helpers into
                    // a domain part and username "admin".
                    string username = dialog.textBoxUser.Text;
                    string domainString = dialog.comboBoxDomain.Text;

                    // Do we have a fully qualified logon - user@domain oder domain\user?
                    if (username.IndexOf("@") > -1 || username.IndexOf("\\") > -1)
                    {
                      bool hasbeenremoved;
                      domainString = CommonHelper.Helper.HelperUser.GetDomainWithoutUser(username, out hasbeenremoved);
                      username = CommonHelper.Helper.HelperUser.GetUserWithoutDomain(username);
                    }

                    IdentityReferenceCollection groups;
                    // Looks up the user's SID and group list with the entered credentials. A
                    // failure throws to the catch below, which logs and returns without
                    // restarting.
                    byte[] sid = CommonHelper.Helper.DirectoryHelper.GetSIDForUser(domainString, username, dialog.textBoxPassword.Text, out groups);

                    identity = new vCCIdentity(vCCAuthType.Windows, true, username, domainString, dialog.textBoxPassword.Text);
                    // The string form of the SID goes into the principal and UserLogin.LastSid.
                    // The raw bytes go to InitializeUntrustedUser.
                    principal = new vCCPrincipal(identity, CommonHelper.Helper.Win32API.ConvertByteToStringSid(sid), groups);
                    UserLogin.LastSid = CommonHelper.Helper.Win32API.ConvertByteToStringSid(sid);
                    vSecureIT2.InitializeUntrustedUser(sid);
                    System.Threading.Thread.CurrentPrincipal = principal;
                  }
                  catch (Exception ex)
                  {
                    MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.LoginMethod_ChangeMode_Error, ex);
                    return;
                  }
                }
              }
              // Get internal user and set principal and identity
              ChangeLoginUserResult result = DataAccessor.ChangeLoginUser(identity.FullName, principal, false);

              // AlreadyExists shows a message and returns with no restart. FailureUnknown
              // restarts. Any other result records the user id and clears UPConfig, which only the
              // internal-login branch fills.
              if (result == ChangeLoginUserResult.AlreadyExists)
              {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Key, Properties.Resources.UserUpdate_Title, Properties.Resources.UserUpdate_AlreadyExists, eTaskDialogButton.Ok));
                return;
              }
              else if (result == ChangeLoginUserResult.FailureUnknown)
              {
                RestartApp();
                return;
              }
              else
              {
                DataAccessor.SetUserIdByName(identity.FullName);
                InternalSettings dataInternal = ConfigDataAccessor.InternalSettings;
                dataInternal.UPConfig = string.Empty;
                ConfigDataAccessor.InternalSettings = dataInternal;
              }
            }
            else if (val == vCCAuthType.LoginOwn)
            {
              // Internal login: the dialog supplies the user name and password, and no principal
              // is passed to ChangeLoginUser.
              DialogChangeLoginUser dialog = new DialogChangeLoginUser(val);
              if (dialog.ShowDialog() != DialogResult.OK)
              {
                return;
              }
              // Get internal user and set principal and identity
              ChangeLoginUserResult result = DataAccessor.ChangeLoginUser(dialog.Username, null, true);
              if (result == ChangeLoginUserResult.AlreadyExists)
              {
                TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Key, Properties.Resources.UserUpdate_Title, Properties.Resources.UserUpdate_AlreadyExists, eTaskDialogButton.Ok));
                return;
              }
              else if (result == ChangeLoginUserResult.FailureUnknown)
              {
                RestartApp();
                return;
              }
              else
              {
                DataAccessor.SetUserIdByName(dialog.Username);
                // InitializeWithUserPwd runs before SetClearTextPassword. The bytes it returns are
                // Base64-encoded into UPConfig.
                vSecureIT2.InitializeWithUserPwd(dialog.Username, dialog.Password);
                InternalSettings dataInternal = ConfigDataAccessor.InternalSettings;
                dataInternal.UPConfig = Convert.ToBase64String(vSecureIT2.SetClearTextPassword(dialog.Username));
                ConfigDataAccessor.InternalSettings = dataInternal;
                // The domain is cleared because this login carries none.
                ProfileAccessor.Profile.LastLoginDomain = string.Empty;
                // The saved profile records the internal login type and a non-integrated logon
                // together with the internal user name.
                ProfileAccessor.Profile.LastLoginType = (int)vCCAuthType.LoginOwn;
                ProfileAccessor.Profile.LastLoginUsername = dialog.Username;
                ProfileAccessor.Profile.LastLoginIntegrated = false;
              }
            }
            // Reached only after a successful Windows or internal change. ChangeLoginPwdAfter,
            // saving the profile and RestartApp then run in this order.
            DataAccessor.ChangeLoginPwdAfter();
            ProfileAccessor.SaveProfile();
            RestartApp();
          }
          catch (Exception ex)
          {
            // Anything thrown and not handled inside the branches is logged under the change
            // title, followed by a restart.
            MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.LoginMethod_ChangeTitle, Properties.Resources.LoginMethod_ChangeMode_Error, ex);
            RestartApp();
          }
        }
      }
      // Restore checked states of buttons with values from DataAccessor
      else
      {
        // Reached only when the requested method equals the current one, so the clicked button's
        // check state is put back.
        SetLoginMethodButtons();
      }
    }

    /// <summary>
    /// Checks exactly one of the two buttons: internal user for LoginOwn, and the Windows account
    /// for every other type, UserUnknown included. This matches how ChangeLoginMethod treats
    /// UserUnknown.
    /// </summary>
    private void SetLoginMethodButtons()
    {
      buttonItemLoginTypeWindowsAccount.Checked = false;
      buttonItemLoginTypeInternalUser.Checked = false;
      if (((vCCIdentity)CloudAdminAPI.User.vCCUser.GetUserIdentity()).vCCAuthType == vCCAuthType.LoginOwn)
      {
        buttonItemLoginTypeInternalUser.Checked = true;
      }
      else
      {
        buttonItemLoginTypeWindowsAccount.Checked = true;
      }
    }

    /// <summary>
    /// The log and history commands below only forward to the matching Show methods.
    /// </summary>
    private void commandChangeLog_Executed(object sender, EventArgs e)
    {
      ShowChangeLog();
    }

    private void commandSecurityLog_Executed(object sender, EventArgs e)
    {
      ShowSecurityLog();
    }

    private void commandErrorLog_Executed(object sender, EventArgs e)
    {
      ShowErrorLog();
    }

    private void commandConnectionHistory_Executed(object sender, EventArgs e)
    {
      ShowHistory();
    }

    private void commandQuickConnect_Executed(object sender, EventArgs e)
    {
      ShowQuickConnect();
    }

    private void commandLogbook_Executed(object sender, EventArgs e)
    {
      ShowLogbook();
    }

    private void commandHelp_Executed(object sender, EventArgs e)
    {
      HelpFileCaller.OpenHelpFile();
    }

    private void buttonItemSupport_Click(object sender, EventArgs e)
    {
      // Support and license pages open in a docked tab through OpenUrlInTab.
      OpenUrlInTab(Properties.Resources.SupportForumUrl, Properties.Resources.SupportForumTitle);
    }

    private void buttonItemOrderLicense_Click(object sender, EventArgs e)
    {
      OpenUrlInTab(Properties.Resources.OrderLicenseUrl, Properties.Resources.OrderLicenseTitle);
    }

    private void buttonItemCheckForUpdates_Click(object sender, EventArgs e)
    {
      CheckUpdate();
    }

    /// <summary>
    /// Downloads a string from the configured UpdateLinkUrl and opens that string itself as the
    /// page address. A download failure shows the update-check-failed dialog. Errors inside
    /// OpenUrlInTab never reach this catch, because that method handles its own exceptions.
    /// </summary>
    private void OpenUpdateLink()
    {
      try
      {
        WebClient client = new WebClient();
        string res = client.DownloadString(Properties.Settings.Default.UpdateLinkUrl);
        OpenUrlInTab(res, Properties.Resources.UpdateAvailableTitle);
      }
      catch (Exception)
      {
        TaskDialog.Show(this, new TaskDialogInfo("Northwind Console", eTaskDialogIcon.Key, Properties.Resources.UpdateCheckFailedTitle, Properties.Resources.UpdateCheckFailedDetails, eTaskDialogButton.Ok));
      }
    }

    /// <summary>
    /// Builds a web-browser connection shown as an auto-sized tab in the dock manager. It is tied
    /// to the fixed ID_FOR_INTERNAL_HELPLINKS item id rather than a real tree item, with the title
    /// as its text. Any exception while building or connecting is swallowed, so a failed page open
    /// shows nothing.
    /// </summary>
    private void OpenUrlInTab(string url, string title)
    {
      try
      {
        ConnectionParameter parameter = new ConnectionParameter();
        parameter.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.WebBrowser;
        parameter.ConnectionProperties = new ConnectionProperties() { Destination = url };
        parameter.BaseItem = new CloudAdminAPI.DataObjects.BaseItem() { ItemId = ConnectionManager.ID_FOR_INTERNAL_HELPLINKS, Text = title };
        parameter.DisplayProperties = new DisplayProperties() { ShowInTab = true, AutoSize = true };
        parameter.ConnPlace = CloudAdminAPI.DataObjects.ConnectionPlace.DockManager;
        // SpecialParameters may be null on a new parameter object, so the dictionary is created
        // before the key is added.
        if (parameter.SpecialParameters == null)
        {
          parameter.SpecialParameters = new Dictionary<string, object>();
        }
        parameter.SpecialParameters.Add("IgnoreJavaScriptErrors", true);
        ConnectionManagerAccessor.ConnectionManager.Connect(parameter);
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Each protection button returns at once when its mode is already active. ChangeProtectionMode
    /// makes the same comparison again.
    /// </summary>
    private void buttonItemProtModeEnvironmentPwd_Click(object sender, EventArgs e)
    {
      if (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.CustomPwd)
      {
        return;
      }
      ChangeProtectionMode(EnvironmentProtectionTypes.CustomPwd);
    }

    private void buttonItemProtModeWindowsAccount_Click(object sender, EventArgs e)
    {
      if (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.UserAccount)
      {
        return;
      }
      ChangeProtectionMode(EnvironmentProtectionTypes.UserAccount);
    }

    private void buttonItemProtModeUsernamePwd_Click(object sender, EventArgs e)
    {
      if (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.UserPassword)
      {
        return;
      }
      ChangeProtectionMode(EnvironmentProtectionTypes.UserPassword);
    }

    private void buttonItemProtModeStandardPwd_Click(object sender, EventArgs e)
    {
      if (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.StandardPwd)
      {
        return;
      }
      ChangeProtectionMode(EnvironmentProtectionTypes.StandardPwd);
    }

    /// <summary>
    /// When leaving CustomPwd, the environment password is cleared first. UserAccount and
    /// StandardPwd only reinitialize vSecureIT2 and store an empty ProtectionInfo. UserPassword and
    /// CustomPwd ask for a non-empty password and store an encoded check value. Example:
    /// StandardPwd to CustomPwd asks for a password, initializes with it, stores the check value
    /// and sets it as the environment password.
    /// </summary>
    private void ChangeProtectionMode(EnvironmentProtectionTypes val)
    {
      EnvironmentProtectionTypes oldVal = EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection;
      if (oldVal != val)
      {
        if (TaskDialog.Show(this, new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Key, Properties.Resources.ChangeProtectionMethod_Title, Properties.Resources.ChangeProtectionMethod_Question, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
        {
          try
          {
            // Stays empty unless a password-based mode fills it below.
            string pwdByteArray = string.Empty;
            if (!DataAccessor.ChangeLoginPwdBefore())
            {
              return;
            }
            if (oldVal == EnvironmentProtectionTypes.CustomPwd)
            {
              DataAccessor.ChangeEnvPassword(string.Empty);
            }
            if (val == EnvironmentProtectionTypes.UserAccount)
            {
              vSecureIT2.Initialize();
            }
            else if (val == EnvironmentProtectionTypes.StandardPwd)
            {
              vSecureIT2.InitializeWithStandardPwd();
              pwdByteArray = string.Empty;
            }
            else if (val == EnvironmentProtectionTypes.UserPassword || val == EnvironmentProtectionTypes.CustomPwd)
            {
              CloudAdminCommon.Dialogs.DialogChangePwd pwd = new CloudAdminCommon.Dialogs.DialogChangePwd();
              pwd.AllowEmptyPwd = false;
              if (pwd.ShowDialog() != DialogResult.OK)
              {
                // Cancelling the password dialog returns before any setting is written or the
                // application restarts.
                return;
              }
              vSecureIT2.InitializeWithPwd(pwd.NewPassword);
              // A fixed marker string goes through SetClearTextPassword under the new password,
              // and its Base64 form becomes ProtectionInfo.
              pwdByteArray = Convert.ToBase64String(vSecureIT2.SetClearTextPassword("MyPwdCheck"));
              if (val == EnvironmentProtectionTypes.CustomPwd)
              {
                DataAccessor.ChangeEnvPassword(pwd.NewPassword);
              }
            }

            DataAccessor.ChangeLoginPwdAfter();
            // The mode is written to both InternalSettings and EnvironmentSettings. Each settings
            // object is read, changed and assigned back through the accessor's setter.
            InternalSettings dataInternal = ConfigDataAccessor.InternalSettings;
            dataInternal.ProtectionType = val;
            dataInternal.ProtectionInfo = pwdByteArray;
            ConfigDataAccessor.InternalSettings = dataInternal;
            EnvironmentSettings dataEnvironment = ConfigDataAccessor.EnvironmentSettings;
            dataEnvironment.ProtectionMode = val;
            ConfigDataAccessor.EnvironmentSettings = dataEnvironment;

            // Update Environment
            EnvironmentData data = EnvironmentAccessor.CurrentEnvironment;
            // The environment entry is removed and re-added carrying the new protection, and
            // CurrentEnvironment is updated directly as well.
            EnvironmentAccessor.RemoveEnvironment(data);
            data.EnvironmentProtection = val;
            EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection = val;
            EnvironmentAccessor.AddEnvironment(data);

            RestartApp();
          }
          catch (Exception ex)
          {
            // A failure is logged without a restart and falls through to the button resync below.
            MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.ChangeProtectionMethod_Error, ex);
          }
        }
      }
      // Restore checked states of buttons with values from DataAccessor
      SetProtectionModeButtons();
    }

    /// <summary>
    /// Each button mirrors one mode. A mode outside these four leaves all of them unchecked.
    /// </summary>
    private void SetProtectionModeButtons()
    {
      EnvironmentProtectionTypes val = EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection;
      buttonItemProtModeEnvironmentPwd.Checked = val == EnvironmentProtectionTypes.CustomPwd;
      buttonItemProtModeWindowsAccount.Checked = val == EnvironmentProtectionTypes.UserAccount;
      buttonItemProtModeUsernamePwd.Checked = val == EnvironmentProtectionTypes.UserPassword;
      buttonItemProtModeStandardPwd.Checked = val == EnvironmentProtectionTypes.StandardPwd;
    }

    private void buttonItemResetQuickConnect_Click(object sender, EventArgs e)
    {
      if (TaskDialog.Show(this, new TaskDialogInfo("Northwind Console", eTaskDialogIcon.Key, Properties.Resources.ResetQuickConnectTitle, Properties.Resources.ResetQuickConnectDetails, eTaskDialogButton.Yes | eTaskDialogButton.No)) ==
        eTaskDialogResult.Yes)
      {
        InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;
        // Clears the stored quick-connect list and writes it back. The open quick-connect control,
        // if one was created, has its history reset too.
        internalSettings.QuickConnectItems.Clear();
        ConfigDataAccessor.InternalSettings = internalSettings;
        if (m_QuickConnectControl != null)
        {
          m_QuickConnectControl.ResetHistory();
        }
      }
    }

    private void buttonItemDefaultProperties_Click(object sender, EventArgs e)
    {
      // Opens the properties dialog on the fixed default-connection id, so it edits the default
      // properties.
      CustomPropertiesDialog dialog = new CustomPropertiesDialog(DataAccessor.ID_DEFAULT_CONNECTION);
      dialog.UseAsDefaultProperties = true;
      dialog.ShowDialog(this);
      // Runs whatever the dialog result was, so the cached defaults reflect anything saved in the
      // dialog.
      DataAccessor.ReadAndCacheDefaultParameters();
    }

    #endregion Additional

  }
}
