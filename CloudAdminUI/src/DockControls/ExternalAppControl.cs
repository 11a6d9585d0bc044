using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using TD.SandDock;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// The tab of an external application: Start runs the program with the item's arguments in
    /// the item's working folder and the tab closes when the program ends. Drawing the program's
    /// window into the tab (Grab) needs Windows window handles; here the tab shows what runs.
    /// </summary>
    public class ExternalAppControl : UserControl, IExtAppDocument, IFloatExtension
    {
        private readonly Label m_Info = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
        private DockControl m_DockControl;

        public ExternalAppControl()
        {
            Controls.Add(m_Info);
        }

        public event ExtAppEventHandlerDelegate AppStarted;
        public event ExtAppEventHandlerDelegate AppStopped;

        public Icon FloatWindowIcon { get; set; }

        public ExtAppParameter ExternalAppParams { get; private set; }

        /// <summary>The started program's process.</summary>
        public Process ExtAppProcess { get; private set; }

        /// <summary>
        /// Starts the program (without its arguments when noArgs) in the window. The credentials
        /// (credId) are already part of the arguments the ExtAppManager built.
        /// </summary>
        public void Start(ExtAppParameter extAppParams, DockControl dockWin, bool noArgs, Guid credId)
        {
            ExternalAppParams = extAppParams;
            m_DockControl = dockWin;
            ExtAppProperties props = extAppParams.ExtAppProperties;
            ProcessStartInfo startInfo = new ProcessStartInfo(props.Filename)
            {
                Arguments = noArgs ? string.Empty : extAppParams.Arguments ?? props.Arguments,
                UseShellExecute = false
            };
            if (!string.IsNullOrEmpty(props.WorkingDirectory))
                startInfo.WorkingDirectory = props.WorkingDirectory;
            else if (Path.IsPathRooted(props.Filename))
                startInfo.WorkingDirectory = Path.GetDirectoryName(props.Filename);

            Process process = new Process { StartInfo = startInfo, EnableRaisingEvents = true };
            process.Exited += Process_Exited;
            try
            {
                process.Start();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException(string.Format(Properties.Resources.MessageBox_ExtApp_CantStartApp_Error, ex.Message), ex);
            }
            ExtAppProcess = process;

            string title = extAppParams.BaseItem == null ? Path.GetFileName(props.Filename) : extAppParams.BaseItem.Text;
            dockWin.Text = title;
            m_Info.Text = title + Environment.NewLine + props.Filename + " " + startInfo.Arguments + Environment.NewLine + "PID " + process.Id;
            AppStarted?.Invoke(ItemId, this);
        }

        /// <summary>Would draw the program's main window into the tab; window handles of other programs are Windows-only.</summary>
        public void Grab(ExtAppParameter extAppParams)
        {
        }

        private Guid ItemId
        {
            get { return ExternalAppParams.BaseItem == null ? Guid.Empty : ExternalAppParams.BaseItem.ItemId; }
        }

        private void Process_Exited(object sender, EventArgs e)
        {
            if (IsDisposed)
                return;
            if (!IsHandleCreated)
            {
                // ended before the tab was shown: closed once the tab exists
                HandleCreated += (s, args) => BeginInvoke(new EventHandler(Process_Exited), sender, e);
                return;
            }
            if (InvokeRequired)
            {
                BeginInvoke(new EventHandler(Process_Exited), sender, e);
                return;
            }
            AppStopped?.Invoke(ItemId, this);
            if (m_DockControl != null)
                m_DockControl.Close();
        }
    }
}
