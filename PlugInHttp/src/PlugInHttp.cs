/*
 * Registers an HTTP remote-access plugin with the host. It supplies a node role, that role's icon,
 * two property pages (HTTP connection properties and user settings) and a client control for the
 * HTTP, WebBrowser and Html protocols. The role, property and image lists are linked only through
 * shared NodeRoleIds and ImageIds values, so those ids must stay consistent across the methods.
 * ExecuteCheck builds three status rows (IE emulation, Chromium, GeckoFx). As a side effect it
 * starts the Chromium and GeckoFx runtimes when the VC++ 2015 runtime is found, and Exit later
 * ends GeckoFx. Fix buttons on those rows call the private click handlers, which edit the per-user
 * browser-emulation registry value or open a download page.
 */
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using CommonHelper.Helper;
using System;
using System.Collections.Generic;
using CefSharp;
using CefSharp.WinForms;
using DevComponents.DotNetBar;
using System.Windows.Forms;
using Microsoft.Win32;
using PlugInHttp.Controls;
using PlugInHttp.DataObjects;
using PlugInHttp.Helper;
using PlugInHttp.Properties;

namespace PlugInHttp
{
    public class PlugInHttp : IPlugIn,
        IPlugInNodeRoleProperties,
        IPlugInNodeRoles,
        IPlugInImages,
        IPlugInComponentCheck,
        IPlugInConnectionControl,
        IPlugInExit
    {
        #region IPlugIn-Member
        /// <summary>
        /// Name des Plugins
        /// </summary>
        public string GetPlugInName { get { return Resources.PlugIn_Name; } }

        #endregion //IPlugIn-Member

        #region IPlugInNodeRoleProperties-Member

        /// <summary>
        /// Die vom Plugin zurückgelierferten Properties müssen zu den entsprechenden NodeRoles passen.
        /// </summary>
        /// <returns>Liste der Properties, die dieses Plugin anbietet</returns>
        public List<INodeRoleProperties> GetPlugInNodeRoleProperties()
        {
            List<INodeRoleProperties> properties = new List<INodeRoleProperties>();

            // The connection page applies to both the connections folder and single connections
            // and belongs to the RemoteAccessHTTP role declared in GetPlugInNodeRoles. The control
            // is named only by its full type-name string, so renaming or moving
            // ConnectionPropertiesControl means updating this string too.
            properties.Add(new NodeRoleProperties
            {
                NodeTypeIdList = new List<Guid> { NodeTypeIds.FolderConnections, NodeTypeIds.Connection },
                RolePropertiesId = NodeRolePropertyIds.HTTP_General,
                PropertyControlFullname = "PlugInHttp.Controls.ConnectionPropertiesControl",
                PropertyDataObject = new HttpConnectionProperties(),
                Text = Resources.NodeRoleProperties_HTTP_General_Text,
                NodeRoleId = NodeRoleIds.RemoteAccessHTTP,
                HelpTopicId = 2101
            });

            // The user-settings page pairs HttpSettingsControl with an HttpSettings data object,
            // which is the type that control's Properties setter accepts; any other object there
            // falls back to defaults.
            properties.Add(new NodeRoleProperties
            {
                NodeTypeId = NodeTypeIds.Settings,
                RolePropertiesId = NodeRolePropertyIds.UserSettings_Http,
                PropertyControlFullname = "PlugInHttp.Settings.HttpSettingsControl",
                AllowedUsageType = PropertiesAllowedUsageTypes.All,
                Text = Resources.NodeRole_HTTP_Text,
                PropertyDataObject = new HttpSettings(),
                NodeRoleId = NodeRoleIds.UserSettings,
                ShowAlways = true,
                HelpTopicId = 8956
            });

            return properties;
        }

        #endregion // IPlugInNodeRoleProperties-Member

        #region IPlugInNodeRoles-Member

        /// <summary>
        /// Die vom Plugin zurückgelierferten NodeRoles müssen auch zu den Properties passen.
        /// </summary>
        /// <returns>Die Liste der NodeRoles, die dieses Plugin anbietet</returns>
        public List<INodeRole> GetPlugInNodeRoles()
        {
            List<INodeRole> nodeRoles = new List<INodeRole>
            {
                new NodeRole
                {
                    // RemoteAccessHTTP must match the NodeRoleId used in
                    // GetPlugInNodeRoleProperties, and ImageIds.NodeRole_HTTP must match the image
                    // registered in GetPlugInImages.
                    NodeRoleId = NodeRoleIds.RemoteAccessHTTP,
                    NodeRoleGroupId = NodeRoleGroupIds.RemoteAccess,
                    Text = Resources.NodeRole_HTTP_Text,
                    ImageId = ImageIds.NodeRole_HTTP
                }
            };

            return nodeRoles;
        }

        #endregion // IPlugInNodeRoles-Member

        #region IPlugInImages-Member

        public List<IBaseImage> GetPlugInImages()
        {
            List<IBaseImage> images = new List<IBaseImage>
            {
                new BaseImage
                {
                    // This id is what links the icon to the HTTP node role returned by
                    // GetPlugInNodeRoles.
                    Icon = Resources.http,
                    ImageId = ImageIds.NodeRole_HTTP
                }
            };

            return images;
        }

        #endregion // IPlugInImages-Member

        #region IPlugInComponentCheck-Member

        /// <summary>
        /// Führt Prüfungen auf alle relevanten Komponenten aus.
        /// </summary>
        /// <returns>Liste der Prüfergebnisse</returns>
        public List<ComponentCheckData> ExecuteCheck()
        {
            // Always returns three rows in this order: IE emulation, Chromium, GeckoFx.
            List<ComponentCheckData> data = new List<ComponentCheckData>();

            // Internet Explorer Version prüfen
            ComponentCheckData checkData = new ComponentCheckData
            {
                Category = Resources.ComponentCheck_Category_IE
            };
            try
            {
                // If the IE version cannot be read from HKLM, the exception lands in the outer
                // catch, so the row becomes Error with no fix button.
                string currentIeVersion = GetIeVersion();
                try
                {
                    const string path = @"Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION";
                    // If the emulation key does not exist, rk is null and the GetValue call below
                    // throws, which gives the Warning result.
                    var rk = Registry.CurrentUser.OpenSubKey(path, false);
                    // Takes the executable's file name after the last backslash, e.g.
                    // "C:\Apps\Tool.exe" gives "Tool.exe", which is the value name used under the
                    // emulation key.
                    var programName = Application.ExecutablePath.Substring(Application.ExecutablePath.LastIndexOf('\\') + 1);
                    // A missing value yields the default -1. A value that is not an int makes the
                    // cast throw. Either way the result is a Warning unless the stored number
                    // equals the computed standards-mode number.
                    if ((int)rk.GetValue(programName, -1) == GetIeStandardsModeNumber(GetIeVersion()))
                    {
                        checkData.Result = ComponentCheckResult.OK;
                        checkData.Text = string.Format(Resources.VersionCorrect_Info, currentIeVersion);

                        // The button text here also selects the action: buttonFix_Click compares
                        // it with CompatibilityMode_TurnOn and deletes the value on a match, and
                        // otherwise writes it.
                        checkData.FixButtonText = Resources.CompatibilityMode_TurnOn;
                    }
                    else
                    {
                        // Throwing sends a mismatch into the same Warning branch as a missing key
                        // or value.
                        throw new Exception("error");
                    }
                }
                catch (Exception)
                {
                    checkData.Result = ComponentCheckResult.Warning;
                    checkData.Text = string.Format(Resources.VersionCheck_Warning, currentIeVersion);

                    checkData.FixButtonText = Resources.CompatibilityMode_TurnOff;
                }

                // The fix button is shown for both OK and Warning results, but not when the outer
                // catch produced Error.
                checkData.ShowFixButton = true;
                checkData.FixButtonClick = buttonFix_Click;
            }
            catch (Exception)
            {
                checkData.Result = ComponentCheckResult.Error;
                checkData.Text = Resources.VersionCheck_Error;
            }

            data.Add(checkData);

            // check vc++ builtable runntimes installed
            bool visualcplusplusruntimeInstalled = false;
            // Chooses the x86 or x64 runtime check by the bitness of the running process, not of
            // the OS.
            using (var vcppCheck = new MSVCPlusPlusCheck())
            {
                if (!OSHelper.Is64BitProc())
                {
                    if (vcppCheck.IsVC2015x86Installed())
                    {
                        visualcplusplusruntimeInstalled = true;
                    }
                }
                else
                {
                    if (vcppCheck.IsVC2015x64Installed())
                    {
                        visualcplusplusruntimeInstalled = true;
                    }
                }
            }

            // Housekeeping
            checkData = new ComponentCheckData
            {
                Category = Resources.ComponentCheck_Category_Chromium
            };

            // Stays false when the VC++ runtime is missing, so Chromium is reported as Error
            // without trying to start it.
            bool chromiumRunning = false;

            // check runtime only if vc+=runtime installed
            if (visualcplusplusruntimeInstalled)
            {
                try
                {
                    // CEF can be initialized only once per process, so the guard skips setup if it
                    // is already running. High-DPI support is enabled before Initialize.
                    if (!Cef.IsInitialized)
                    {
                        Cef.EnableHighDPISupport();
                        Cef.Initialize(new CefSettings(), true, null);
                    }

                    // Reads the state back after Initialize instead of assuming success.
                    chromiumRunning = Cef.IsInitialized;
                }
                catch (System.Exception)
                {
                    chromiumRunning = false;
                }
            }

            if (chromiumRunning)
            {
                checkData.Result = ComponentCheckResult.OK;
                checkData.Text = string.Format(Resources.ComponentCheck_Chromium_OK, Cef.ChromiumVersion);
            }
            else
            {
                checkData.Result = ComponentCheckResult.Error;
                checkData.Text = Resources.ComponentCheck_Chromium_Error;

                // The download hint and button appear only when the missing VC++ runtime explains
                // the failure. The Chromium row reuses the same download handler as GeckoFx.
                if (!visualcplusplusruntimeInstalled)
                {
                    checkData.Text += @" ";
                    checkData.Text += string.Format(Resources.ComponentCheck_VCRedist_Missing, OSHelper.Is64BitProc() ? "x64" : "x86");

                    checkData.FixButtonText = @"Download";
                    checkData.ShowFixButton = true;
                    checkData.FixButtonClick = buttonFixGecko_Click;
                }
            }

            data.Add(checkData);

            // Housekeeping
            checkData = new ComponentCheckData
            {
                Category = Resources.ComponentCheck_Category_GeckoFX
            };

            // if vc+=runtime installed, intialize gecko runtime
            if (visualcplusplusruntimeInstalled && !GeckoFxHelper.GeckoInitialized)
            {
                try
                {
                    // Start failures are swallowed; the result is taken from GeckoInitialized
                    // below.
                    GeckoFxHelper.Start();
                }
                catch (System.Exception)
                {
                }
            }

            // check if gecko runtime is running
            if (GeckoFxHelper.GeckoInitialized)
            {
                checkData.Result = ComponentCheckResult.OK;
                checkData.Text = string.Format(Resources.ComponentCheck_GeckoFX_OK, GeckoFxHelper.XulRunnerVersion);
            }
            else
            {
                checkData.Result = ComponentCheckResult.Error;
                checkData.Text = Resources.ComponentCheck_GeckoFX_Error;

                if (!visualcplusplusruntimeInstalled)
                {
                    checkData.Text += @" ";
                    checkData.Text += string.Format(Resources.ComponentCheck_VCRedist_Missing, OSHelper.Is64BitProc() ? "x64" : "x86");

                    checkData.FixButtonText = @"Download";
                    checkData.ShowFixButton = true;
                    checkData.FixButtonClick = buttonFixGecko_Click;
                }
            }

            data.Add(checkData);

            return data;
        }

        /// <summary>
        /// Öffnet die Download-Seite der VC++-Runtime.
        /// </summary>
        /// <param name="sender">Control-sender</param>
        /// <param name="e">EventArgs</param>
        private void buttonFixGecko_Click(object sender, EventArgs e)
        {
            CommonHelper.Helper.StartProcess.StartUrlProcess(
                @"https://www.microsoft.com/de-de/download/details.aspx?id=48145");
        }

        /// <summary>
        /// Button zum Aktivieren/Deaktivieren des Kompatibilitäts-Modus
        /// </summary>
        /// <param name="sender">Control-sender</param>
        /// <param name="e">EventArgs</param>
        private void buttonFix_Click(object sender, EventArgs e)
        {
            // The handler relies on the sender's Text to pick the action, so it ignores anything
            // that is not a ButtonX.
            if (!(sender is ButtonX)) return;
            ButtonX buttonX = (ButtonX)sender;

            // CreateSubKey opens the per-user key for writing and creates it if it is absent.
            RegistryKey rk = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION");

            try
            {
                var programName = Application.ExecutablePath.Substring(Application.ExecutablePath.LastIndexOf('\\') + 1);

                if (buttonX.Text == Resources.CompatibilityMode_TurnOn)
                {
                    GetIeStandardsModeNumber(GetIeVersion());

                    // Removing the value makes the next ExecuteCheck see -1, which reports a
                    // Warning. Any error here, including a value that does not exist, is reported
                    // through the catch below.
                    rk.DeleteValue(programName);
                }
                else
                {
                    // Writes the number that ExecuteCheck compares against, so the next check
                    // reports OK.
                    int internetExplorerEmulationMaxValue = GetIeStandardsModeNumber(GetIeVersion());
                    rk.SetValue(programName, internetExplorerEmulationMaxValue);
                }
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(buttonX.FindForm(), MessageTypes.Error,
                    Resources.ErrorFixingCompatibilityMode, ex);
            }
            finally
            {
                // The key is closed even when the edit fails.
                rk?.Close();
            }
        }

        /// <summary>
        /// Ermittelt die Version des Internet Explorers
        /// </summary>
        /// <returns>Versionsnummer</returns>
        private string GetIeVersion()
        {
            const string path = @"Software\Microsoft\Internet Explorer";
            // Reads the Version string under HKLM. A missing key or value throws, and callers rely
            // on that to report the check as failed.
            return Registry.LocalMachine.OpenSubKey(path).GetValue("Version").ToString();
        }

        /// <summary>
        /// Liefert die Versions-Nummer des IE-Versions-Strings
        /// </summary>
        /// <param name="version">IE-Versions-String</param>
        /// <returns>Die Versions-Nummer</returns>
        private int GetIeStandardsModeNumber(string version)
        {
            try
            {
                // Uses only the first character of the version string, e.g. "9.0.8112" gives 9 *
                // 1000 = 9000. A non-digit first character or an empty string returns 0.
                return int.Parse(version.Substring(0, 1)) * 1000;
            }
            catch (Exception)
            {
                return 0;
            }
        }

        #endregion // IPlugInComponentCheck-Member

        #region IPlugInConnectionControl-Member

        /// <summary>
        /// Each supported call returns a new HttpClientControl instance.
        /// </summary>
        public IClientControl GetClientControl(ConnectionProtocols protocol)
        {
            // HTTP and the internal web pages (WebBrowser, Html) get a control. Every other protocol yields null.
            if (protocol == ConnectionProtocols.HTTP || protocol == ConnectionProtocols.WebBrowser || protocol == ConnectionProtocols.Html) return new HttpClientControl();

            return null;
        }
        #endregion // IPlugInConnectionControl-Member

        #region IPlugInExit-Member

        public void Exit()
        {
            // Nothing is torn down unless GeckoFx was started, for example by ExecuteCheck. Errors
            // during shutdown are ignored.
            if (!GeckoFxHelper.GeckoInitialized) return;

            try
            {
                GeckoFxHelper.EndGecko();
            }
            catch (Exception) { }
        }

        #endregion // IPlugInExit-Member
    }

}
