/*
 * Starts the console process by gathering startup options from a one-shot registry flag, a
 * portable settings file and the command line, and pushing them into static accessors. It then
 * either runs a headless sync, export or import and returns its result as the process exit code,
 * or logs in and shows the main form. Order matters: options and the profile's UI culture are set
 * before any dialog or plug-in initialization, and the environment is chosen before login.
 * Negative exit codes signal failure, 1 marks a successful headless CSV job, and 0 follows an
 * interactive session or an argument parse that stops the start.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Threading;
using CloudAdminCommon;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Config;
using CloudAdminCommon.Utils;
using CloudAdminCommon.Access;
using CloudAdminAPI.Access;
using Microsoft.Win32;
using CloudAdminAPI.Interfaces;
using TD.SandDock;
using System.Globalization;
using DevComponents.DotNetBar;
using CloudAdminConsole.Helper;
using PlugInSync.Helper;
using CloudAdminCommon.DataObjects.Containers;
using PlugInSync.DataObjects;

namespace CloudAdminConsole
{
    static class Program
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment on the UI thread, for example for
        /// clipboard and drag-and-drop.
        /// </summary>
        [STAThread]
        private static int Main(string[] args)
        {
            CmdLineArguments arguments = null;

            SandDockManager.ActivateProduct("SANDDOCK_LICENSE_KEY_PLACEHOLDER");

            Application.EnableVisualStyles();
            // This must run before the first window is created, otherwise Windows Forms throws an
            // InvalidOperationException.
            Application.SetCompatibleTextRenderingDefault(false);

            // Exceptions raised on the UI thread go to GlobalExceptionHandler instead of the
            // default error dialog.
            Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);

            bool ignorePortableData = false;

            // A one-shot flag in the user's registry key: when it is true, the command line is not
            // parsed for this start. The value is deleted after reading so it affects a single
            // launch, and the key itself is removed once it holds no values. Any registry error,
            // such as a key that still has subkeys, is swallowed and leaves the flag as already
            // read.
            try
            {
                RegistryKey cu = Registry.CurrentUser.OpenSubKey(ConfigDataAccessor.MainRegistryKey, true);
                if (cu != null)
                {
                    // Convert.ToBoolean accepts a stored bool, a number (nonzero means true) or
                    // the text True/False. Any other value throws and is swallowed below.
                    ignorePortableData = Convert.ToBoolean(cu.GetValue("IgnoreCommandLine", false));
                    if (ignorePortableData) cu.DeleteValue("IgnoreCommandLine");
                    if (cu.ValueCount == 0) Registry.CurrentUser.DeleteSubKey(ConfigDataAccessor.MainRegistryKey);
                }
            }
            catch (Exception) { }

            arguments = new CmdLineArguments();
            PortableData portable = new PortableData(true);
            string encMode = string.Empty;

            // Values from the portable file go into the argument object before the command line is
            // read. They also switch on portable mode and block environment switching.
            if (File.Exists(portable.PortableFileName))
            {
                arguments.ProfileFile = portable.GetValueAsString("ProfileFile");
                arguments.SettingsFile = portable.GetValueAsString("SettingsFile");
                arguments.DCS = portable.GetValueAsString("DCS");
                // The encryption mode is kept apart because it is passed on only when a settings
                // file starts the environment.
                encMode = portable.GetValueAsString("EncryptionMode");
                arguments.NoEnvironmentSwitch = true;
                ConfigDataAccessor.PortableVersionActive = true;
            }
            // When ReadArguments returns false, the process exits with 0 before any configuration
            // is touched. With the registry flag set, parsing is skipped and only the portable
            // values remain.
            if (!ignorePortableData && !arguments.ReadArguments(args)) return 0;

            if (!string.IsNullOrEmpty(arguments.ProfileFile)) ProfileAccessor.ProfileFilePath = arguments.ProfileFile;
            if (!string.IsNullOrEmpty(arguments.ConfigFile)) EnvironmentAccessor.CustomizedConfigurationFile = arguments.ConfigFile;
            ConfigDataAccessor.UpgradeCheckShowError = arguments.UpgradeCheckShowError;
            ConfigDataAccessor.NoVideoRecording = arguments.NoVideoRecording;
            ConfigDataAccessor.UpgradeSilent = arguments.UpgradeSilent;
            ConfigDataAccessor.OnlyOneInstance = arguments.OnlyOneInstance;
            ConfigDataAccessor.NoEnvironmentSwitch = arguments.NoEnvironmentSwitch;
            ConfigDataAccessor.TraceFile = arguments.TraceFile;
            // The trace file is emptied once at startup, so each run's trace starts empty.
            if (!string.IsNullOrEmpty(ConfigDataAccessor.TraceFile)) CloudAdminCommon.Access.TraceWriter.ClearTraceFile();

            bool existingProfile = ProfileAccessor.ProfileExists();
            // The culture is set before any dialog below, so resource strings such as the upgrade
            // and offline prompts appear in the profile's language.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(ProfileAccessor.Profile.LCID);

            // If profile dosn't exist, check if config files must be upgraded
            if (!existingProfile) UpgradeConfigFiles();

            ImagesAccessor.Initialize();
            PlugInAccessor.Initialize();

            // The text must parse as a bool, for example "true" or "False". A value like "yes"
            // throws a FormatException, which is swallowed, and then neither pass-through flag is
            // set.
            if (!string.IsNullOrEmpty(arguments.PassThrough))
            {
                try
                {
                    DataAccessor.StartPassThrough = Convert.ToBoolean(arguments.PassThrough);
                    DataAccessor.StartPassThroughArgs = true;
                }
                catch (Exception) { }
            }

            if (!string.IsNullOrEmpty(arguments.StartInstance))
            {
                DataAccessor.StartEnvironment = arguments.StartInstance;
            }

            // A DCS value takes precedence: when both a DCS and a settings file are given, only
            // the DCS is used. The encryption mode from the portable file applies only to the
            // settings-file path.
            if (!string.IsNullOrEmpty(arguments.DCS))
            {
                DataAccessor.StartEnvironmentCommandLine = true;
                EnvironmentAccessor.StartCustomEnvironment(arguments.DCS, EnvironmentTypes.XML);
            }
            else if (!string.IsNullOrEmpty(arguments.SettingsFile))
            {
                DataAccessor.StartEnvironmentCommandLine = true;
                EnvironmentAccessor.StartCustomEnvironment(arguments.SettingsFile, EnvironmentTypes.ConsoleApplication, encMode);
            }

            DataAccessor.ResetUserLayout = arguments.ResetLayout;
            bool offlineStart = false;

            // The previous session ended offline, so pending offline changes are read and the user
            // chooses to stay offline (Yes) or to sync after start (No). The flag is cleared and
            // saved in both cases, so the question is asked only on the first start after an
            // offline exit.
            if (ProfileAccessor.Profile.OfflineExit)
            {
                DataAccessor.ReadOfflineChanges();
                if (TaskDialog.Show(new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Lock, Properties.Resources.OfflineStart_ContinueTitle, Properties.Resources.OfflineStart_ContinueDetails, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
                {
                    DataAccessor.Offline = true;
                    offlineStart = true;
                }
                else DataAccessor.PerformSyncAfterProgramStart = true;

                ProfileAccessor.Profile.OfflineExit = false;
                ProfileAccessor.SaveProfile();
            }

            // Silent login path. A negative result from LoginSilent is returned directly as the
            // exit code; for example, -2 ends the process with -2.
            if (arguments.LoginSubmit)
            {
                int autoLoginOk = EnvironmentLogin.LoginSilent(arguments);
                if (autoLoginOk < 0) return autoLoginOk;

                PlugInAccessor.InitializeExtensionPlugIns();

                // Sync, export and import share the same preparation: a fresh message handler, a
                // cleared cache, loaded properties and defaults, plus security groups and
                // assignments when permissions are active. Only sync also loads root items, and
                // only export and import clear protocols.
                if (!string.IsNullOrEmpty(arguments.SyncAction))
                {
                    MessagesAccessor.Messages = new MessageHandler();
                    DataAccessor.ClearCache();
                    DataAccessor.GetRootItems();
                    DataAccessor.LoadProperties();
                    DataAccessor.ReadAndCacheDefaultParameters();
                    if (ConfigDataAccessor.PermissionsSettings.ActivatePermissions)
                    {
                        DataAccessor.SecurityGroupGetAll();
                        DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
                    }
                    // An empty SyncId aborts with -1. The explanation is appended to the output
                    // file only if one was named.
                    if (Guid.Empty.Equals(arguments.SyncId))
                    {
                        if (!string.IsNullOrEmpty(arguments.SyncOutputFile))
                        {
                            File.AppendAllText(arguments.SyncOutputFile, Properties.Resources.AutoSyncNoValidId);
                        }
                        return -1;
                    }
                    else
                    {
                        ConfigDataAccessor.RunInSilentMode = true;
                        ConfigDataAccessor.SilentModeOutputFile = arguments.SyncOutputFile;
                        // Keys are added only for options that were given, so a sync with neither
                        // a source file nor a delete option passes an empty dictionary. The
                        // plug-in's result becomes the exit code.
                        Dictionary<string, string> properties = new Dictionary<string, string>();
                        if (!string.IsNullOrEmpty(arguments.SyncSourceFile)) properties.Add("SourceFile", arguments.SyncSourceFile);
                        if (!string.IsNullOrEmpty(arguments.SyncDeleteOption)) properties.Add("DeleteOption", arguments.SyncDeleteOption);
                        return PlugInAccessor.SyncSilent(arguments.SyncId, arguments.SyncAction, properties);
                    }
                }
                else if (!string.IsNullOrEmpty(arguments.ExportAction))
                {
                    MessagesAccessor.Messages = new MessageHandler();
                    DataAccessor.ClearCache();
                    DataAccessor.LoadProperties();
                    DataAccessor.ReadAndCacheDefaultParameters();
                    if (ConfigDataAccessor.PermissionsSettings.ActivatePermissions)
                    {
                        DataAccessor.SecurityGroupGetAll();
                        DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
                    }
                    DataAccessor.ClearProtocols();

                    // The action is compared in lower case, so "ConnectionsCsv" and
                    // "CONNECTIONSCSV" both select the CSV export. Any other value falls through
                    // to the log export below.
                    if (arguments.ExportAction.ToLower().Equals("connectionscsv"))
                    {
                        if (arguments.ExportId.Equals(Guid.Empty))
                        {
                            if (!string.IsNullOrEmpty(arguments.ExportOutputFile))
                            {
                                File.AppendAllText(arguments.ExportOutputFile, Properties.Resources.AutoExportNoValidId);
                            }
                            return -1;
                        }
                        else
                        {
                            ConfigDataAccessor.RunInSilentMode = true;
                            ConfigDataAccessor.SilentModeOutputFile = arguments.ExportOutputFile;
                            // Returns 1 after the export, and -1 on any exception from building
                            // the id list or writing the file; no message is written in that case.
                            try
                            {
                                CsvExportHelper csvHelper = new CsvExportHelper();
                                List<Guid> connectionList = csvHelper.GetIdListForExportCsv(arguments.ExportId);
                                csvHelper.ExportCsv(arguments.ExportOutputFile, connectionList, ConfigDataAccessor.InternalSettings.CsvColumns);
                                return 1;
                            }
                            catch (Exception)
                            {
                                return -1;
                            }
                        }
                    }
                    
                    CloudAdminAPI.Interfaces.LogTypes exportType;
                    // Enum.Parse without an ignoreCase argument is case-sensitive, so the action
                    // must match a LogTypes name exactly. A mismatch writes a message if an output
                    // file was named and exits with -1.
                    try { exportType = (CloudAdminAPI.Interfaces.LogTypes)Enum.Parse(typeof(CloudAdminAPI.Interfaces.LogTypes), arguments.ExportAction); }
                    catch (Exception)
                    {
                        if (!string.IsNullOrEmpty(arguments.ExportOutputFile))
                        {
                            File.AppendAllText(arguments.ExportOutputFile, Properties.Resources.AutoExportNoValidType);
                        }
                        return -1;
                    }
                    ConfigDataAccessor.RunInSilentMode = true;
                    ConfigDataAccessor.SilentModeOutputFile = arguments.ExportOutputFile;
                    // The log export's return value is passed out unchanged as the exit code.
                    return LogHelper.Export(arguments.ExportOutputFile, exportType, arguments.ExportStartDate, arguments.ExportEndDate);
                }
                else if (!string.IsNullOrEmpty(arguments.ImportAction))
                {
                    MessagesAccessor.Messages = new MessageHandler();
                    DataAccessor.ClearCache();
                    DataAccessor.LoadProperties();
                    DataAccessor.ReadAndCacheDefaultParameters();
                    if (ConfigDataAccessor.PermissionsSettings.ActivatePermissions)
                    {
                        DataAccessor.SecurityGroupGetAll();
                        DataAccessor.SecurityAssignmentsGroupItemGet(Guid.Empty, Guid.Empty);
                    }
                    DataAccessor.ClearProtocols();

                    // The action is matched case-insensitively here too, so "ConnectionsCSV" in
                    // any casing selects the CSV import.
                    if (arguments.ImportAction.ToLower().Equals("connectionscsv"))
                    {
                        if (arguments.ImportId.Equals(Guid.Empty))
                        {
                            if (!string.IsNullOrEmpty(arguments.ImportOutputFile))
                            {
                                File.AppendAllText(arguments.ImportOutputFile, Properties.Resources.AutoImportNoValidId);
                            }
                            return -1;
                        }
                        else
                        {
                            ConfigDataAccessor.RunInSilentMode = true;
                            ConfigDataAccessor.SilentModeOutputFile = arguments.ImportOutputFile;
                            try
                            {
                                // The SyncDeleteOption argument also supplies the import's delete
                                // option, and RemoveClients is used when it is empty. A name that
                                // does not match the enum throws inside the try and yields -1.
                                CsvProperties properties = new CsvProperties();
                                if (!string.IsNullOrEmpty(arguments.SyncDeleteOption))
                                {
                                    properties.DeleteOption = (CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions)Enum.Parse(typeof(CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions), arguments.SyncDeleteOption);
                                }
                                else properties.DeleteOption = CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions.RemoveClients;
                                // The source CSV is read with semicolon separators, in import-only
                                // mode with message import enabled.
                                properties.Delimiter = ';';
                                properties.SourceFile = arguments.ImportSourceFile;
                                properties.ImportOnly = true;
                                properties.MessageImport = true;
                                SyncHelper.SyncCsv(null, arguments.ImportId, properties, null, true, null);
                                return 1;
                            }
                            catch (Exception)
                            {
                                return -1;
                            }
                        }
                    }

                }
                else
                {
                    try
                    {
                        // StartEnvironment, which may have been set from the command line above,
                        // is cleared before the main form is created.
                        DataAccessor.StartEnvironment = string.Empty;
                        // Application.Run blocks until the main form closes. An exception during
                        // creation or in the message loop is shown in a dialog, and the process
                        // still exits with 0.
                        Application.Run(new MainForm());
                    }
                    catch (Exception ex) { TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Lock, Properties.Resources.Error_Initialize_Desktop, ex.Message, eTaskDialogButton.OK)); }
                }
            }
            else
            {
                try
                {
                    // Interactive login receives the offline choice made above. When it returns
                    // false, no form is shown and Main returns 0.
                    if (EnvironmentLogin.Login(offlineStart, arguments)) 
                    {
                        DataAccessor.StartEnvironment = string.Empty;
                        Application.Run(new MainForm());
                    }
                }
                catch (Exception ex) { TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Lock, Properties.Resources.Error_Initialize_Desktop, ex.Message, eTaskDialogButton.OK)); }
            }

            return 0;
        }

        /// <summary>
        /// Main calls this only when no profile exists yet. The upgrade is offered only if the old
        /// config folder exists and the new one does not, and the user must confirm it. After a
        /// confirmed upgrade, the profile is reset.
        /// </summary>
        private static void UpgradeConfigFiles()
        {
            if (!UpgradeConfigHelper.OldConfigFolderExists()) return;

            if (UpgradeConfigHelper.NewConfigFolderExists()) return;

            if (TaskDialog.Show(new TaskDialogInfo("JALVOTRO-RemoteDesktop 2018", eTaskDialogIcon.Information, Properties.Resources.UpgradeConfigFilesTitle, Properties.Resources.UpgradeConfigFilesDetails, eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
            {
                new UpgradeConfigHelper().UpgradeConfigFiles();
                ProfileAccessor.ResetProfile();
            }
        }

        /// <summary>
        /// Receives exceptions from the UI thread once the handler is attached in Main, and passes
        /// them to the shared handler.
        /// </summary>
        static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            GlobalExceptionHandler(e.Exception);
        }

        static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            GlobalExceptionHandler((Exception)(e.ExceptionObject));
        }

        /// <summary>
        /// The exception is recorded as an error entry in the shared message list, with a generic
        /// title and details and the exception attached, rather than ending the process.
        /// </summary>
        private static void GlobalExceptionHandler(Exception e)
        {
            MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, Properties.Resources.UnknownException_Title, Properties.Resources.UnknownException_Details, e);
        }
    }
}
