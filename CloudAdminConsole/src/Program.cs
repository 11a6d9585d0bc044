/*
 * Entry point of the console: it gathers start options from a one-shot registry flag, an optional
 * portable-mode file and the command line, and pushes them into static accessor settings before
 * anything else reads them. It then decides between single-instance and multi-instance start
 * through a named mutex plus a profile setting that a one-shot registry value can override. With
 * silent login, the command line can run one batch job (license import, optimizer, sync, export or
 * CSV import) and exit with its result code instead of opening the window. Otherwise the main form
 * runs inside SingleInstanceApplication, whose StartupNextInstance event forwards later launches
 * to NewInstanceHandler.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using Microsoft.Win32;
using DevComponents.DotNetBar;
using System.Resources;
using System.Threading;
using System.Globalization;
using CloudAdminResources;
using CloudAdminCommon;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Principal;
using Microsoft.VisualBasic.ApplicationServices;
using CloudAdminUI.Dialogs;
using System.Net.Security;
using PlugInSync.DataObjects;
using PlugInSync.Helper;
using Microsoft.VisualBasic;
using CommonUIHelper;

using CmdLineArgs = CloudAdminCommon.Helper.CmdLineArguments;

namespace CloudAdminConsole
{
    static class Program
    {
        private static MainForm m_MainForm = null;

        [STAThread]
        static int Main(string[] args)
        {
            // Filled from the portable file first and then from args, so command-line values are
            // applied over portable ones.
            CmdLineArgs cmdLineArgument = null;

            // Called before any form exists so the docking library is activated before its
            // controls are created.
            TD.SandDock.SandDockManager.ActivateProduct("YOUR-SANDDOCK-LICENSE-KEY");
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // Routes exceptions raised on the UI thread into GlobalExceptionHandler instead of the
            // default WinForms error dialog.
            Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
            Guid applicationGUID = new Guid("CDADF64B-25A7-4224-9CB5-984369288AAE");
            // Every launch builds the same name with its spaces removed, which is what lets the
            // mutex below detect an instance that is already running.
            string mutexName = "JALVOTRO-RemoteDesktop 2020".Replace(" ", string.Empty);
            Mutex mutex = null;
            bool ignoreCommandLine = false;

            try
            {
                // The key is opened writable because the flag read below is deleted after use.
                RegistryKey registryKeyCU = Registry.CurrentUser.OpenSubKey(CloudAdminCommon.Access.ConfigDataAccessor.MainRegistryKey, true);

                if (registryKeyCU != null)
                {
                    // A missing value falls back to false, so the command line is honoured unless
                    // the flag was explicitly set.
                    ignoreCommandLine = Convert.ToBoolean(registryKeyCU.GetValue("IgnoreCommandLine", false));

                    if (ignoreCommandLine)
                    {
                        // Deleting the flag makes it one-shot: only this launch skips the
                        // arguments, and the next start reads them again.
                        registryKeyCU.DeleteValue("IgnoreCommandLine");
                    }
                }
            }
            catch (Exception)
            {
                // Query my be failed if no profile is saved yet
            }

            // Created even when the command line is ignored, because portable-mode values and the
            // defaults below are still read from it.
            cmdLineArgument = new CmdLineArgs();

            var portData = new CloudAdminCommon.Config.PortableData(true);
            var encryptionMode = string.Empty;

            // Portable mode applies only when the portable file is present; it supplies profile,
            // settings and DCS paths and turns off environment switching.
            if (System.IO.File.Exists(portData.PortableFileName))
            {
                cmdLineArgument.ProfileFile = portData.GetValueAsString("ProfileFile");
                cmdLineArgument.SettingsFile = portData.GetValueAsString("SettingsFile");
                cmdLineArgument.DCS = portData.GetValueAsString("DCS");
                // Kept locally because it is only needed later, for the settings-file environment
                // start.
                encryptionMode = portData.GetValueAsString("EncryptionMode");
                cmdLineArgument.NoEnvironmentSwitch = true;
                CloudAdminCommon.Access.ConfigDataAccessor.PortableVersionActive = true;
            }

            // When ignoreCommandLine is true, ReadArguments is not called, so args are skipped and
            // only portable or default values apply; a false return ends the program with exit
            // code 0.
            if (!ignoreCommandLine && !cmdLineArgument.ReadArguments(args))
            {
                return 0;
            }

            if (!string.IsNullOrEmpty(cmdLineArgument.ProfileFile))
            {
                // Set before ProfileExists and Profile are first used below, so a custom profile
                // path decides which profile is loaded.
                CloudAdminCommon.Access.ProfileAccessor.ProfileFilePath = cmdLineArgument.ProfileFile;
            }

            if (!string.IsNullOrEmpty(cmdLineArgument.ConfigFile))
            {
                CloudAdminCommon.Access.EnvironmentAccessor.CustomizedConfigurationFile = cmdLineArgument.ConfigFile;
            }

            // These static flags are copied out before any accessor initialization, because later
            // code reads them from ConfigDataAccessor and ConnectionManager rather than from the
            // arguments.
            CloudAdminCommon.Access.ConfigDataAccessor.UpgradeCheckShowError = cmdLineArgument.UpgradeCheckShowError;
            CloudAdminCommon.Access.ConfigDataAccessor.NoVideoRecording = cmdLineArgument.NoVideoRecording;
            CloudAdminCommon.Access.ConfigDataAccessor.UpgradeSilent = cmdLineArgument.UpgradeSilent;
            CloudAdminCommon.Access.ConfigDataAccessor.ActiveLogging = cmdLineArgument.ActiveLogging;
            CloudAdminCommon.Access.ConfigDataAccessor.OnlyOneInstance = cmdLineArgument.OnlyOneInstance;
            CloudAdminCommon.Access.ConfigDataAccessor.NoEnvironmentSwitch = cmdLineArgument.NoEnvironmentSwitch;
            CloudAdminCommon.Access.ConfigDataAccessor.TraceFile = cmdLineArgument.TraceFile;
            CloudAdminCommon.Access.ConnectionManager.DisposeRdpConnections = cmdLineArgument.KillRdpDisconnect;
            CloudAdminCommon.Access.ConnectionManager.DisconnectInOwnThread = cmdLineArgument.DisconnectInThread;

            if (!string.IsNullOrEmpty(CloudAdminCommon.Access.ConfigDataAccessor.TraceFile))
            {
                // The trace file is emptied at start, so each run writes a new trace.
                CloudAdminCommon.Access.TraceWriter.ClearTraceFile();
            }

            // Checked before the profile is used, because a missing profile is what triggers the
            // config-folder upgrade offer further down.
            bool profileExists = CloudAdminCommon.Access.ProfileAccessor.ProfileExists();

            // The profile LCID sets the UI culture before any dialog is shown, so every resource
            // string that follows is localized.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(CloudAdminCommon.Access.ProfileAccessor.Profile.LCID);
            // The profile setting is only the default; the registry value below can switch
            // single-instance mode off for this one launch.
            bool singleInstance = CloudAdminCommon.Access.ProfileAccessor.Profile.AllowOnlyOnce;

            if (singleInstance)
            {
                try
                {
                    RegistryKey registryKeyC;

                    registryKeyC = null;
                    registryKeyC = Registry.CurrentUser.OpenSubKey(CloudAdminCommon.Access.ConfigDataAccessor.MainRegistryKey, true);

                    if (registryKeyC != null)
                    {
                        // RunOnlyOnce=true turns single-instance mode off for this start only.
                        // Example: AllowOnlyOnce=true with RunOnlyOnce=true gives
                        // singleInstance=false, so no mutex is created.
                        if (Convert.ToBoolean(registryKeyC.GetValue("RunOnlyOnce", false)))
                        {
                            singleInstance = false;
                        }

                        // The value is deleted whether it was true or false, making it one-shot;
                        // if it is absent, DeleteValue throws and the empty catch absorbs it.
                        registryKeyC.DeleteValue("RunOnlyOnce");
                    }
                }
                catch (Exception)
                {
                    // Query my be failed if no profile is saved yet
                }
            }

            // Stays false when no mutex is created or its creation throws, which sends a
            // single-instance start to the else branch at the end of Main.
            bool createdNew = false;

            if (singleInstance)
            {
                try
                {
                    // initiallyOwned is true, so createdNew is true only for the first process
                    // holding this name; a second launch gets false and does not take the full
                    // start path.
                    mutex = new Mutex(true, mutexName, out createdNew);
                }
                catch (Exception mutexException)
                {
                    // On failure the mutex is dropped and the error goes to the event log; any
                    // failure while logging is swallowed so start-up carries on.
                    mutex = null;

                    try
                    {
                        EventLog.WriteEntry("SELRAVAN", "Mutex could not be created: " + mutexException.Message);
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // Full start runs when single-instance mode is off or this process created the mutex;
            // otherwise control goes to the else branch at the end.
            if (!singleInstance || createdNew)
            {
                if (!profileExists)
                {
                    // Offered only on a first run without a profile; UpgradeConfigFiles itself
                    // checks that an old folder exists and a new one does not.
                    UpgradeConfigFiles();
                }

                CloudAdminCommon.Access.ImagesAccessor.Initialize();
                CloudAdminCommon.Access.PlugInAccessor.Initialize();

                // Convert.ToBoolean accepts only "true" or "false" text; any other value throws,
                // is swallowed, and leaves both pass-through settings unchanged.
                if (!string.IsNullOrEmpty(cmdLineArgument.PassThrough))
                {
                    try
                    {
                        CloudAdminCommon.Access.DataAccessor.StartPassThrough = Convert.ToBoolean(cmdLineArgument.PassThrough);
                        CloudAdminCommon.Access.DataAccessor.StartPassThroughArgs = true;
                    }
                    catch (Exception)
                    {
                    }
                }

                if (!string.IsNullOrEmpty(cmdLineArgument.StartInstance))
                {
                    CloudAdminCommon.Access.DataAccessor.StartEnvironment = cmdLineArgument.StartInstance;
                }

                // DCS wins over SettingsFile: when both are set, for example from a portable file,
                // only the DCS environment is started.
                if (!string.IsNullOrEmpty(cmdLineArgument.DCS))
                {
                    CloudAdminCommon.Access.DataAccessor.StartEnvironmentCommandLine = true;
                    CloudAdminCommon.Access.EnvironmentAccessor.StartCustomEnvironment(cmdLineArgument.DCS, cmdLineArgument.EnvironmentName, CloudAdminCommon.Config.EnvironmentTypes.Custom);
                }
                else if (!string.IsNullOrEmpty(cmdLineArgument.SettingsFile))
                {
                    CloudAdminCommon.Access.DataAccessor.StartEnvironmentCommandLine = true;
                    CloudAdminCommon.Access.EnvironmentAccessor.StartCustomEnvironment(cmdLineArgument.SettingsFile, CloudAdminCommon.Config.EnvironmentTypes.File, encryptionMode);
                }

                CloudAdminCommon.Access.DataAccessor.ResetUserLayout = cmdLineArgument.ResetLayout;
                // The message handler is set before the offline prompt and login, since later
                // messages, including GlobalExceptionHandler, go through
                // MessagesAccessor.Messages.
                CloudAdminAPI.Access.MessagesAccessor.Messages = new CloudAdminCommon.Access.MessageHandler();

                bool bufferOfflineChanges = false;

                // OfflineExit marks that the last session ended offline; the buffered offline
                // changes are read before the user chooses how to continue.
                if (CloudAdminCommon.Access.ProfileAccessor.Profile.OfflineExit)
                {
                    CloudAdminCommon.Access.DataAccessor.ReadOfflineChanges();

                    if (TaskDialog.Show(new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                        eTaskDialogIcon.Exclamation,
                        Properties.Resources.OfflineStart_ContinueTitle,
                        Properties.Resources.OfflineStart_ContinueDetails,
                        eTaskDialogButton.YesNo)) == eTaskDialogResult.Yes)
                    {
                        // Yes keeps the app offline and passes true as bufferOfflineChanges to the
                        // interactive login; No asks for a sync once the program has started.
                        CloudAdminCommon.Access.DataAccessor.Offline = true;
                        bufferOfflineChanges = true;
                    }
                    else
                    {
                        CloudAdminCommon.Access.DataAccessor.PerformSyncAfterProgramStart = true;
                    }

                    // The flag is cleared and saved right away, so the prompt appears at most once
                    // per offline exit.
                    CloudAdminCommon.Access.ProfileAccessor.Profile.OfflineExit = false;
                    CloudAdminCommon.Access.ProfileAccessor.SaveProfile();
                }

                if (cmdLineArgument.LoginSubmit)
                {
                    // A negative result from silent login becomes the process exit code; zero or
                    // positive continues with the batch checks below.
                    int result = CloudAdminConsole.Helper.EnvironmentLogin.LoginSilent(cmdLineArgument);

                    if (result < 0)
                        return result;

                    try
                    {
                        // The added callback accepts a server certificate only when the SSL policy
                        // check reports no errors.
                        ServicePointManager.ServerCertificateValidationCallback += delegate (object sender,
                                X509Certificate certificate, X509Chain chain, SslPolicyErrors policyErrors)
                        {
                            return policyErrors == SslPolicyErrors.None;
                        };
                    }
                    catch (Exception)
                    {
                    }

                    // Extension plug-ins are set up and the permission setting is read with the
                    // normal cache off and start-up caching on; the usual cache is switched back
                    // on right after.
                    CloudAdminCommon.Access.DataAccessor.CacheActive = false;
                    CloudAdminCommon.Access.DataAccessor.StartUpCache = true;
                    CloudAdminCommon.Access.PlugInAccessor.InitializeExtensionPlugIns();

                    var activatePerm = CloudAdminCommon.Access.ConfigDataAccessor.PermissionsSettings.ActivatePermissions;

                    CloudAdminCommon.Access.DataAccessor.StartUpCache = false;
                    CloudAdminCommon.Access.DataAccessor.CacheActive = true;

                    if (activatePerm)
                    {
                        // Cache Group
                        CloudAdminCommon.Access.DataAccessor.SecurityGroupGetAll();
                        // Called with Guid.Empty for both ids, the same pair the export path uses
                        // for its own cache step.
                        CloudAdminCommon.Access.DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
                    }

                    // Commandline Funcs:
                    if (!string.IsNullOrEmpty(cmdLineArgument.ImportLicenseFile))
                    {
                        // Only the first matching batch action runs, in this order: license
                        // import, optimizer, sync, export, CSV import; each returns an exit code
                        // and the window never opens.
                        CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode = true;
                        CloudAdminCommon.Access.ConfigDataAccessor.SilentModeOutputFile = cmdLineArgument.ImportOutputFile;

                        // The helper's return value is turned into an int and becomes the exit
                        // code as is.
                        result = ((Convert.ToInt32(CloudAdminCommon.Helper.LicenseHelper.ImportNewLicenseFromFile(cmdLineArgument.ImportLicenseFile, true))));

                        return result;
                    }

                    if (cmdLineArgument.RunDataOptimzer)
                    {
                        // Each batch action first rebuilds the cache through LoadAllData so it
                        // works on the full data set rather than on start-up state.
                        Program.LoadAllData();

                        // All optimizer checks are switched on, so a command-line run performs
                        // every cleanup the wizard offers.
                        var optimizerOptions = new CloudAdminCommon.DataObjects.DataOptimizerOptions
                        {
                            DeleteRecursion = true,
                            InvalidFavorites = true,
                            NoParentItem = true,
                            PropsWithoutItem = true,
                            SamePropsParentAndChild = true,
                            SamePropsUseInheritParent = true
                        };

                        new OptimizerWizard(optimizerOptions).StartOptimizer();

                        // The optimizer always reports 1; its outcome is not passed back as the
                        // exit code.
                        return 1;
                    }

                    if (!string.IsNullOrEmpty(cmdLineArgument.SyncAction))
                    {
                        Program.LoadAllData();

                        Guid empty = Guid.Empty;

                        // A sync needs a real id unless SyncAll is set. Example: SyncId empty and
                        // SyncAll false gives the no-valid-id text appended to the output file and
                        // exit code -1.
                        if (empty.Equals(cmdLineArgument.SyncId) && !cmdLineArgument.SyncAll)
                        {
                            if (!string.IsNullOrEmpty(cmdLineArgument.SyncOutputFile))
                            {
                                System.IO.File.AppendAllText(cmdLineArgument.SyncOutputFile, Properties.Resources.AutoSyncNoValidId);
                            }

                            return -1;
                        }

                        // Silent mode is switched on only after validation, so a validation error
                        // is written directly with AppendAllText rather than through silent-mode
                        // output.
                        CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode = true;
                        CloudAdminCommon.Access.ConfigDataAccessor.SilentModeOutputFile = cmdLineArgument.SyncOutputFile;

                        // Optional settings go to the plug-in as key/value pairs; a key is added
                        // only when its argument is non-empty.
                        var syncTypeProperties = new Dictionary<string, string>();

                        if (!string.IsNullOrEmpty(cmdLineArgument.SyncSourceFile))
                        {
                            syncTypeProperties.Add("SourceFile", cmdLineArgument.SyncSourceFile);
                        }

                        if (!string.IsNullOrEmpty(cmdLineArgument.SyncDeleteOption))
                        {
                            syncTypeProperties.Add("DeleteOption", cmdLineArgument.SyncDeleteOption);
                        }

                        // The plug-in's sync result is returned directly as the exit code.
                        return CloudAdminCommon.Access.PlugInAccessor.SyncSilent(cmdLineArgument.SyncId, cmdLineArgument.SyncAction, syncTypeProperties);
                    }

                    if (!string.IsNullOrEmpty(cmdLineArgument.ExportAction))
                    {
                        Program.LoadAllData();

                        if (CloudAdminCommon.Access.ConfigDataAccessor.PermissionsSettings.ActivatePermissions)
                        {
                            // Cache Group
                            CloudAdminCommon.Access.DataAccessor.SecurityGroupGetAll();
                            CloudAdminCommon.Access.DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
                        }

                        // Protocols are cleared before the export, likewise before the import
                        // further down.
                        CloudAdminCommon.Access.DataAccessor.ClearProtocols();

                        // The CSV export name is matched case-insensitively through ToLower; any
                        // other action name is read as a log type below.
                        if (cmdLineArgument.ExportAction.ToLower().Equals("connectionscsv"))
                        {
                            // CSV export needs a non-empty ExportId; otherwise an error text is
                            // appended to the output file when one is given, and -1 is returned.
                            if (Guid.Empty.Equals(cmdLineArgument.ExportId))
                            {
                                if (!string.IsNullOrEmpty(cmdLineArgument.ExportOutputFile))
                                {
                                    System.IO.File.AppendAllText(cmdLineArgument.ExportOutputFile, Properties.Resources.AutoExportNoValidId);
                                }

                                return -1;
                            }

                            CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode = true;
                            CloudAdminCommon.Access.ConfigDataAccessor.SilentModeOutputFile = cmdLineArgument.ExportOutputFile;

                            try
                            {
                                var exportHelper = new CloudAdminCommon.Helper.CsvExportHelper();
                                // The export ids are built from ExportId by the helper and then
                                // written with the column set from the internal settings.
                                List<Guid> idList = exportHelper.GetIdListForExportCsv(cmdLineArgument.ExportId);

                                exportHelper.ExportCsv(cmdLineArgument.ExportOutputFile, idList, CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings.CsvColumns);

                                return 1;
                            }
                            catch (Exception)
                            {
                                // Any failure while building or writing the CSV gives exit code
                                // -1, with no message added here.
                                return -1;
                            }
                        }

                        CloudAdminAPI.Interfaces.LogTypes logType;

                        try
                        {
                            // Enum.Parse with no ignoreCase flag needs the log-type name in its
                            // exact case; an unknown name throws and leads to -1.
                            logType = (CloudAdminAPI.Interfaces.LogTypes)Enum.Parse(typeof(CloudAdminAPI.Interfaces.LogTypes), cmdLineArgument.ExportAction);
                        }
                        catch (Exception)
                        {
                            if (!string.IsNullOrEmpty(cmdLineArgument.ExportOutputFile))
                            {
                                System.IO.File.AppendAllText(cmdLineArgument.ExportOutputFile, Properties.Resources.AutoExportNoValidType);
                            }

                            return -1;
                        }

                        CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode = true;
                        CloudAdminCommon.Access.ConfigDataAccessor.SilentModeOutputFile = cmdLineArgument.ExportOutputFile;
                        // The start and end dates from the command line bound the log export; the
                        // helper's result is the exit code.
                        return CloudAdminCommon.Helper.LogHelper.Export(cmdLineArgument.ExportOutputFile, logType, cmdLineArgument.ExportStartDate, cmdLineArgument.ExportEndDate);
                    }

                    if (!string.IsNullOrEmpty(cmdLineArgument.ImportAction))
                    {
                        Program.LoadAllData();

                        CloudAdminCommon.Access.DataAccessor.ClearProtocols();

                        // Only CSV import is handled; any other ImportAction ends with exit code 0
                        // and no import.
                        if (cmdLineArgument.ImportAction.ToLower().Equals("connectionscsv"))
                        {
                            // A CSV import needs a non-empty ImportId, checked the same way as the
                            // export id.
                            if (Guid.Empty.Equals(cmdLineArgument.ImportId))
                            {
                                if (!string.IsNullOrEmpty(cmdLineArgument.ImportOutputFile))
                                {
                                    System.IO.File.AppendAllText(cmdLineArgument.ImportOutputFile, Properties.Resources.AutoImportNoValidId);
                                }

                                return -1;
                            }

                            CloudAdminCommon.Access.ConfigDataAccessor.RunInSilentMode = true;
                            CloudAdminCommon.Access.ConfigDataAccessor.SilentModeOutputFile = cmdLineArgument.ImportOutputFile;

                            try
                            {
                                var properties = new CsvProperties();

                                // The delete option reuses the sync argument; a name that is not a
                                // SyncDeleteOptions member throws and returns -1, and no value
                                // means NoDelete.
                                if (!string.IsNullOrEmpty(cmdLineArgument.SyncDeleteOption))
                                {
                                    properties.DeleteOption = (CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions)Enum.Parse(typeof(CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions), cmdLineArgument.SyncDeleteOption);
                                }
                                else
                                {
                                    properties.DeleteOption = CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.NoDelete;
                                }

                                // The delimiter is fixed to a semicolon, so the source file must
                                // use ';' between fields.
                                properties.Delimiter = ';';
                                properties.SourceFile = cmdLineArgument.ImportSourceFile;
                                // ImportOnly and MessageImport set up the shared CSV sync routine
                                // for an import run from the command line.
                                properties.ImportOnly = true;
                                properties.MessageImport = true;

                                SyncHelper.SyncCsv(null, cmdLineArgument.ImportId, properties, null, true, null);

                                return 1;
                            }
                            catch (Exception)
                            {
                                return -1;
                            }
                        }

                        return 0;
                    }

                    try
                    {
                        // StartEnvironment is cleared before the form is built, so the form sees
                        // no environment left from the start-up setting above.
                        CloudAdminCommon.Access.DataAccessor.StartEnvironment = string.Empty;

                        m_MainForm = new MainForm();

                        // Run blocks until the application ends; in single-instance mode later
                        // launches reach NewInstanceHandler while this runs.
                        SingleInstanceApplication.Run(m_MainForm, new StartupNextInstanceEventHandler(NewInstanceHandler), singleInstance);

                        // Closing and releasing happen only after the message loop ends;
                        // ReleaseMutex throws when this thread does not own the mutex, so errors
                        // are swallowed.
                        m_MainForm.Close();

                        try
                        {
                            if (mutex != null)
                            {
                                mutex.ReleaseMutex();
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure while building or running the main form is shown in a
                        // dialog, and Main then returns 0.
                        TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Exclamation,
                            Properties.Resources.Error_Initialize_Desktop, ex.Message, eTaskDialogButton.Ok));
                    }
                }
                else
                {
                    try
                    {
                        // Interactive login; if it returns false the window never opens and Main
                        // falls through to return 0.
                        if (CloudAdminConsole.Helper.EnvironmentLogin.Login(bufferOfflineChanges, cmdLineArgument))
                        {
                            CloudAdminCommon.Access.DataAccessor.StartEnvironment = string.Empty;

                            m_MainForm = new MainForm();

                            SingleInstanceApplication.Run(m_MainForm, new StartupNextInstanceEventHandler(NewInstanceHandler), singleInstance);

                            m_MainForm.Close();

                            try
                            {
                                if (mutex != null)
                                {
                                    mutex.ReleaseMutex();
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Exclamation,
                            Properties.Resources.Error_Initialize_Desktop, ex.Message, eTaskDialogButton.Ok));
                    }
                }
            }
            else
            {
                // Reached when single-instance mode is on but this process did not create the
                // mutex, either because another instance holds it or because creation failed.
                if (singleInstance)
                {
                    // The form is built with true and passed to the single-instance runner, which
                    // forwards this launch to a running instance when there is one.
                    m_MainForm = new MainForm(true);

                    SingleInstanceApplication.Run(m_MainForm, new StartupNextInstanceEventHandler(NewInstanceHandler), singleInstance);
                }
            }

            return 0;
        }

        /// <summary>
        /// Empties the cache and reloads the root items, properties, connection-root roles, default
        /// parameters and console users, so each batch action starts from fresh data.
        /// </summary>
        private static void LoadAllData()
        {
            CloudAdminCommon.Access.DataAccessor.ClearCache();
            CloudAdminCommon.Access.DataAccessor.GetRootItems(0);
            CloudAdminCommon.Access.DataAccessor.LoadProperties();
            CloudAdminCommon.Access.DataAccessor.BaseItemRolesGet(CloudAdminCommon.Access.ConnectionManager.ID_CONNECTIONS_ROOT);
            CloudAdminCommon.Access.DataAccessor.ReadAndCacheDefaultParameters();
            CloudAdminCommon.Access.DataAccessor.ConsoleUserGetAll();
        }

        /// <summary>
        /// Runs in the first instance when a later launch is forwarded; nothing happens unless the
        /// main form exists.
        /// </summary>
        public static void NewInstanceHandler(Object sender, StartupNextInstanceEventArgs e)
        {
            if (m_MainForm != null)
            {
                e.BringToForeground = true;

                // Only the entry at index 1 is forwarded, so the command line needs at least two
                // entries; any further entries are ignored.
                if (e.CommandLine != null && e.CommandLine.Count > 1)
                {
                    m_MainForm.StartActionCommand(e.CommandLine[1]);
                }
            }
        }

        /// <summary>
        /// Offers the config upgrade only when the old config folder exists and the new one does
        /// not yet.
        /// </summary>
        private static void UpgradeConfigFiles()
        {
            if (!CloudAdminCommon.Helper.UpgradeConfigHelper.OldConfigFolderExists())
            {
                return;
            }

            if (CloudAdminCommon.Helper.UpgradeConfigHelper.NewConfigFolderExists())
            {
                return;
            }

            if (TaskDialog.Show(new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020",
                eTaskDialogIcon.Accept,
                Properties.Resources.UpgradeConfigFilesTitle,
                Properties.Resources.UpgradeConfigFilesDetails,
                eTaskDialogButton.YesNo)) == eTaskDialogResult.Yes)
            {
                // On Yes the files are upgraded and the profile is reset so the upgraded
                // configuration is read; on No nothing changes.
                var updateConfigHelper = new CloudAdminCommon.Helper.UpgradeConfigHelper();

                updateConfigHelper.UpgradeConfigFiles();
                CloudAdminCommon.Access.ProfileAccessor.ResetProfile();
            }
        }

        private static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            GlobalExceptionHandler(e.Exception);
        }

        private static void CurrentDomain_UnhandledException(object sender, System.UnhandledExceptionEventArgs e)
        {
            GlobalExceptionHandler((Exception)e.ExceptionObject);
        }

        /// <summary>
        /// Every exception that reaches this handler is reported as an error message through the
        /// shared message handler set up in Main.
        /// </summary>
        private static void GlobalExceptionHandler(Exception e)
        {
            CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(null, CloudAdminAPI.Access.MessageTypes.Error, Properties.Resources.UnknownException_Title, Properties.Resources.UnknownException_Details, e);
        }

        /// <summary>
        /// Wraps the VisualBasic application base so WinForms can use its single-instance
        /// forwarding; IsSingleInstance is fixed when the object is built.
        /// </summary>
        public class SingleInstanceApplication : WindowsFormsApplicationBase
        {
            private SingleInstanceApplication(bool isSingleInstance)
            {
                IsSingleInstance = isSingleInstance;
            }

            /// <summary>
            /// The handler is attached before Run so a launch forwarded right after start-up is not
            /// missed; the full process command line is passed on.
            /// </summary>
            public static void Run(Form f, StartupNextInstanceEventHandler startupHandler, bool isSingleInstance)
            {
                var w = new SingleInstanceApplication(isSingleInstance)
                {
                    MainForm = f
                };

                w.StartupNextInstance += startupHandler;
                w.Run(System.Environment.GetCommandLineArgs());
            }
        }
    }
}
