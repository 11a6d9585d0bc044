/*
 * Runs the console's startup sign-in: it selects an environment, authenticates by Windows
 * pass-through or through the login dialog, checks the data source's version and offers an
 * upgrade, then validates the license. Login does this interactively in a loop and returns to the
 * environment manager whenever a step fails. LoginSilent takes the same steps from command-line
 * arguments and reports failures as negative numeric codes. Both follow the same order:
 * DataAccessor initialization, the version check, authentication and then CheckLicense, which
 * relies on ImportLicense and PreCloseApp when a license is loaded or the application exits.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Threading;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using Microsoft.Win32;

using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.Helper;
using CloudAdminCommon.User;
using CloudAdminDataAccess;
using CloudAdminUI.Dialogs;
using CloudAdminUI.Helper;

using CommonHelper;
using CommonHelper.License;
using CommonHelper.Win32API;

namespace CloudAdminConsole.Helper
{
    /// <summary>
    /// All members are static and the constructor holds no state, so callers use the class only
    /// through its static methods.
    /// </summary>
    public class EnvironmentLogin
    {
        #region Constructor
        public EnvironmentLogin()
        { }
        #endregion

        /// <summary>
        /// Set to true by LoginSilent and not cleared by any code shown; CheckLicense reads it only
        /// to suppress its error dialogs, so the splash screen and the maintenance prompt still
        /// appear.
        /// </summary>
        public static bool _LoginSilent = false;

        /// <summary>
        /// Returns true once an environment is opened, its version is accepted or upgraded and the
        /// license is Ok, or when a license was imported after a failed check; any cancel or
        /// restart returns false. Each failing pass sets reselect and loop so the next pass reopens
        /// the environment manager.
        /// </summary>
        public static bool Login(bool startOffline, CmdLineArguments cmdArgs)
        {
            // Kept separately because startOffline is cleared after its first use, while the login
            // dialog must still be told how the call began.
            Boolean offlineLogin = startOffline;
            bool loop = true;
            bool reselect = false;
            // The profile's setting, replaced further down when pass-through was given on the
            // command line.
            bool profilePassThrough = ProfileAccessor.Profile.PassThroughLogin;
            // Once set, this stays true for the rest of the call, so later passes fall back to
            // the login dialog instead of retrying pass-through.
            bool PassThroughPwdFailed = false;

            while (loop)
            {
                // True on the first pass when requested, or after the user agreed to continue
                // offline following a failed pass-through; it is cleared so offline data loads
                // once per request, and reselect is cleared so the environment manager is not
                // forced.
                if (startOffline)
                {
                    DataAccessor.InitializeOfflineData();
                    startOffline = false;
                    reselect = false;
                }

                // Shows the environment manager until Initialize succeeds; a wrong password also
                // leaves this loop, so the user reaches the login step instead of reselecting.
                while (reselect || (!DataAccessor.Initialize("") && !DataAccessor.WrongPwd))
                {
                    // Cancel aborts the whole login; any other result retries initialization with
                    // whatever environment is now active.
                    if (new EnvironmentManager(true) { ShowInTaskbar = true, IgnoreActiveEnvironment = true }.ShowDialog() == DialogResult.Cancel)
                    {
                        return false;
                    }

                    reselect = false;
                }

                reselect = false;

                // A pass-through setting from the command line overrides the profile for this pass
                // and every later one.
                if (DataAccessor.StartPassThroughArgs)
                {
                    profilePassThrough = DataAccessor.StartPassThrough;
                }

                // Pass-through is used only when it has not already failed with an enforced
                // password: for Local environments when the command line, or else the profile,
                // enables it, and always for Central environments with Windows or SQL Windows
                // protection.
                if (!PassThroughPwdFailed && ((EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Database && profilePassThrough) ||
                    (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Central &&
                    (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.SQL_WinAuth ||
                    EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.Windows))))
                {
                    // The cursor is set back to default only on the success path below.
                    Cursor.Current = Cursors.WaitCursor;

                    // Each continue below skips the version and license checks and starts the
                    // outer loop again.
                    if (!UserLogin.InitPassThrough())
                    {
                        // With an enforced password, the flag sends the next pass to the login
                        // dialog for the same environment.
                        if (UserLogin.EnforcePwd)
                        {
                            PassThroughPwdFailed = true;
                            continue;
                        }
                        // Only Database environments that already have an offline file may fall
                        // back; answering Yes marks the session offline, and the next pass loads
                        // the offline data.
                        if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Database &&
                            DataAccessor.ExistOfflineFile() &&
                            TaskDialog.Show(new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.OfflineStart_ContinueOfflineExitTitle, Properties.Resources.OfflineStart_ContinueOfflineExitDetails, eTaskDialogButton.YesNo)) == eTaskDialogResult.Yes)
                        {
                            DataAccessor.Offline = true;
                            startOffline = true;
                            continue;
                        }
                        // Otherwise the next pass opens the environment manager.
                        reselect = true;
                        continue;
                    }

                    Cursor.Current = Cursors.Default;
                    loop = false;
                }
                else
                {
                    // Cancel ends login; Retry means the user asked for another environment.
                    LoginDialog ld = new LoginDialog(true, cmdArgs) { StartOffline = offlineLogin };
                    DialogResult dr = ld.ShowDialog();

                    if (dr == DialogResult.Cancel)
                    {
                        return false;
                    }

                    if (dr == DialogResult.Retry)
                    {
                        // From the environment manager, Cancel ends login and Retry restarts the
                        // application; any other result falls through to the version check.
                        dr = new EnvironmentManager(true) { ShowInTaskbar = true, IgnoreActiveEnvironment = true }.ShowDialog();
                        if (dr == DialogResult.Cancel)
                        {
                            return false;
                        }
                        if (dr == DialogResult.Retry)
                        {
                            try
                            {
                                // Exceptions from the restart call are ignored, and false is
                                // returned in either case.
                                Application.Restart();
                            }
                            catch(Exception exRe) { }
                            return false;
                        }
                    }
                    loop = false;
                }

                
                Exception checkEx = null;
                int fileVersion = 0;
                int currentVersion = 0;
                CloudAdminDataAccess.VersionCheck state;

                // An offline session skips the data-source check, so no upgrade is offered and the
                // flow goes straight to the license.
                if (DataAccessor.Offline)
                {
                    state = CloudAdminDataAccess.VersionCheck.OfflineMode;
                }
                else
                {
                    // Fills fileVersion and currentVersion, which the upgrade step hands to
                    // DatabaseUpgrade or RunUpgradeForFile, and checkEx, whose message is appended
                    // to the connection error text.
                    state = DataAccessor.CheckDataSourceAndVersion(ref checkEx, ref fileVersion, ref currentVersion);
                }
                

                // Both failure states show a message and send the next pass to the environment
                // manager.
                if (state == CloudAdminDataAccess.VersionCheck.DBNotAvailable)
                {
                    TaskDialog.Show(new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Shield, Properties.Resources.ConnectionNotAvailable_Title, Properties.Resources.ConnectionNotAvailable_Text + (checkEx == null ? String.Empty : Environment.NewLine + checkEx.Message), eTaskDialogButton.Ok));
                    reselect = true;
                    loop = true;
                }
                else if (state == CloudAdminDataAccess.VersionCheck.NotSupported)
                {
                    TaskDialog.Show(new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Shield, Properties.Resources.VersionNotSupported_Title, Properties.Resources.VersionNotSupported_Details, eTaskDialogButton.Ok));
                    reselect = true;
                    loop = true;
                }
                else
                {
                    // license check
                    LicenseCheckResult licenseCheckResult = CheckLicense();
                    // By the time these results arrive, CheckLicense has already asked the
                    // application to restart or exit.
                    if (LicenseCheckResult.Restart == licenseCheckResult || LicenseCheckResult.Cancel == licenseCheckResult)
                    {
                        return false;
                    }
                    // Login returns the import's outcome, so a successful import makes Login
                    // return true.
                    if (LicenseCheckResult.Failed == licenseCheckResult)
                    {
                        TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.LicenseNotValidTitle, Properties.Resources.TimeBombErrorImpotLicense, eTaskDialogButton.Ok));
                        return ImportLicense();
                    }

                    bool handled = false;
                    // Upgrades are refused when the build's release date lies after the license's
                    // maintenance end; for example, maintenance ending a month before the release
                    // blocks the upgrade and reopens environment selection.
                    if (state == CloudAdminDataAccess.VersionCheck.LowerVersion || state == CloudAdminDataAccess.VersionCheck.OlderProcs)
                    {
                        if (ConfigDataAccessor.ReleaseDate > ConfigDataAccessor.License.MaintenanceEnd)
                        {
                            TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.UpgradeNeeded_Title, Properties.Resources.UpgradeNotPossibleNoLic_Details, eTaskDialogButton.Ok));
                            reselect = true;
                            loop = true;
                            continue;
                        }

                        // Declining a stored-procedure upgrade still lets login continue without
                        // it, while declining the full upgrade of a lower version sends the user
                        // back to environment selection.
                        if (state == CloudAdminDataAccess.VersionCheck.OlderProcs)
                        {
                            if (TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.UpgradeNeeded_Title, Properties.Resources.StoredProcUpgrade_Details, eTaskDialogButton.YesNo)) == eTaskDialogResult.No)
                            {
                                handled = true;
                            }
                        }
                        else
                        {
                            if (TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.UpgradeNeeded_Title, Properties.Resources.UpgradeNeeded_Details, eTaskDialogButton.YesNo)) == eTaskDialogResult.No)
                            {
                                reselect = true;
                                loop = true;
                                continue;
                            }
                        }
                        if (!handled)
                        {
                            // Database environments upgrade through a dialog that must end with
                            // OK; File environments upgrade directly from fileVersion; other types
                            // get no upgrade step here.
                            if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Database)
                            {
                                DatabaseUpgrade du = new DatabaseUpgrade(EnvironmentAccessor.CurrentEnvironment, fileVersion, currentVersion);
                                if (du.ShowDialog() == DialogResult.OK) { }
                                else
                                {
                                    reselect = true;
                                    loop = true;
                                    continue;
                                }
                            }
                            else if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.File)
                            {
                                DataAccessor.RunUpgradeForFile(fileVersion);
                            }
                        }
                    }

                    // Cancel, Failed and Restart from CheckLicense all returned above, so only Ok
                    // (0) reaches this test.
                    if (licenseCheckResult == 0)
                    {
                        return true;
                    }
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns 1 on success, or -10 when initialization fails, -11 when the data source is
        /// unavailable, -12 for an unsupported version, -13 for a lower version, -21 when
        /// pass-through fails, -22 when credential login fails and -31 when the license is not Ok.
        /// OlderProcs is not rejected and continues to authentication without an upgrade.
        /// </summary>
        public static int LoginSilent(CmdLineArguments cmd)
        {
            bool ptLogin = false;
            // Must be set before CheckLicense runs so that its error dialogs stay hidden.
            _LoginSilent = true;

            if (DataAccessor.StartPassThroughArgs)
            {
                ptLogin = DataAccessor.StartPassThrough;
            }
            else
            {
                ptLogin = ProfileAccessor.Profile.PassThroughLogin;
            }

            // Unlike Login, this passes the command-line password to Initialize and makes no
            // second attempt.
            if (!DataAccessor.Initialize(cmd.LoginPassword))
            {
                return -10;
            }

            Exception checkEx = null;
            int fileVersion = 0;
            int currentVersion = 0;
            CloudAdminDataAccess.VersionCheck state;

            if (DataAccessor.Offline)
            {
                state = CloudAdminDataAccess.VersionCheck.OfflineMode;
            }
            else
            {
                state = DataAccessor.CheckDataSourceAndVersion(ref checkEx, ref fileVersion, ref currentVersion);
            }

            if (state == CloudAdminDataAccess.VersionCheck.DBNotAvailable)
            {
                return -11;
            }
            if (state == CloudAdminDataAccess.VersionCheck.NotSupported)
            {
                return -12;
            }
            if (state == CloudAdminDataAccess.VersionCheck.LowerVersion)
            {
                return -13;
            }

            UserLogin.SilentLogin = true;

            if (DataAccessor.StartPassThroughArgs)
            {
                ptLogin = DataAccessor.StartPassThrough;
            }
            // Same pass-through rule as Login, but a failure has no fallback to credential login.
            if ((EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Database && ptLogin) ||
                (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.Central &&
                    (EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.SQL_WinAuth ||
                    EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.Windows)))
            {
                if (!UserLogin.InitPassThrough())
                {
                    return -21;
                }
            }
            else
            {
                // Defaults to Windows; a LoginMethod that parses to Windows or LoginOwn replaces
                // it, while any other number, or text that fails to parse, leaves Windows in
                // place.
                int iLoginMethod = (int)vCCAuthType.Windows;
                if (!String.IsNullOrEmpty(cmd.LoginMethod))
                {
                    try
                    {
                        int iTmp = Convert.ToInt32(cmd.LoginMethod);
                        if (iTmp == (int)vCCAuthType.Windows ||
                            iTmp == (int)vCCAuthType.LoginOwn)
                        {
                            iLoginMethod = iTmp;
                        }
                    }
                    catch (Exception) { }
                }

                // Domains are matched by exact, case-sensitive comparison with DnsDomainName; with
                // no match or no list, domainToLogin stays null while the raw LoginDomain text is
                // still passed on.
                List<DsDomainTrust> domainList = UserLogin.GetDomainList();

                DsDomainTrust domainToLogin = null;
                if (domainList != null && !String.IsNullOrEmpty(cmd.LoginDomain))
                {
                    foreach (DsDomainTrust domain in domainList)
                    {
                        if (cmd.LoginDomain == domain.DnsDomainName)
                        {
                            domainToLogin = domain;
                            break;
                        }
                    }
                }
                UserLogin.SilentLogin = true;
                // Any result other than OK counts as a failed login.
                if (UserLogin.Login(null, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection,
                    cmd.LoginUsername, cmd.LoginPassword, cmd.LoginIntegrated,
                    iLoginMethod,
                    cmd.LoginDomain, domainToLogin, domainList, false) != DialogResult.OK)
                {
                    return -22;
                }
            }

            // Cleared so a flag from an earlier check does not carry over; CheckLicense sets it
            // again on time-bomb errors.
            TimeBombError = false;
            // Ok is 0, so Cancel, Failed and Restart all give -31.
            if (0 != CheckLicense())
            {
                return -31;
            }

            return 1;
        }

        /// <summary>
        /// Set to true when CheckLicense fails on time-bomb data or on an error state; in the code
        /// shown only LoginSilent resets it.
        /// </summary>
        public static bool TimeBombError = false;
        /// <summary>
        /// Ok must stay 0, because LoginSilent and Login compare results against that literal.
        /// </summary>
        public enum LicenseCheckResult
        {
            Ok = 0,
            Cancel = 1,
            Failed = 2,
            Restart = 3
        }

        /// <summary>
        /// Reads the license and, for time-bombed licenses, compares its stored stamp with
        /// DataAccessor's current date. It may then show the evaluation splash and finally compares
        /// the maintenance end with the release date. Errors give Failed, and the splash can end
        /// the application with Cancel or Restart.
        /// </summary>
        public static LicenseCheckResult CheckLicense()
        {
            LoginState licState = LoginState.LicenseOk;

            LicenseClass tmpLic = null;
            try
            {
                // A license that cannot be read fails at once, without setting TimeBombError.
                tmpLic = ConfigDataAccessor.License;
            }
            catch (Exception exInst)
            {
                if (!_LoginSilent)
                {
                    TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.ErrorValidatingLicense, exInst.Message, eTaskDialogButton.Ok));
                }

                licState = LoginState.Error;
                return LicenseCheckResult.Failed;
            }

            if (tmpLic.IsTimeBombed)
            {
                try
                {
                    DateTime now = DataAccessor.GetCurrentDate();

                    TimeBomb tbLicense = LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);

                    // Missing time-bomb data is turned into an exception so that it takes the same
                    // path as other errors in the catch below.
                    if (tbLicense == null)
                    {
                        throw new ApplicationException("Timebomb error!");
                    }

                    // An expired evaluation license gives TmpLicenseOk unless the stored last
                    // logon lies after now; a non-evaluation license gives LicenseExpired, which
                    // none of the tests below treat as a failure.
                    if (ConfigDataAccessor.CheckForExpiredLicense(tbLicense, now, ConfigDataAccessor.License))
                    {
                        // lic is time bombed - only possible if tmp or perm license left
                        if (ConfigDataAccessor.License.EvalLicense)
                        {
                            licState = LoginState.TmpLicenseOk;

                            if (tbLicense.LastLogonDate > now)
                            {
                                // clock tampered
                                licState = LoginState.Error;
                            }
                        }
                        else
                        {
                            licState = LoginState.LicenseExpired;
                        }
                    }
                    else
                    {
                        // When the license has not expired, now is stored as the last logon and
                        // written back into the license text, becoming the stamp that the
                        // expired-evaluation test above compares against.
                        tbLicense.SetLastLogonDate(now.Ticks);
                        ConfigDataAccessor.LicenseText = LicenseHandler.SetTimeBombInfoToLicense(ConfigDataAccessor.LicenseText, tbLicense);
                    }
                }
                catch (Exception exHelper)
                {
                    if (!_LoginSilent)
                    {
                        TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, Properties.Resources.ErrorValidatingLicense, exHelper.Message, eTaskDialogButton.Ok));
                    }

                    licState = LoginState.Error;
                    TimeBombError = true;
                    return LicenseCheckResult.Failed;
                }
            }

            // Reached when the last-logon test above set Error.
            if (licState == LoginState.Error)
            {
                if (!_LoginSilent)
                {
                    TaskDialog.Show(null, new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Shield, "JALVOTRO-RemoteDesktop 2020", Properties.Resources.ErrorValidatingLicense, eTaskDialogButton.Ok));
                }
                TimeBombError = true;
                return LicenseCheckResult.Failed;
            }

            TimeBomb tmpLicense = LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);
            DateTime tmpNow = DataAccessor.GetCurrentDate();

            // For example, with an evaluation license installed on day 0, the splash appears on
            // every check from day 14 on; an EvalPlain license shows it every time; beta builds
            // never show it.
            if ((ConfigDataAccessor.License.EvalLicense && (tmpLicense.InstallDate.AddDays(14) <= tmpNow)) || ConfigDataAccessor.License.ProdLicType == ProductType.EvalPlain)
            {
                if (!ConfigDataAccessor.BetaBuild)
                {
                    SplashScreen splash = new SplashScreen();
                    DialogResult drOptions = splash.ShowDialog();
                    // Cancel exits and Retry restarts, each after PreCloseApp, and exceptions from
                    // those calls are ignored; any other result continues with the checks below.
                    if (drOptions == DialogResult.Cancel)
                    {
                        try
                        {
                            PreCloseApp();
                            Application.Exit();
                        }
                        catch (Exception exCancel) { }
                        return LicenseCheckResult.Cancel;
                    }
                    if (drOptions == DialogResult.Retry)
                    {
                        try
                        {
                            PreCloseApp();
                            Application.Restart();
                        }
                        catch (Exception exRe) { }
                        return LicenseCheckResult.Restart;
                    }
                }
            }

            // The user may import a new license here; Yes followed by a successful import gives
            // Ok, while No or a failed import gives Failed, which Login follows with another
            // import offer.
            if (ConfigDataAccessor.ReleaseDate > ConfigDataAccessor.License.MaintenanceEnd)
            {
                if (TaskDialog.Show(new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Shield, Properties.Resources.LicenseNotValidTitle, String.Format(Properties.Resources.LicenseNotValidDetails, ConfigDataAccessor.ReleaseDate.ToShortDateString(), ConfigDataAccessor.License.MaintenanceEnd.ToShortDateString()), eTaskDialogButton.YesNo)) != eTaskDialogResult.Yes)
                {
                    return LicenseCheckResult.Failed;
                }
                if (ImportLicense())
                {
                    return LicenseCheckResult.Ok;
                }
                return LicenseCheckResult.Failed;
            }

            return LicenseCheckResult.Ok;
        }

        /// <summary>
        /// Called before CheckLicense exits or restarts the application.
        /// </summary>
        private static void PreCloseApp()
        {
            if (ProfileAccessor.Profile.AllowOnlyOnce) // is checked at start, so set to start again
            {
                try
                {
                    RegistryKey regKey = null;
                    // The key is opened writable and created if it does not exist yet; registry
                    // errors are ignored.
                    regKey = Registry.CurrentUser.OpenSubKey(ConfigDataAccessor.MainRegistryKey, true);
                    if (regKey == null)
                    {
                        regKey = Registry.CurrentUser.CreateSubKey(ConfigDataAccessor.MainRegistryKey, true);
                    }

                    if (regKey != null)
                    {
                        regKey.SetValue("RunOnlyOnce", true);
                    }
                }
                catch (Exception exReg) { }
            }

            // Blocks the calling thread for one second before the exit or restart call.
            Thread.Sleep(1000);
        }

        /// <summary>
        /// Returns true only when the user picks a file and LicenseHelper imports it; cancelling,
        /// an empty file name or a failed import returns false without a message.
        /// </summary>
        private static bool ImportLicense()
        {
            OpenFileDialog importLic = new OpenFileDialog();
            importLic.Filter = Properties.Resources.InfoAbout_ImportLicense_FileFilter;
            importLic.FileName = String.Empty;
            importLic.InitialDirectory = Directory.GetCurrentDirectory();
            // RestoreDirectory puts the process's current directory back after the dialog closes.
            importLic.RestoreDirectory = true;

            if (importLic.ShowDialog() == DialogResult.OK)
            {
                if (!importLic.FileName.Equals(String.Empty))
                {
                    if (LicenseHelper.ImportNewLicenseFromFile(importLic.FileName, true))
                    {
                        MessageBox.Show(null, Properties.Resources.RestartApp_Info, CloudAdminResources.Resources.Information, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
