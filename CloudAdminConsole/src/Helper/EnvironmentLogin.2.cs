/*
 * Runs the console's start-up sign-in: it loads an environment, signs the user in by pass-through
 * or credentials, checks the data source version and the license, and can upgrade a database or
 * file environment. Login is the interactive path, a loop that goes back to the environment
 * chooser after connection, version or sign-in failures. LoginSilent runs the same checks without
 * those dialogs and reports each failure as a negative code. Both end in CheckLicense, which reads
 * and rewrites time-bomb data in the license text and may hand off to ImportLicense. The static
 * flags are shared: LoginSilent sets _LoginSilent so CheckLicense skips its error dialogs, and
 * CheckLicense sets TimeBombError when the time-bomb check fails.
 */
using System;
using System.IO;
using System.Windows.Forms;
using CloudAdminCommon;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Access;
using CloudAdminCommon.User;
using CloudAdminCommon.Config;
using CloudAdminDataAccess;
using CloudAdminUI;
using CloudAdminUI.Helper;
using CloudAdminUI.Dialogs;
using CommonHelper;
using CommonHelper.Win32API;
using CommonHelper.License;
using DevComponents.DotNetBar;

namespace CloudAdminConsole.Helper
{
	public class EnvironmentLogin
	{
		/// <summary>
		/// Set to true by LoginSilent and not reset anywhere here; while true, CheckLicense shows
		/// no error dialog for time-bomb failures.
		/// </summary>
		public static bool _LoginSilent;
		/// <summary>
		/// Set by CheckLicense when the time-bomb data cannot be read or is invalid; LoginSilent
		/// clears it before its own license check.
		/// </summary>
		public static bool TimeBombError;

		/// <summary>
		/// Login and initials all DataAccessors
		/// </summary>
		public static bool Login(bool startOffline, CmdLineArguments cmdArgs)
		{
			// Keeps the caller's original request for the login dialog, because startOffline is
			// cleared after the first offline load and may be set again later when the user picks
			// offline mode.
			bool showOfflineDialog = startOffline;
			bool ret = true;
			bool retry = false;

			// The profile setting is the default; each pass replaces it with the command-line
			// value when one was given.
			var tmpPassThrough = ProfileAccessor.Profile.PassThroughLogin;

			//load files and initials
			while (ret)
			{
				// Runs on the first pass when starting offline, or after the user accepts offline
				// mode below; retry is cleared so the chooser opens only if Initialize then fails.
				if (startOffline)
				{
					DataAccessor.InitializeOfflineData();
					startOffline = false;
					retry = false;
				}

				// Because retry is tested first, a set retry opens the chooser once without
				// calling Initialize; after the user picks an environment retry is cleared, so the
				// next test calls Initialize again, and Cancel ends Login with false.
				while (retry || !DataAccessor.Initialize())
				{
					//load environments and let user choose one or import new one
					var dlg = new EnvironmentManager(true) { ShowInTaskbar = true, IgnoreActiveEnvironment = true };
					if (dlg.ShowDialog() == DialogResult.Cancel)
					{
						return false; //user has aborted
					}

					retry = false;
				}

				retry = false;

				if (DataAccessor.StartPassThroughArgs)
				{
					tmpPassThrough = DataAccessor.StartPassThrough;
				}

				// Pass-through sign-in applies to database environments with the option set on
				// the command line or else in the profile, and to file environments whose
				// protection grants admin rights without credentials.
				if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.DB && tmpPassThrough
				|| EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.File &&
				(EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.PublicAsAdmin
				|| EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.ReadOnlyAsGrantedAdmin))
				{
					Cursor.Current = Cursors.WaitCursor;

					// A failed pass-through in a database environment that has an offline file
					// lets the user continue offline: startOffline is set and the next pass loads
					// offline data. Otherwise retry is set, so the next pass opens the chooser.
					if (UserLogin.InitPassThrough() == false)
					{
						if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.DB &&
							 DataAccessor.ExistOfflineFile())
						{
							// ask for offline mode
							var info = new TaskDialogInfo(
							   "JALVOTRO-RemoteDesktop 2018",
							   eTaskDialogIcon.ShieldError,
							   Properties.Resources.OfflineStart_ContinueOfflineExitTitle,
							   Properties.Resources.OfflineStart_ContinueOfflineExitDetails,
							   eTaskDialogButton.Yes | eTaskDialogButton.No);

							if (TaskDialog.Show(info) == eTaskDialogResult.Yes)
							{
								DataAccessor.Offline = true;
								startOffline = true;
								continue;
							}
						}
						retry = true;
						continue;
					}
					Cursor.Current = Cursors.Default;

					// Every path below either returns or sets ret back to true before continuing,
					// so the loop ends only through a return.
					ret = false;
				}
				else
				{

					// login as known admin or windows admin
					var frm = new LoginDialog(true, cmdArgs) { StartOffline = showOfflineDialog };
					// Retry from the login dialog opens the environment chooser; Retry from the
					// chooser restarts the application, and Login returns false whether or not
					// Restart throws.
					DialogResult dr = frm.ShowDialog();
					if (dr == DialogResult.Cancel)
					{
						return false;
					}

					if (dr == DialogResult.Retry)
					{
						var dlg = new EnvironmentManager(true) { ShowInTaskbar = true, IgnoreActiveEnvironment = true };
						dr = dlg.ShowDialog();
						if (dr == DialogResult.Cancel)
						{
							return false; //user has aborted
						}

						if (dr == DialogResult.Retry)
						{
							try
							{
								Application.Restart();
							}
							catch (Exception)
							{
							}

							return false;
						}
					}
					ret = false;
				}

