/*
 * Builds a fixed dialog with an info label, a LocalResourcesControl prepared from the given
 * properties and RDP control, and OK and Cancel buttons. Both buttons close the dialog through
 * their DialogResult, with no click handlers. The three public properties query the tree control
 * on every read, so they return its state at that moment; the dialog result tells whether that
 * state was accepted.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using PlugInRDP.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.RDPControl;
using PlugInRDP.Properties;

namespace PlugInRDP.Dialogs
{
    /// <summary>
    /// Lets the user pick the local drives to redirect, among those the RDP client finds, and whether
    /// drives attached later are redirected. On OK the choice is read back from the tree.
    /// </summary>
    public class LocalResourcesDialog : Form
    {
        private readonly LocalResourcesControl m_ResourcesControl;

        public LocalResourcesDialog(RDPLocalResourcesProperties props, RdpControl rdpControl)
        {
            Text = Resources.LocalResourcesDialog_Title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(400, 360);

            Label labelInfo = new Label();
            labelInfo.Text = Resources.LocalResourcesDialog_Info;
            labelInfo.Dock = DockStyle.Top;
            labelInfo.Height = 80;

            m_ResourcesControl = new LocalResourcesControl();
            m_ResourcesControl.Dock = DockStyle.Fill;
            m_ResourcesControl.InitNodes(props, rdpControl);

            Button buttonOK = new Button();
            buttonOK.Text = CloudAdminResources.Resources.ButtonOK;
            buttonOK.DialogResult = DialogResult.OK;
            buttonOK.Dock = DockStyle.Right;
            Button buttonCancel = new Button();
            buttonCancel.Text = CloudAdminResources.Resources.ButtonCancel;
            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonCancel.Dock = DockStyle.Right;
            Panel panelButtons = new Panel();
            panelButtons.Dock = DockStyle.Bottom;
            panelButtons.Height = 30;
            panelButtons.Controls.Add(buttonOK);
            panelButtons.Controls.Add(buttonCancel);

            // Adding the Fill control first and the edge-docked controls after it lets the label
            // and the button panel claim their edges before the tree fills what remains.
            Controls.Add(m_ResourcesControl);
            Controls.Add(labelInfo);
            Controls.Add(panelButtons);
            AcceptButton = buttonOK;
            CancelButton = buttonCancel;
        }

        /// <summary>Unchecked: no drives; Checked: all drives; Indeterminate: the drives in RdpDrives.</summary>
        public CheckState DriveMapping
        {
            // Read live from the tree on every access, so the value reflects edits even after
            // Cancel; check the dialog result before using it.
            get { return m_ResourcesControl.GetDriveMapping(); }
        }

        public List<RdpDrive> RdpDrives
        {
            get { return m_ResourcesControl.GetDrivesFromTree(); }
        }

        public bool DynamicDrives
        {
            get { return m_ResourcesControl.GetDynamicDrives(); }
        }
    }
}
