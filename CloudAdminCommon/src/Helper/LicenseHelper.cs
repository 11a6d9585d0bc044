using System;
using System.IO;
using CloudAdminCommon.Access;
using CommonHelper.License;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Helper
{
    /// <summary>Installs licence files.</summary>
    public static class LicenseHelper
    {
        /// <summary>
        /// Installs the licence in the file when its terms verify against the maker's signature;
        /// a time-bombed licence starts its time bomb now. A file that does not verify is refused
        /// with false and the reason: in silent mode as a line of the output file, otherwise in a
        /// dialog when showMessage is set. The installed licence is not changed then.
        /// </summary>
        public static bool ImportNewLicenseFromFile(string file, bool showMessage)
        {
            try
            {
                string text = File.ReadAllText(file);
                LicenseClass license = LicenseHandler.GetLicenseFromText(text);
                if (license.IsTimeBombed)
                {
                    DateTime now = DataAccessor.GetCurrentDate();
                    text = LicenseHandler.SetTimeBombInfoToLicense(text, new TimeBomb { InstallDate = now, LastLogonDate = now });
                }
                ConfigDataAccessor.LicenseText = text;
                return true;
            }
            catch (Exception ex)
            {
                string message = "The licence file " + file + " was not imported: " + ex.Message;
                if (ConfigDataAccessor.RunInSilentMode)
                {
                    if (!string.IsNullOrEmpty(ConfigDataAccessor.SilentModeOutputFile))
                        File.AppendAllText(ConfigDataAccessor.SilentModeOutputFile, message + Environment.NewLine);
                }
                else if (showMessage)
                {
                    TaskDialog.Show(new TaskDialogInfo(ProgramName.Fullname, eTaskDialogIcon.Shield, "Import licence", message, eTaskDialogButton.Ok));
                }
                return false;
            }
        }
    }
}
