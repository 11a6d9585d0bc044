/*
 * Update checks, menu and toolbar command routing, window rotation and docking layout save/restore
 * for the main console form. CheckForUpdate starts a background check that compares a server news
 * id and version with the stored profile and the running assembly, then offers a download dialog
 * when it completes; CheckUpdate does the same version comparison on demand and reports every
 * outcome. Most click handlers forward to shared commandX_Executed methods with null arguments.
 * WndProc turns Win32 activation messages into ApplicationActivated/ApplicationDeactivated events
 * and passes message 537 to client controls. A timer cycles the active docked window, and
 * SetDockingLayout restores a saved layout plus the connections to reopen.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using DevComponents.DotNetBar;
using CloudAdminCommon.Interfaces;
using CloudAdminAPI.Access;

namespace CloudAdminConsole
{
  public partial class MainForm
  {
    /// <summary>
    /// Automatic check: it runs only when the profile enables it and the configuration reports that
    /// a check is possible.
    /// </summary>
    private void CheckForUpdate()
    {
      if (ProfileAccessor.Profile.CheckForUpdates)
      {
        if (ConfigDataAccessor.UpgradeCheckPossible())
        {
          // The network calls run in DoWork off the calling thread; the dialogs are shown in
          // RunWorkerCompleted.
          BackgroundWorker bgw = new BackgroundWorker();
          bgw.DoWork += new DoWorkEventHandler(updateCheckBgw_DoWork);
          bgw.RunWorkerCompleted += new RunWorkerCompletedEventHandler(updateCheckBgw_RunWorkerCompleted);
          // The worker's argument carries the last stored news id; DoWork fills in the rest of
          // this object and returns it as e.Result.
          bgw.RunWorkerAsync(new NewsUpdateInfo(ProfileAccessor.Profile.LastNewsUpdateId));
        }
      }
    }

    /// <summary>
    /// Reads the NewsUpdateInfo produced by DoWork and offers the download when UpdateAvailable is
    /// set.
    /// </summary>
    private void updateCheckBgw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
      NewsUpdateInfo newsInfo = (NewsUpdateInfo)e.Result;
      
      // The time of the check is saved as a tick count string whatever the result, including when
      // the check failed.
      ProfileAccessor.Profile.LastNewsUpdateDate = DateTime.Now.Ticks.ToString();

      if (newsInfo.UpdateAvailable)
      {
        // The new news id is stored only when an update is offered, so an id whose version turned
        // out to be no newer is checked again next time.
        ProfileAccessor.Profile.LastNewsUpdateId = newsInfo.NewNewsId;

        // A release published after the licence's maintenance end gets a different message text;
        // both dialogs open the download link on Yes.
        if (newsInfo.PublishDate > ConfigDataAccessor.License.MaintenanceEnd)
        {
          if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Information,
            CloudAdminConsole.Properties.Resources.UpdateAvailableTitle,
            CloudAdminConsole.Properties.Resources.UpdateAvailableButNoMaintenance,
            eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
          {
            //open download link
            OpenUpdateLink();
          }
        }
        else
        {
          if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Information,
            CloudAdminConsole.Properties.Resources.UpdateAvailableTitle,
            CloudAdminConsole.Properties.Resources.UpdateAvailableQuestion,
            eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
          {
            //open download link
            OpenUpdateLink();
          }
        }                
      }
    }

    /// <summary>
    /// Never lets an exception escape: on failure it can log the error (if configured), then
    /// returns the same object with UpdateAvailable false and the old id.
    /// </summary>
    private void updateCheckBgw_DoWork(object sender, DoWorkEventArgs e)
    {
      NewsUpdateInfo info = (NewsUpdateInfo)e.Argument;
      
      try
      {
        int newsID; Version serverVersion; DateTime publishDate;
        // IsUpdateAvailable throws when the server's id is not an integer; that exception lands in
        // the catch below.
        bool updateAvailable = IsUpdateAvailable(info.OldNewsId, out newsID, out serverVersion, out publishDate);
        
        info.UpdateAvailable = updateAvailable;
        info.NewNewsId = newsID;
        info.PublishDate = publishDate;
        e.Result = info;
      }
      catch (Exception ex)
      {
        if(ConfigDataAccessor.UpgradeCheckShowError)
          MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.ErrorUpdateCheckFailed, ex);
        info.UpdateAvailable = false;
        info.NewNewsId = info.OldNewsId;
        e.Result = info;
      }      
    }

    private bool IsUpdateAvailable(int lastUpdateId, out int currentUpdateId, out Version serverVersion, out DateTime publishDate)
    {
      serverVersion = null;
      string data = string.Empty;

      // Defaults, so the out values are defined on every return path.
      currentUpdateId = lastUpdateId;
      publishDate = DateTime.MaxValue;

      // Request the version file from the provided URL.
      WebClient client = new WebClient();
      // The first download must be a plain integer news id.
      data = client.DownloadString(Properties.Settings.Default.UpdateCheckUrl);

      // TryParse sets currentUpdateId to 0 when it fails, so the id reported with the exception
      // path below is 0.
      if (Int32.TryParse(data, out currentUpdateId))
      {
        // An id equal to or below the stored one means nothing new has been announced, and the
        // version files are not fetched.
        if (currentUpdateId > lastUpdateId)
        {
          string vKey = Properties.Settings.Default.UpdateLatestVersionUrl;
          string vpubDate = Properties.Settings.Default.UpdateLatestVersionPublishDate;

          try
          {
            // Two more downloads: the version string and its publish date.
            string rawVersion = client.DownloadString(vKey);
            string rawPubDate = client.DownloadString(vpubDate);

            // Version throws on a malformed string; that and any download or date error are caught
            // below, and the method returns false.
            Version tmpNewVersion = new Version(rawVersion); 
            serverVersion = tmpNewVersion;
            // The publish date must be exactly day.month.four-digit year, parsed with the
            // invariant culture.
            publishDate = DateTime.ParseExact(rawPubDate, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture);

            Version currentVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
            // Version.CompareTo compares major, minor, build and revision in order; only a
            // positive result means the server version is newer.
            int version = serverVersion.CompareTo(currentVersion);
            if (version == 0)
            {
              return false;
            }
            else if (version < 0)
            {
              return false;
            }
            else if (version > 0)
            {
              return true;
            }
          }
          catch (Exception)
          {
          }
          return false;
        }
        else
        {
          // no update available
          return false;
        }
      }
      else
      {
        // The raw server reply is put into the exception text so the logged error shows what was
        // received.
        throw new Exception(@"Bad Data returned from Server. Data returned: """ + data + @"""");
      }      
    }

    /// <summary>
    /// Manual check, run on the calling thread. It skips the news id and compares the server
    /// version directly, showing a dialog for every outcome: failure, same version, older server
    /// version, or an update.
    /// </summary>
    private void CheckUpdate()
    {      
      Version currentVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
      string newVersion = string.Empty;
      string newPubDate = string.Empty;
      DateTime publishDate = DateTime.MaxValue;

      // Request the version file from the provided URL.
      try
      {
        // A failed download of either file shows the failure dialog and ends the method.
        WebClient client = new WebClient();
        newVersion = client.DownloadString(Properties.Settings.Default.UpdateLatestVersionUrl); //URL OF THE VERSION FILE
        newPubDate = client.DownloadString(Properties.Settings.Default.UpdateLatestVersionPublishDate);
      }
      catch (Exception)
      {
        TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            CloudAdminConsole.Properties.Resources.UpdateCheckFailedTitle,
            CloudAdminConsole.Properties.Resources.UpdateCheckFailedDetails,
            eTaskDialogButton.Ok));
        return;
      }

      // If we are able to successfully retrieve the data and actually received a valid version, notify the user of the update.
      try
      {
        // Parse errors in the version or date also show the failure dialog, in the catch at the
        // end.
        Version serverVersion = new Version(newVersion);
        publishDate = DateTime.ParseExact(newPubDate, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture);

        //Check currentVersion against Version served by the UpdateURL
        int version = serverVersion.CompareTo(currentVersion);
        if (version == 0)
        {          
          // No update is available 
          TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            Properties.Resources.NoUpdateAvailableTitle,
            Properties.Resources.NoUpdateAvailableDetails,
            eTaskDialogButton.Ok));
        }
        else if (version < 0)
        {
          // The version that is served up is older than the version currently being used by the user... not likely but possible
          TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            Properties.Resources.UpdateUsingNewerVersionTitle,
            Properties.Resources.UpdateUsingNewerVersionDetails,
            eTaskDialogButton.Ok));
        }
        else if (version > 0)
        {
          // Same maintenance-end split as in the automatic check.
          if (publishDate > ConfigDataAccessor.License.MaintenanceEnd)
          {
            if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            Properties.Resources.UpdateAvailableTitle,
            Properties.Resources.UpdateAvailableButNoMaintenance,
            eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
            {
              //open download link
              OpenUpdateLink();
            }
          }
          else
          {
            if (TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            Properties.Resources.UpdateAvailableTitle,
            Properties.Resources.UpdateAvailableQuestion,
            eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
            {
              //open download link
              OpenUpdateLink();
            }
          }        
        }
      }
      catch (Exception)
      {
        TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Exclamation,
            CloudAdminConsole.Properties.Resources.UpdateCheckFailedTitle,
            CloudAdminConsole.Properties.Resources.UpdateCheckFailedDetails,
            eTaskDialogButton.Ok));
      }
    }

    //Right click menu

    private void toolStripMenuItemExit_Click(object sender, EventArgs e)
    {
      // Closing the environment decides whether the app actually exits; see ExitApp.
      ExitApp();
    }

    private void toolStripMenuItemOpen_Click(object sender, EventArgs e)
    {
      // Reuses the tray icon's double-click handler, which therefore receives null sender and
      // args.
      notifyIcon1_DoubleClick(null, null);
    }

    /// <summary>
    /// Restarts only if CloseCurrentEnvironment returns true, waiting one second first; any
    /// exception ends the attempt with no message.
    /// </summary>
    public void RestartApp()
    {
      try
      {
        if (CloseCurrentEnvironment())
        {
          System.Threading.Thread.Sleep(1000);
          Application.Restart();
        }
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Exits only if CloseCurrentEnvironment returns true; any exception is swallowed and the app
    /// keeps running.
    /// </summary>
    public void ExitApp()
    {
      try
      {
        if (CloseCurrentEnvironment())
        {
          Application.Exit();
        }
      }
      catch (Exception)
      {
      }
    }

    public List<Guid> GetAssignedGroupsForCurrentUser()
    {
      return DataAccessor.AssignedGroups;
    }

    private void buttonItemCheckDuplicateSettings_Click(object sender, EventArgs e)
    {
      // The wizard is shown modally with this form as its owner.
      CloudAdminUI.Dialogs.OptimizerWizard o = new CloudAdminUI.Dialogs.OptimizerWizard();
      o.ShowDialog(this);
    }

    /// <summary>
    /// Builds a comma-separated list of the names of the user's assigned groups. Example: groups
    /// named A and B give "A, B". Ids that SecurityGroupGet cannot resolve are skipped, and a null
    /// list leaves the text empty.
    /// </summary>
    private void buttonItemAssignedSecurityGroups_Click(object sender, EventArgs e)
    {
      string groups = string.Empty;
      if (DataAccessor.AssignedGroups != null)
      {
        foreach (Guid groupId in DataAccessor.AssignedGroups)
        {
          SecurityGroup group = DataAccessor.SecurityGroupGet(groupId);
          if (group != null)
          {
            // A separator goes in only once a name is already present, so there is no leading
            // comma.
            if (!string.IsNullOrEmpty(groups))
            {
              groups += ", ";
            }
            groups += group.Groupname;
          }
        }
      }

      TaskDialog.Show(this, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Information2,
          Properties.Resources.AssignedSecurityGroupsHeader, CloudAdminConsole.Properties.Resources.AssignedSecurityGroupsDetails + Environment.NewLine + Environment.NewLine + groups,
          eTaskDialogButton.Ok));
    }

    /// <summary>
    /// Opens the local release notes HTML file, from a ReleaseNotes folder under the startup path,
    /// as an internal web link in a new docked tab.
    /// </summary>
    private void buttonItemReleaseNotes_Click(object sender, EventArgs e)
    {
      ConnectionParameter conData = new ConnectionParameter();
      conData.BaseItem = new CloudAdminAPI.DataObjects.BaseItem();
      conData.BaseItem.Text = Properties.Resources.ReleaseNotesDisplayname;
      // The ItemId marks this as an internal web link, not a stored connection item.
      conData.BaseItem.ItemId = ConnectionManager.ID_FOR_INTERNAL_WEBLINKS;
      conData.ConnectionProperties = new ConnectionProperties();
      conData.ConnectionProperties.Destination = Path.Combine(Path.Combine(Application.StartupPath, "ReleaseNotes"), CloudAdminConsole.Properties.Resources.ReleaseNotesFilename);
      conData.ConnectionProperties.Protocol = ConnectionProtocols.Html;
      conData.DisplayProperties = new DisplayProperties();
      conData.DisplayProperties.ConnectionPlace = ConnectionPlace.NewSandDockSection;
      conData.DisplayProperties.ShowInTab = true;
      conData.DisplayProperties.AutoSize = true;
      // The connection place is set both on DisplayProperties and on the parameter itself.
      conData.ConnPlace = ConnectionPlace.NewSandDockSection;
      ConnectionManagerAccessor.ConnectionManager.Connect(conData);
    }

    /// <summary>
    /// Same as the release notes handler, but opens the history file and uses its display name.
    /// </summary>
    private void buttonItemReleaseNotesHistory_Click(object sender, EventArgs e)
    {
      ConnectionParameter conData = new ConnectionParameter();
      conData.BaseItem = new CloudAdminAPI.DataObjects.BaseItem();
      conData.BaseItem.Text = Properties.Resources.ReleaseNotesHistoryDisplayname;
      conData.BaseItem.ItemId = ConnectionManager.ID_FOR_INTERNAL_WEBLINKS;
      conData.ConnectionProperties = new ConnectionProperties();
      conData.ConnectionProperties.Destination = Path.Combine(Path.Combine(Application.StartupPath, "ReleaseNotes"), CloudAdminConsole.Properties.Resources.ReleaseNotesHistoryFilename);
      conData.ConnectionProperties.Protocol = ConnectionProtocols.Html;
      conData.DisplayProperties = new DisplayProperties();
      conData.DisplayProperties.ConnectionPlace = ConnectionPlace.NewSandDockSection;
      conData.DisplayProperties.ShowInTab = true;
      conData.DisplayProperties.AutoSize = true;
      conData.ConnPlace = ConnectionPlace.NewSandDockSection;
      ConnectionManagerAccessor.ConnectionManager.Connect(conData);
    }

    // Menubar buttons

    private void buttonItemProperties_Click(object sender, EventArgs e)
    {
      // The menu, toolbar and context buttons below each forward to a shared command handler with
      // null sender and args, so those handlers must not read them.
      commandProperties_Executed(null, null);
    }

    private void buttonItemBarEdit_Click(object sender, EventArgs e)
    {
      commandProperties_Executed(null, null);
    }

    private void buttonItemBarDelete_Click(object sender, EventArgs e)
    {
      commandDelete_Executed(null, null);
    }

    private void buttonItemDelete_Click(object sender, EventArgs e)
    {
      commandDelete_Executed(null, null);
    }

    private void buttonItemCut_Click(object sender, EventArgs e)
    {
      commandCut_Executed(null, null);
    }

    private void buttonItemBarCut_Click(object sender, EventArgs e)
    {
      commandCut_Executed(null, null);
    }

    private void buttonItemCopy_Click(object sender, EventArgs e)
    {
      commandCopy_Executed(null, null);
    }

    private void buttonItemBarCopy_Click(object sender, EventArgs e)
    {
      commandCopy_Executed(null, null);
    }

    private void buttonItemPaste_Click(object sender, EventArgs e)
    {
      commandPaste_Executed(null, null);
    }

    private void buttonItemBarPaste_Click(object sender, EventArgs e)
    {
      commandPaste_Executed(null, null);
    }

    private void buttonItemImport_Click(object sender, EventArgs e)
    {
      commandImport_Executed(null, null);
    }

    private void buttonItemBarImport_Click(object sender, EventArgs e)
    {
      commandImport_Executed(null, null);
    }

    private void buttonItemExport_Click(object sender, EventArgs e)
    {
      commandExport_Executed(null, null);
    }

    private void buttonItemBarExport_Click(object sender, EventArgs e)
    {
      commandExport_Executed(null, null);
    }

    private void buttonItemRefreshAll_Click(object sender, EventArgs e)
    {
      commandRefresh_Executed(null, null);
    }

    private void buttonItemBarRefresh_Click(object sender, EventArgs e)
    {
      commandRefresh_Executed(null, null);
    }

    private void buttonItemOnlineHelp_Click(object sender, EventArgs e)
    {
      commandHelp_Executed(null, null);
    }

    private void buttonItemBarHelp_Click(object sender, EventArgs e)
    {
      commandHelp_Executed(null, null);
    }

    private void buttonItemOffline2_Click(object sender, EventArgs e)
    {
      commandOffline_Executed(null, null);
    }

    private void buttonItemOffline_Click(object sender, EventArgs e)
    {
      commandOffline_Executed(null, null);
    }

    private void buttonItemQuickConnect_Click(object sender, EventArgs e)
    {
      commandQuickConnect_Executed(null, null);
    }

    private void buttonItemToolbarQuickConnect_Click(object sender, EventArgs e)
    {
      commandQuickConnect_Executed(null, null);
    }

    private void buttonItemToolbarFind_Click(object sender, EventArgs e)
    {
      commandFind_Executed(null, null);
    }

    private void buttonItemFind_Click(object sender, EventArgs e)
    {
      commandFind_Executed(null, null);
    }

    private void buttonItemErrorLog_Click(object sender, EventArgs e)
    {
      commandErrorLog_Executed(null, null);
    }

    private void buttonItemToolbarErrorLog_Click(object sender, EventArgs e)
    {
      commandErrorLog_Executed(null, null);
    }

    private void buttonItemToolbarChangeLog_Click(object sender, EventArgs e)
    {
      commandChangeLog_Executed(null, null);
    }

    private void buttonItemChangeLog_Click(object sender, EventArgs e)
    {
      commandChangeLog_Executed(null, null);
    }

    private void buttonItemToolbarSecurityLog_Click(object sender, EventArgs e)
    {
      commandSecurityLog_Executed(null, null);
    }

    private void buttonItemSecurityLog_Click(object sender, EventArgs e)
    {
      commandSecurityLog_Executed(null, null);
    }

    private void buttonItemToolbarConnectionHistory_Click(object sender, EventArgs e)
    {
      commandConnectionHistory_Executed(null, null);
    }

    private void buttonItemWindowConnectionHistory_Click(object sender, EventArgs e)
    {
      commandConnectionHistory_Executed(null, null);
    }

    private void buttonItemToolbarLogbook_Click(object sender, EventArgs e)
    {
      commandLogbook_Executed(null, null);
    }

    private void buttonItemWindowLogbook_Click(object sender, EventArgs e)
    {
      commandLogbook_Executed(null, null);
    }

    private void buttonItemContextProperties_Click(object sender, EventArgs e)
    {
      commandProperties_Executed(null, null);
    }

    private void buttonItemContextImport_Click(object sender, EventArgs e)
    {
      commandImport_Executed(null, null);
    }

    private void buttonItemContextExport_Click(object sender, EventArgs e)
    {
      commandExport_Executed(null, null);
    }

    private void buttonItemContextPaste_Click(object sender, EventArgs e)
    {
      commandPaste_Executed(null, null);
    }

    private void buttonItemContextCopy_Click(object sender, EventArgs e)
    {
      commandCopy_Executed(null, null);
    }

    private void buttonItemContextCut_Click(object sender, EventArgs e)
    {
      commandCut_Executed(null, null);
    }

    private void buttonItemContextDelete_Click(object sender, EventArgs e)
    {
      commandDelete_Executed(null, null);
    }

    private void buttonItemContextRename_Click(object sender, EventArgs e)
    {
      commandRename_Executed(null, null);
    }

    /// <summary>
    /// Toggles the Del key on the toolbar delete button. Adding is guarded by Contains so Del is
    /// never added twice. Turning it off clears the button's whole Shortcuts collection, so any
    /// other shortcut there is removed too.
    /// </summary>
    public void SetDelShortcut(bool on)
    {
      if (on)
      {
        if (!buttonItemBarDelete.Shortcuts.Contains(eShortcut.Del))
        {
          buttonItemBarDelete.Shortcuts.Add(eShortcut.Del);
        }
      }
      else
      {
        if (buttonItemBarDelete.Shortcuts.Contains(eShortcut.Del))
        {
          buttonItemBarDelete.Shortcuts.Clear();
        }
      }
    }

    // Interface events

    public event EventHandler ApplicationActivated;

    public event EventHandler ApplicationDeactivated;

    /// <summary>
    /// The delegate is copied to a local first, so an unsubscribe between the null check and the
    /// call cannot leave a null to invoke.
    /// </summary>
    protected virtual void OnApplicationActivated(EventArgs e)
    {
      EventHandler handler = ApplicationActivated;
      if (handler != null)
      {
        handler(this, e);
      }
    }

    protected virtual void OnApplicationDeactivated(EventArgs e)
    {
      EventHandler handler = ApplicationDeactivated;
      if (handler != null)
      {
        handler(this, e);
      }
    }

    // We need to watch for the app activation message not the activated event.
    protected override void WndProc(ref Message m)
    {
      // WM_ACTIVATEAPP carries a nonzero WParam when the application is being activated and zero
      // when it is being deactivated.
      if (m.Msg == WM_ACTIVATEAPP)
      {
        if (m.WParam != IntPtr.Zero)
        {
          OnApplicationActivated(EventArgs.Empty);
        }
        else
        {
          OnApplicationDeactivated(EventArgs.Empty);
        }
      }

      // Forward the message to all client controls that handle window messages
      if (m.Msg == 537)
      {
        // Each open connection document whose client control implements
        // IClientControlHandleWindowMessages gets the message by reference before the form's own
        // processing.
        foreach (IConnectionDocument documnt in ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments)
        {
          if (documnt.ClientControl is IClientControlHandleWindowMessages)
          {
            ((IClientControlHandleWindowMessages)documnt.ClientControl).HandleWindowMessages(ref m);
          }
        }
      }
      // The base call always follows, so the form still processes every message normally.
      base.WndProc(ref m);
    }    

    #region Rotate Windows

    /// <summary>
    /// Toggles rotation. The profile interval is in seconds and the timer wants milliseconds: 5
    /// becomes 5000.
    /// </summary>
    private void buttonItemToolbarRotateWindows_Click(object sender, EventArgs e)
    {
      if (!timerRotateWindows.Enabled)
      {
        timerRotateWindows.Interval = ProfileAccessor.Profile.RotateInterval * 1000;
        timerRotateWindows.Start();
        buttonItemToolbarRotateWindows.Checked = true;
      }
      else
      {
        buttonItemToolbarRotateWindows.Checked = false;
        timerRotateWindows.Stop();
      }
    }

    /// <summary>
    /// Activates the next docked window before the active one in GetDockControls order, wrapping
    /// from index 0 to the last, and skips windows whose Guid is in STANDARD_WINDOWS_GUID.
    /// </summary>
    private void timerRotateWindows_Tick(object sender, EventArgs e)
    {
      //Select Next Control
      TD.SandDock.DockControl[] dockControls = sandDockManager1.GetDockControls();
      if (dockControls.Length > 0)
      {
        for (int i = dockControls.Length - 1; i >= 0; i--)
        {
          if (dockControls[i] == this.m_ActiveDockControl)
          {
            // Example with four controls and the active one at index 1: it tries 0, then 3, then
            // 2, and stops when it gets back to 1.
            int next_index = i;
            bool found = false;
            TD.SandDock.DockControl dockControl = null;
            do
            {
              next_index--;
              if (next_index < 0)
              {
                next_index = dockControls.Length - 1;
              }
              // After a full circle with no match it leaves the loop, so the current window stays
              // active.
              if (next_index == i)
              {
                break;
              }
              dockControl = dockControls[next_index];
              if (!STANDARD_WINDOWS_GUID.Contains(dockControl.Guid))
              {
                found = true;
              }
            } while (!found);
            // Activates the first match and returns, so only one window is activated per tick; if
            // the active control is not in the array, nothing changes.
            if (found && next_index != i)
            {
              dockControl.Activate();
              return;
            }
          }
        }
      }
    }

    #endregion

    #region Layout

    /// <summary>
    /// Returns the serialized docking layout that SetDockingLayout takes back.
    /// </summary>
    public string GetDockingLayout()
    {
      return this.sandDockManager1.GetLayout();
    }

    public string GetDotNetBarLayout()
    {
      return this.dotNetBarManager1.LayoutDefinition;
    }

    /// <summary>
    /// Stops rotation and unchecks the toolbar button; does nothing if the timer is already
    /// stopped.
    /// </summary>
    public void StopRotateWindows()
    {
      if (this.timerRotateWindows.Enabled)
      {
        timerRotateWindows.Stop();
        buttonItemToolbarRotateWindows.Checked = false;
      }
    }

    //Public for API to connect including the stored Settings for Auto-Get Environment settings!
    public void SetDockingLayout(string layoutXml, List<ConnStateParams> restoreConnections)
    {
      try
      {
        // The connections are copied into the field before SetLayout, so code run during layout
        // restore and the delayed connection start can read them.
        this.m_RestoreConnections = new List<ConnStateParams>();
        if (restoreConnections != null)
        foreach (ConnStateParams id in restoreConnections)
        {
          this.m_RestoreConnections.Add(id);
        }
        sandDockManager1.SetLayout(layoutXml);
        if (restoreConnections != null && restoreConnections.Count > 0)
        {
          // Delayed connections start only when there is at least one connection to restore.
          ConnectionManagerAccessor.ConnectionManager.StartDelayedConnections();
        }
      }
      catch (Exception ex)
      {
        // A layout that fails to load is reported as an error message and not rethrown.
        MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Properties.Resources.Error_Restore_DockingLayout, ex);
      }
      finally
      {
        // The finally block empties and nulls the field, so it holds entries only while this
        // method runs.
        this.m_RestoreConnections.Clear();
        this.m_RestoreConnections = null;
      }
    }

    #endregion

    /// <summary>
    /// Shared by the rotation interval buttons: it unchecks all four, checks the clicked one and
    /// saves its Tag as the interval in seconds. Tag must hold a boxed int or the cast throws.
    /// </summary>
    private void buttonItemRotateSec_Click(object sender, EventArgs e)
    {      
      if (sender is ButtonItem)
      {
        ButtonItem item = (ButtonItem)sender;
        buttonItemRotate1Sec.Checked = false;
        buttonItemRotate2Sec.Checked = false;
        buttonItemRotate5Sec.Checked = false;
        buttonItemRotate10Sec.Checked = false;
        item.Checked = true;
        ProfileAccessor.Profile.RotateInterval = (int)item.Tag;
        ProfileAccessor.SaveProfile();
      }
    }

    //View Menu

    private void buttonItemViews_Click(object sender, EventArgs e)
    {
      ShowLayoutsViews();
    }

    /// <summary>
    /// Does nothing when no navigation control has been created.
    /// </summary>
    public void CustomizeQuickSearchButtons()
    {
      if (this.m_NavigationControl != null)
      {
        this.m_NavigationControl.CustomizeButtons();
      }
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      // Disposes the designer's components container only when disposing is true, then runs the
      // base form cleanup.
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
  }
}
