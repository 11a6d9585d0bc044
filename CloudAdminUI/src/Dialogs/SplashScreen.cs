/*
 * Builds the startup info dialog around the current license. The constructor picks the header
 * image, texts and layout for an evaluation or a non-evaluation license, then fills the
 * remaining-time label and may disable Continue. Callers open it through StartDialog and read the
 * result set by the button handlers: OK to go on, or Retry after a license import that asks for a
 * restart. The other handlers open web pages whose addresses are kept in control Tags or
 * resources.
 */
using CloudAdminCommon.Access;
using CloudAdminCommon.Helper;
using CloudAdminResources;
using DevComponents.DotNetBar;
using System;
using System.Drawing;
using System.Windows.Forms;
using CommonHelper.Helper;
using License = CommonHelper.License;

namespace CloudAdminUI.Dialogs
{
    public partial class SplashScreen : Office2007Form
    {
        public SplashScreen()
        {
            InitializeComponent();

            Text = ProgramName.Fullname;

            labelXEvalOver.Visible = false;

            CustomButtonStyles.SetGreenButtonStyle();

            buttonXContinue.Text = Properties.Resources.SplashScreen_Button_Start;
            buttonXImportLicense.Text = Properties.Resources.SplashScreen_Button_ImportLicense;
            buttonXBuy.Text = Properties.Resources.SplashScreen_Button_BuyFullVersion;
            panelExMoreInfo.Text = Properties.Resources.SplashScreen_Panel_MoreInfo;
            panelExMoreInfo.Tag = Properties.Resources.SplashScreen_LandingPage_Url;
            if (ConfigDataAccessor.License.EvalLicense)
            {
                pictureBoxHeader.Image = Properties.Resources.header_eval_image;
                labelXInfoText.Text = Properties.Resources.SplashScreen_EvalInfo;
                labelXEvalOver.Text = Properties.Resources.SplashScreen_EvalOver;
                buttonXRegisterFreeware.Text = Properties.Resources.SplashScreen_Button_RegisterFreeware;
                buttonXBuy.Tag = Properties.Resources.SplashScreen_OrderLicense_Url;
            }
            else
            {
                // The non-evaluation layout is 40 pixels taller, so the form and header grow by 40
                // and the controls below the header move down by the same amount.
                Height += 40;
                pictureBoxHeader.Height += 40;
                labelXInfoText.Location = new Point(labelXInfoText.Location.X, labelXInfoText.Location.Y + 40);
                labelXEvalOver.Location = new Point(labelXEvalOver.Location.X, labelXEvalOver.Location.Y + 40);
                buttonXRegisterFreeware.Location = new Point(buttonXRegisterFreeware.Location.X, buttonXRegisterFreeware.Location.Y + 40);
                buttonXBuy.Location = new Point(buttonXBuy.Location.X, buttonXBuy.Location.Y + 40);
                buttonXContinue.Location = new Point(buttonXContinue.Location.X, buttonXContinue.Location.Y + 40);
                buttonXImportLicense.Location = new Point(buttonXImportLicense.Location.X, buttonXImportLicense.Location.Y + 40);
                panelExMoreInfo.Location = new Point(panelExMoreInfo.Location.X, panelExMoreInfo.Location.Y + 40);
                labelXLeftTime.Location = new Point(labelXLeftTime.Location.X, labelXLeftTime.Location.Y + 40);
                pictureBox1.Location = new Point(labelXLeftTime.Location.X, labelXLeftTime.Location.Y + 40);

                pictureBoxHeader.Image = Properties.Resources.header_freeware_image;
                labelXInfoText.Text = Properties.Resources.SplashScreen_FreewareInfo;
                labelXEvalOver.Text = Properties.Resources.SplashScreen_EvalOver;
                buttonXRegisterFreeware.Text = Properties.Resources.SplashScreen_Button_RegisterFreeware;
                buttonXBuy.Tag = Properties.Resources.SplashScreen_OrderLicense_Url;
                buttonXContinue.Text = Properties.Resources.SplashScreen_Button_StartNow;
                //hide registerbutton
                buttonXRegisterFreeware.Visible = false;
            }

            if (ConfigDataAccessor.BetaBuild)
            {
                // Beta builds keep the import button shown but unusable.
                buttonXImportLicense.Enabled = false;
            }

            if (ConfigDataAccessor.License.IsTimeBombed)
            {
                //show time left
                try
                {
                    // An exception while reading the time bomb data or comparing dates is handled
                    // like an expired license in the catch below, so a license that cannot be
                    // checked does not let the user continue.
                    var timeBomb = License.LicenseHandler.GetTimeBombInfoFromLicense(ConfigDataAccessor.LicenseText);
                    var dayNow = DataAccessor.GetCurrentDate();
                    int leftTime = 0;
                    // When the license has expired, Continue is disabled and leftTime stays 0, but
                    // the label that shows it is hidden.
                    if (ConfigDataAccessor.CheckForExpiredLicense(timeBomb, dayNow, ConfigDataAccessor.License))
                    {
                        buttonXContinue.Enabled = false;
                        labelXEvalOver.Visible = true;
                        labelXLeftTime.Visible = false;
                    }
                    else
                    {
                        // Days left is the allowed period minus whole days since installation. For
                        // example, ExpireDays 30 and an install date 12 days and some hours ago
                        // gives 30 - 12 = 18.
                        leftTime = ConfigDataAccessor.License.ExpireDays - (dayNow.Subtract(timeBomb.InstallDate)).Days;
                    }
                    labelXLeftTime.Text = string.Format(Properties.Resources.SplashScreen_EvalTimeLeft, leftTime);
                }
                catch (Exception)
                {
                    buttonXContinue.Enabled = false;
                    labelXEvalOver.Visible = true;
                    labelXLeftTime.Visible = false;
                }
            }
            else if (ConfigDataAccessor.License.ProdLicType == License.ProductType.FREE)
            {
                // The time-bomb check comes first, so a free product without a time bomb shows the
                // freeware text instead of a count.
                labelXLeftTime.Text = Properties.Resources.SplashScreen_UsingFreeware;
            }
            else
            {
                // Any other license shows the time-left text with a placeholder in place of a
                // number.
                labelXLeftTime.Text = string.Format(Properties.Resources.SplashScreen_EvalTimeLeft, "??");
            }

            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Returns OK when Continue was clicked and Retry after a license was imported and the
        /// restart message was shown.
        /// </summary>
        public DialogResult StartDialog()
        {
            return ShowDialog();
        }

        #region EventHandler
        private void buttonXBuy_Click(object sender, EventArgs e)
        {
            // The Tag holds the order URL, which both constructor branches set. The cast expects a
            // string.
            StartProcess.StartUrlProcess((string)buttonXBuy.Tag);
        }

        private void buttonXContinue_Click(object sender, EventArgs e)
        {
            // The result is set before Close so that ShowDialog reports OK.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void buttonXImportLicense_Click(object sender, EventArgs e)
        {
            openFileDialog1.Filter = Properties.Resources.InfoAbout_ImportLicense_FileFilter;
            openFileDialog1.FileName = string.Empty;
            // The picker starts in the process working directory, and RestoreDirectory puts that
            // directory back if the user browses elsewhere.
            openFileDialog1.InitialDirectory = System.IO.Directory.GetCurrentDirectory();
            openFileDialog1.RestoreDirectory = true;
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // Guards against an OK result that comes with no file name.
                if (!openFileDialog1.FileName.Equals(String.Empty))
                {
                    // Only a successful import closes the dialog. On failure the dialog stays open
                    // for another try.
                    if (LicenseHelper.ImportNewLicenseFromFile(openFileDialog1.FileName, true))
                    {
                        MessageBox.Show(this, Properties.Resources.RestartApp_Info, Resources.Information,
                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                        DialogResult = DialogResult.Retry;
                        Close();
                    }
                }
            }
        }

        private void buttonXRegisterFreeware_Click(object sender, EventArgs e)
        {
            // Reachable only with an evaluation license, because the other branch hides this
            // button.
            StartProcess.StartUrlProcess(Properties.Resources.SplashScreen_FreewareReg_Url);
        }

        private void panelExMoreInfo_Click(object sender, EventArgs e)
        {
            // The Tag was set to the landing page URL in the constructor.
            StartProcess.StartUrlProcess((string)panelExMoreInfo.Tag);
        }
        #endregion EventHandler
    }
}