				Exception conEx = null;
				int versionFromFile = 0;

				VersionCheck vresult;
				// Offline sessions skip the data-source check by treating the version as the same,
				// so no connection is tried and versionFromFile stays 0.
				if (DataAccessor.Offline)
				{
					vresult = VersionCheck.SameVersion;
				}
				else
				{
					// conEx receives the connection error shown in the NoAccess dialog, and
					// versionFromFile the stored version later passed to the upgrade steps.
					vresult = DataAccessor.CheckDataSourceAndVersion(ref conEx, ref versionFromFile);
				}

				if (vresult == VersionCheck.NoAccess)
				{
					TaskDialog.Show(new TaskDialogInfo(
					   ProgramName.Fullname,
					   eTaskDialogIcon.ShieldError,
					   Properties.Resources.ConnectionNotAvailable_Title,
					   Properties.Resources.ConnectionNotAvailable_Text + (conEx == null ? string.Empty : Environment.NewLine + conEx.Message),
					   eTaskDialogButton.Ok));
					// try again to get access configuration
					retry = true;
					ret = true;
					continue;
				}

				if (vresult == VersionCheck.NotMatchingVersion)
				{
					TaskDialog.Show(new TaskDialogInfo(
					   ProgramName.Fullname,
					   eTaskDialogIcon.ShieldError,
					   Properties.Resources.VersionNotSupported_Title,
					   Properties.Resources.VersionNotSupported_Details,
					   eTaskDialogButton.Ok));
					// try again to get access configuration
					retry = true;
					ret = true;
					continue;
				}

				// On license failure Login returns the result of ImportLicense, so a successful
				// import gives true after the user is told to restart.
				var licenseOK = CheckLicense();

				if (licenseOK == false)
				{
					TaskDialog.Show(null, new TaskDialogInfo(
					   "JALVOTRO-RemoteDesktop 2018",
					   eTaskDialogIcon.ShieldError,
					   Properties.Resources.LicenseNotValidTitle,
					   Properties.Resources.TimeBombErrorImpotLicense,
					   eTaskDialogButton.Ok));

					return ImportLicense();
				}

				// If the build was released after the license's maintenance end the upgrade is
				// refused, and retry sends the next pass to the chooser; declining the upgrade
				// does the same.
				if (vresult == VersionCheck.NeedUpgrade)
				{
					// check license, before upgrading database

					if (ConfigDataAccessor.ReleaseDate > ConfigDataAccessor.License.MaintenanceEnd)
					{
						TaskDialog.Show(null, new TaskDialogInfo(
						   "JALVOTRO-RemoteDesktop 2018",
						   eTaskDialogIcon.ShieldError,
						   Properties.Resources.UpgradeNeeded_Title,
						   Properties.Resources.UpgradeNotPossibleNoLic_Details,
						   eTaskDialogButton.Ok));
						retry = true;
						ret = true;
						continue;
					}

					if (TaskDialog.Show(null, new TaskDialogInfo(
					   "JALVOTRO-RemoteDesktop 2018",
					   eTaskDialogIcon.ShieldError,
					   Properties.Resources.UpgradeNeeded_Title,
					   Properties.Resources.UpgradeNeeded_Details,
					   eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.No)
					{
						retry = true;
						ret = true;
						continue;
					}

					// A database upgrade runs through a dialog and anything but OK returns to the
					// chooser; a file environment is upgraded directly; other types skip the
					// upgrade.
					if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.DB)
					{
						// database upgrade
						var dlg = new DatabaseUpgrade(EnvironmentAccessor.CurrentEnvironment, versionFromFile);
						if (dlg.ShowDialog() != DialogResult.OK)
						{
							ret = true;
							retry = true;
							continue;
						}
					}
					else if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.File)
					{
						// console file upgrade
						DataAccessor.RunUpgradeForFile(versionFromFile);
					} // else for the hypthetical version of storing the environments in the registry
				}

