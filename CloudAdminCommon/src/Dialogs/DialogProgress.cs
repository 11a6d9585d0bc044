/*
 * Shows a label, a progress bar and a Cancel button for work done by a BackgroundWorker. The
 * caller updates it with SetProgress and closes it, because Cancel itself does not close the form.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>Shows the progress of a background job; Cancel asks the assigned worker to stop.</summary>
    public class DialogProgress : Office2007Form
    {
        private readonly Label m_Text = new Label { AutoSize = false, Dock = DockStyle.Top, Height = 36 };
        private readonly ProgressBar m_Progress = new ProgressBar { Dock = DockStyle.Top, Height = 20 };
        private readonly ButtonX m_Cancel = new ButtonX { Text = CloudAdminResources.Resources.ButtonCancel, Dock = DockStyle.Bottom, Height = 24 };

        public DialogProgress()
        {
            Text = "Progress";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(360, 96);
            Padding = new Padding(8);
            // Controls docked Top are laid out starting from the last one added, so the label ends
            // up above the bar.
            Controls.Add(m_Progress);
            Controls.Add(m_Text);
            Controls.Add(m_Cancel);
            // Cancel only requests a stop; the worker has to watch CancellationPending. The button
            // is disabled after one click, even when no worker is assigned.
            m_Cancel.Click += (s, e) =>
            {
                if (AssignedBackgroundWorker != null && AssignedBackgroundWorker.WorkerSupportsCancellation)
                    AssignedBackgroundWorker.CancelAsync();
                m_Cancel.Enabled = false;
            };
        }

        /// <summary>The worker that Cancel stops.</summary>
        public BackgroundWorker AssignedBackgroundWorker { get; set; }

        public void SetProgress(string text, int percent)
        {
            m_Text.Text = text;
            // Out-of-range values are clamped: 150 shows as 100 and -5 shows as 0.
            m_Progress.Value = System.Math.Max(0, System.Math.Min(100, percent));
        }
    }
}
