/*
 * Builds an about dialog in code through DialogLayout rows: program name, version, a read-only box
 * with the licence state, a read-only box of notices, an import button and a close button. The
 * constructor ends by calling ShowLicense, and ImportLicense calls it again after a successful
 * import, so the licence box shows ConfigDataAccessor.License as read at the last refresh.
 */
using System;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CommonHelper.License;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>Shows the program's name and version, the state of the installed licence and the notices; a licence file can be imported.</summary>
    public class DialogInfoAbout : Office2007Form
    {
        /// <summary>
        /// Filled only by ShowLicense; LicenseInfo reads its text back.
        /// </summary>
        private readonly TextBoxX m_License;

        public DialogInfoAbout()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, Properties.Resources.InfoAbout_Title, 380);
            DialogLayout.Row(table, null, new LabelX { Text = ProgramName.Fullname, Font = new System.Drawing.Font(Font.FontFamily, 12, System.Drawing.FontStyle.Bold), Height = 26 });
            DialogLayout.Row(table, "Version:", new LabelX { Text = Version, Height = 20 });
            m_License = DialogLayout.Row(table, null, new TextBoxX { Multiline = true, ReadOnly = true, Height = 60 });
            DialogLayout.Row(table, null, new TextBoxX
            {
                Multiline = true,
                ReadOnly = true,
                Height = 80,
                Text = Properties.Resources.ProductCopyright + Environment.NewLine + Properties.Resources.ProductVendor + " - " + Properties.Resources.ProductVendorUrl
                    + Environment.NewLine + Properties.Resources.InfoAbout_PuttyInfo + Environment.NewLine + Properties.Resources.InfoAbout_VNCLicInfo + Environment.NewLine + Properties.Resources.InfoAbout_SharpAvi
            });
            ButtonX import = DialogLayout.Row(table, null, new ButtonX { Text = Properties.Resources.InfoAbout_ImportLicense, AutoSize = true });
            import.Dock = DockStyle.None;
            import.Anchor = AnchorStyles.Right;
            ButtonX close = DialogLayout.Row(table, null, new ButtonX { Text = CloudAdminResources.Resources.ButtonClose, DialogResult = DialogResult.OK });
            close.Dock = DockStyle.None;
            close.Anchor = AnchorStyles.Right;
            // Enter and Esc both press Close, whose DialogResult.OK closes the form.
            AcceptButton = CancelButton = close;
            import.Click += (s, e) => ImportLicense();
            ShowLicense();
        }

        /// <summary>The program's version (of the started program, else of this part).</summary>
        public static string Version
        {
            // GetEntryAssembly is null when no managed entry assembly started the process, such as
            // under a designer or a native host, hence the fallback to this assembly's version.
            get { return (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version.ToString(); }
        }

        /// <summary>The shown licence state.</summary>
        public string LicenseInfo
        {
            get { return m_License.Text; }
        }

        /// <summary>
        /// Rebuilds the licence text from scratch: type with the evaluation note, expiry date and
        /// days left, then maintenance end. An exception while reading replaces the remaining lines
        /// with an error line and the exception message, so the dialog still opens.
        /// </summary>
        private void ShowLicense()
        {
            StringBuilder text = new StringBuilder();
            try
            {
                LicenseClass license = ConfigDataAccessor.License;
                text.AppendLine(license.ProdLicType.ToString() + (license.EvalLicense ? " (" + Properties.Resources.InfoAbout_Eval_Comment + ")" : string.Empty));
                if (license.IsTimeBombed)
                {
                    TimeBomb timeBomb = LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);
                    // Expiry counts from the install date kept in the licence text. Example:
                    // ExpireDays 30 and an install 40 days ago give an expiry 10 days in the past,
                    // and the next line shows 0 days left because of Math.Max.
                    DateTime expires = timeBomb.InstallDate.AddDays(license.ExpireDays);
                    text.AppendLine(Properties.Resources.InfoAbout_LicenseExpireDate + " " + expires.ToShortDateString());
                    text.AppendLine(Properties.Resources.InfoAbout_LicenseDaysLeft + " " + Math.Max(0, (expires - DataAccessor.GetCurrentDate()).Days));
                }
                else
                    text.AppendLine(Properties.Resources.InfoAbout_LicenseExpireDate + " " + Properties.Resources.InfoAbout_NoExpiration);
                text.AppendLine(Properties.Resources.InfoAbout_SubscriptionInfo + " " + license.MaintenanceEnd.ToShortDateString());
            }
            catch (Exception ex)
            {
                text.AppendLine(Properties.Resources.InfoAbout_ErrorReadingLicense);
                text.AppendLine(ex.Message);
            }
            // TrimEnd drops the newline left by the last AppendLine.
            m_License.Text = text.ToString().TrimEnd();
        }

        private void ImportLicense()
        {
            using (OpenFileDialog dialog = new OpenFileDialog { Filter = "*.lic|*.lic|*.*|*.*" })
            {
                // The box is refreshed only when the import reports success; a cancelled dialog or
                // failed import leaves the old text.
                if (dialog.ShowDialog(this) == DialogResult.OK && LicenseHelper.ImportNewLicenseFromFile(dialog.FileName, true))
                    ShowLicense();
            }
        }
    }
}