				// licenseOK is true here, because a failed check already returned above.
				return licenseOK;
			}
			return true;
		}

		/// <summary>
		/// Login and initials all DataAccessors
		/// </summary>
		public static int LoginSilent(CmdLineArguments cmd)
		{
			// Return codes: 1 success, -10 environment not loaded, -11 no access, -12 unsupported
			// version, -13 upgrade needed, -21 pass-through failed, -22 credential sign-in failed,
			// -31 license failed. Pass-through comes from the command line when given, else from
			// the profile.
			bool tmpPassThrough = false;
			_LoginSilent = true;

			if (DataAccessor.StartPassThroughArgs)
			{
				tmpPassThrough = DataAccessor.StartPassThrough;
			}
			else
			{
				tmpPassThrough = ProfileAccessor.Profile.PassThroughLogin;
			}

			// load environment (environment file was set in program start)
			if (DataAccessor.Initialize() == false)
			{
				return -10;
			}
	
			Exception conEx = null;
			int versionFromFile = 0;

			VersionCheck vresult;
			if (DataAccessor.Offline)
			{
				vresult = VersionCheck.SameVersion;
			}
			else
			{
				vresult = DataAccessor.CheckDataSourceAndVersion(ref conEx, ref versionFromFile);
			}

			if (vresult == VersionCheck.NoAccess)
			{
				return -11;
			}

			if (vresult == VersionCheck.NotMatchingVersion)
			{
				return -12;
			}

			// Silent mode never upgrades; a data source that needs it is reported as -13.
			if (vresult == VersionCheck.NeedUpgrade)
			{
				return -13;
			}

			if (DataAccessor.StartPassThroughArgs)
			{
				tmpPassThrough = DataAccessor.StartPassThrough;
			}

            if (EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.DB && tmpPassThrough
				|| EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.File &&
				(EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.PublicAsAdmin
				|| EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection == EnvironmentProtectionTypes.ReadOnlyAsGrantedAdmin))
			{
				if (UserLogin.InitPassThrough() == false)
				{
					return -21;
				}
			}
			else
			{
				// login as known admin or windows admin
				int loginMethod = 0;

				// Only 0 or 1 is taken from the command line. For example "1" gives 1, "2" stays
				// 0, and "abc" throws inside Convert, is caught and stays 0.
				if (!string.IsNullOrEmpty(cmd.LoginMethod))
				{
					try
					{
						int tmpInt = Convert.ToInt32(cmd.LoginMethod);
						if (tmpInt == 0 || tmpInt == 1)
						{
							loginMethod = tmpInt;
						}
					}
					catch (Exception)
					{
					}
				}

				// The domain is matched by exact string comparison with the DNS name; with no
				// match currentDomain stays null, while the raw command-line domain is still
				// passed to Login.
				var domainList = UserLogin.GetDomainList();
				DsDomainTrust currentDomain = null;
				if (domainList != null && !string.IsNullOrEmpty(cmd.LoginDomain))
				{
					foreach (DsDomainTrust dom in domainList)
					{
						if (cmd.LoginDomain == dom.DnsDomainName)
						{
							currentDomain = dom;
							break;
						}
					}
				}

				// Set before the call and not reset here.
				UserLogin.SilentLogin = true;
				if (UserLogin.Login(null,
									EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection,
									cmd.LoginUsername,
									cmd.LoginPassword,
									cmd.LoginIntegrated,
									loginMethod,
									cmd.LoginDomain,
									currentDomain,
									domainList, false) != DialogResult.OK)
				{
					return -22;
				}
			}
	

			// Cleared so that after return the flag reflects only this license check.
			TimeBombError = false;

			if (CheckLicense() == false)
			{
				return -31;
			}


			return 1;
		}



		public static bool CheckLicense()
		{
			// Only a time-bombed license can change this state; all others go straight to the demo
			// and maintenance checks.
			LoginState tmpLogin = LoginState.OK;

			if (ConfigDataAccessor.License.IsTimeBombed)
			{
				try
				{
					var currentDate = DataAccessor.GetCurrentDate();
					TimeBomb timeBomb = LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);

					if (timeBomb == null)
					{
						throw new ApplicationException("Timebomb error!");
					}

					// An expired evaluation license gives TimeBombEvaluationExpired, or
					// TimeBombInvalid when the stored last logon date is later than the current
					// date; other expired licenses give TimeBombExpired. Only TimeBombInvalid is
					// acted on below.
					if (ConfigDataAccessor.CheckForExpiredLicense(timeBomb, currentDate, ConfigDataAccessor.License))
					{
						if (ConfigDataAccessor.License.EvalLicense)
						{
							tmpLogin = LoginState.TimeBombEvaluationExpired;

							if (timeBomb.LastLogonDate > currentDate)
							{
								tmpLogin = LoginState.TimeBombInvalid;
							}
						}
						else
						{
							tmpLogin = LoginState.TimeBombExpired;
						}
					}
					else
					{
						// When not expired, the current date's ticks are stored as the last logon
						// and the license text is rewritten, so the next check compares against
						// this logon.
						timeBomb.SetLastLogonDate(currentDate.Ticks);
						ConfigDataAccessor.LicenseText = LicenseHandler.SetTimeBombInfoToLicense(ConfigDataAccessor.LicenseText, timeBomb);
					}
				}
				catch (Exception ex)
				{
					if (!_LoginSilent)
					{
						TaskDialog.Show(null,
						   new TaskDialogInfo(
							  "JALVOTRO-RemoteDesktop 2018",
							  eTaskDialogIcon.ShieldError,
							  Properties.Resources.ErrorValidatingLicense,
							  ex.Message,
							  eTaskDialogButton.Ok));
					}
					tmpLogin = LoginState.TimeBombInvalid;
					TimeBombError = true;
					return false;
				}
			}

			if (tmpLogin == LoginState.TimeBombInvalid)
			{
				if (!_LoginSilent)
				{
					TaskDialog.Show(null,
						new TaskDialogInfo(
							"JALVOTRO-RemoteDesktop 2018",
							eTaskDialogIcon.ShieldError,
							"JALVOTRO-RemoteDesktop 2018",
							Properties.Resources.ErrorValidatingLicense,
							eTaskDialogButton.Ok));
				}
				TimeBombError = true;
				return false;
			}


			// The time bomb is read again for every license here, and its InstallDate sets the
			// evaluation window. For example, with an install on day 0, from day 14 on
			// InstallDate.AddDays(14) <= currentTime holds and the demo window opens.
			// ShowDemoWindow licenses always open it, and beta builds never do.
			TimeBomb timeBombInfo = LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);
			var currentTime = DataAccessor.GetCurrentDate();

			if ((ConfigDataAccessor.License.EvalLicense && timeBombInfo.InstallDate.AddDays(14) <= currentTime)
				 || ConfigDataAccessor.License.ProdLicType == ProductType.ShowDemoWindow)
			{
				// show demo version window
				if (!ConfigDataAccessor.BetaBuild)
				{
					var dlg = new SplashScreen();
					var drs = dlg.ShowDialog();
					// Cancel exits and Retry restarts, both returning false even if the call
					// throws; any other result carries on to the maintenance check.
					if (drs == DialogResult.Cancel)
					{
						// exit program
						try
						{
							Application.Exit();
						}
						catch (Exception)
						{
						}

						return false;
					}
					else if (drs == DialogResult.Retry)
					{
						// restart program
						try
						{
							Application.Restart();
						}
						catch (Exception)
						{
						}

						return false;
					}
				}
			}

			// Yes returns the result of ImportLicense; No returns false.
			if (ConfigDataAccessor.ReleaseDate > ConfigDataAccessor.License.MaintenanceEnd)
			{
				// check version with maintenance date
				if (TaskDialog.Show(
				   new TaskDialogInfo(
					  ProgramName.Fullname,
					  eTaskDialogIcon.ShieldError,
					  Properties.Resources.LicenseNotValidTitle,
					  string.Format(Properties.Resources.LicenseNotValidDetails, ConfigDataAccessor.ReleaseDate.ToShortDateString(), ConfigDataAccessor.License.MaintenanceEnd.ToShortDateString()),
					  eTaskDialogButton.Yes | eTaskDialogButton.No)) == eTaskDialogResult.Yes)
				{
					// enter new license
					return ImportLicense();
				}

				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns true only when a file is chosen and its import succeeds; it then tells the user
		/// to restart but does not restart the application itself.
		/// </summary>
		private static bool ImportLicense()
		{
			// enter new license
			OpenFileDialog dlg = new OpenFileDialog();
			dlg.Filter = Properties.Resources.InfoAbout_ImportLicense_FileFilter;
			dlg.FileName = string.Empty;
			dlg.InitialDirectory = Directory.GetCurrentDirectory();
			// RestoreDirectory puts the working directory back after the dialog, since
			// InitialDirectory is taken from it.
			dlg.RestoreDirectory = true;

			if (dlg.ShowDialog() == DialogResult.OK)
			{
				// A chosen but empty file name is treated like cancelling and gives false.
				if (dlg.FileName.Equals(string.Empty) == false)
				{
					bool isok = LicenseHelper.ImportNewLicenseFromFile(dlg.FileName, true);
					if (isok)
					{
						MessageBox.Show(null,
										   Properties.Resources.RestartApp_Info,
										   CloudAdminResources.Resources.Information,
										   MessageBoxButtons.OK,
										   MessageBoxIcon.Information);
						return true;
					}
				}
			}
			return false;
		}
	}
}
