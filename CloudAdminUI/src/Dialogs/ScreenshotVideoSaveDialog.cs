/*
 * Confirms that a screenshot or video was saved and offers follow-up actions. The caller sets
 * ScreenshotVideoPath, IsVideo and, for screenshots, ScreenshotImage before showing the form.
 * OnLoad reads them to choose the texts, copy the path to the clipboard and add the buttons, so
 * later changes do not alter which buttons exist. Every button goes through AddButton, which runs
 * its action and then closes the form. Closing writes the "do not show again" choice to the media
 * settings.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Tells that a screenshot or video was saved (its path is put on the clipboard) and offers
    /// to open it or its folder, or to copy the path or the picture. "Do not show again" turns
    /// the confirmation off in the media settings.
    /// </summary>
    public class ScreenshotVideoSaveDialog : Office2007Form
    {
        private readonly LabelX m_Info = new LabelX { Dock = DockStyle.Top, Height = 40, WordWrap = true };
        private readonly FlowLayoutPanel m_Buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
        private readonly CheckBoxX m_DontShow = new CheckBoxX { Dock = DockStyle.Bottom, Text = Properties.Resources.ScreenshotDialog_DontShowThisAgain_Text };

        public ScreenshotVideoSaveDialog()
        {
            Text = Properties.Resources.ShowScreenshotVideoConfirmationDialog_Text;
            ClientSize = new Size(420, 230);
            StartPosition = FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            Padding = new Padding(8);
            // The Fill panel is added first and the Top and Bottom controls after it. WinForms
            // docks later-added controls first, so the label and check box claim their edges and
            // the buttons fill only the space left between them.
            Controls.Add(m_Buttons);
            Controls.Add(m_DontShow);
            Controls.Add(m_Info);
        }

        public string ScreenshotVideoPath { get; set; }
        public Image ScreenshotImage { get; set; }
        public bool IsVideo { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_Info.Text = IsVideo ? Properties.Resources.ScreenshotDialog_TheVideoHasBeenSaved_Text : Properties.Resources.ScreenshotDialog_TheScreenshotHasBeenSaved_Text;
            // Clipboard.SetText throws for null or empty text, so the path is copied only when one
            // is set.
            if (!string.IsNullOrEmpty(ScreenshotVideoPath))
                Clipboard.SetText(ScreenshotVideoPath);

            AddButton(IsVideo ? Properties.Resources.ScreenshotDialog_OpenVideo_Text : Properties.Resources.ScreenshotDialog_OpenScreenshot_Text, () => Open(ScreenshotVideoPath));
            // The folder is derived from the path, e.g. C:\Shots\a.png opens C:\Shots.
            AddButton(Properties.Resources.ScreenshotDialog_OpenFolder_Text, () => Open(Path.GetDirectoryName(ScreenshotVideoPath)));
            AddButton(IsVideo ? Properties.Resources.ScreenshotDialog_CopyVideoPath_Text : Properties.Resources.ScreenshotDialog_CopyScreenshotPath_Text, () => Clipboard.SetText(ScreenshotVideoPath));
            // Copying the picture is offered only for a screenshot whose image was handed in.
            if (!IsVideo && ScreenshotImage != null)
                AddButton(Properties.Resources.ScreenshotDialog_CopyScreenshot_Text, () => Clipboard.SetImage(ScreenshotImage));
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Runs on every way of closing, whether by a button or the title bar. The settings
            // object is read, changed and assigned back so the accessor stores it. An unchecked
            // box leaves the settings as they were.
            if (m_DontShow.Checked)
            {
                MediaSettings settings = ConfigDataAccessor.MediaSettings;
                settings.ShowConfirmationDialog = false;
                ConfigDataAccessor.MediaSettings = settings;
            }
            base.OnFormClosed(e);
        }

        private void AddButton(string text, Action action)
        {
            // Width 390 fits the 404 pixels left inside the 420-pixel client width after 8 pixels
            // of padding on each side.
            ButtonX button = new ButtonX { Text = text, Width = 390, Height = 24 };
            button.Click += (s, e) =>
            {
                action();
                Close();
            };
            m_Buttons.Controls.Add(button);
        }

        private void Open(string path)
        {
            try
            {
                // Shell execution opens a file with its associated program and a folder in the
                // file browser. A failure is reported through the message list with the path
                // instead of being thrown.
                Process.Start(new ProcessStartInfo(path) { UseShellExecute = true });
            }
            catch (Exception ex)
            {
                CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Error, path, ex);
            }
        }
    }
}
