using System;
using System.Windows.Forms;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>
    /// Shows the command line that runs the folder's sync without the window (for a scheduled
    /// task), to read or copy.
    /// </summary>
    public class SyncCommandLineInfo : Form
    {
        public SyncCommandLineInfo(string syncType, Guid itemId)
        {
            Text = "Command line sync";
            Width = 600;
            Height = 200;
            StartPosition = FormStartPosition.CenterParent;
            TextBox commandLine = new TextBox
            {
                Dock = DockStyle.Fill,
                Multiline = true,
                ReadOnly = true,
                Text = GetCommandLine(syncType, itemId)
            };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            Button close = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
            Button copy = new Button { Text = "Copy" };
            copy.Click += (sender, e) => Clipboard.SetText(commandLine.Text);
            buttons.Controls.Add(close);
            buttons.Controls.Add(copy);
            Controls.Add(commandLine);
            Controls.Add(buttons);
            CancelButton = close;
        }

        /// <summary>The program with the switches CmdLineArguments reads for a sync.</summary>
        private static string GetCommandLine(string syncType, Guid itemId)
        {
            return "\"" + Application.ExecutablePath + "\" /SyncAction:" + syncType + " /SyncId:" + itemId + " /SyncOutputFile:\"sync.log\"";
        }
    }
}
