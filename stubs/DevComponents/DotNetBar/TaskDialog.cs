// Stand-in for DevComponents DotNetBar: TaskDialog, a modal message dialog with title, header, text and buttons.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eTaskDialogIcon
    {
        Accept, AccessDenied, Application, Database, DataWarning, Delete, Exclamation, Hand, Help,
        Information, Information2, Key, Lock, Script, Seal, Shield, ShieldError, Stop, Warning
    }

    [Flags]
    public enum eTaskDialogButton
    {
        Ok = 1, Yes = 2, No = 4, Cancel = 8,
        OK = Ok, YesNo = Yes | No
    }

    public enum eTaskDialogResult { None, Ok, Yes, No, Cancel }

    public class TaskDialogInfo
    {
        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons)
        {
            Title = title; TaskDialogIcon = icon; Header = header; Text = text; DialogButtons = buttons;
        }

        internal string Title { get; }
        internal eTaskDialogIcon TaskDialogIcon { get; }
        internal string Header { get; }
        internal string Text { get; }
        internal eTaskDialogButton DialogButtons { get; }
    }

    public static class TaskDialog
    {
        public static eTaskDialogResult Show(TaskDialogInfo info) => Show(null, info);

        /// <summary>Shows the dialog modally and returns the button pressed; None when closed otherwise
        /// or when there is no desktop to show it on.</summary>
        public static eTaskDialogResult Show(IWin32Window owner, TaskDialogInfo info)
        {
            // With no desktop, the stub shows nothing and returns None. The real TaskDialog tries
            // to show its dialog anyway.
            if (!HasDesktop())
                return eTaskDialogResult.None;
            using (TaskDialogForm form = new TaskDialogForm(info))
            {
                Control ownerControl = owner as Control;
                Form ownerForm = ownerControl?.FindForm();
                if (ownerForm != null && ownerForm.Visible)
                    form.ShowDialog(ownerForm);
                else
                    form.ShowDialog();
                return form.Result;
            }
        }

        static bool HasDesktop()
        {
            if (Environment.OSVersion.Platform == PlatformID.Unix || Environment.OSVersion.Platform == PlatformID.MacOSX)
                return !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"));
            return Environment.UserInteractive;
        }

        /// <summary>
        /// The stub maps each kind to one of a few Windows system icons, so several kinds share a
        /// picture. Kinds not listed, such as Database or Script, show the information icon. The
        /// real TaskDialog draws its own image for each value.
        /// </summary>
        static Icon SystemIconFor(eTaskDialogIcon icon)
        {
            switch (icon)
            {
                case eTaskDialogIcon.Exclamation:
                case eTaskDialogIcon.Warning:
                case eTaskDialogIcon.DataWarning: return SystemIcons.Warning;
                case eTaskDialogIcon.Hand:
                case eTaskDialogIcon.Stop:
                case eTaskDialogIcon.ShieldError:
                case eTaskDialogIcon.AccessDenied:
                case eTaskDialogIcon.Delete: return SystemIcons.Error;
                case eTaskDialogIcon.Help: return SystemIcons.Question;
                case eTaskDialogIcon.Shield:
                case eTaskDialogIcon.Lock:
                case eTaskDialogIcon.Key: return SystemIcons.Shield;
                default: return SystemIcons.Information;
            }
        }

        sealed class TaskDialogForm : Form
        {
            public eTaskDialogResult Result = eTaskDialogResult.None;

            public TaskDialogForm(TaskDialogInfo info)
            {
                Text = info.Title ?? string.Empty;
                FormBorderStyle = FormBorderStyle.FixedDialog;
                MinimizeBox = MaximizeBox = false;
                ShowInTaskbar = false;
                StartPosition = FormStartPosition.CenterParent;
                AutoSize = true;
                AutoSizeMode = AutoSizeMode.GrowAndShrink;
                Padding = new Padding(10);

                TableLayoutPanel table = new TableLayoutPanel { AutoSize = true, ColumnCount = 2, RowCount = 3, Dock = DockStyle.Fill };
                Icon icon = SystemIconFor(info.TaskDialogIcon);
                if (icon != null)
                    table.Controls.Add(new PictureBox { Image = icon.ToBitmap(), Size = new Size(36, 36), SizeMode = PictureBoxSizeMode.CenterImage }, 0, 0);
                table.Controls.Add(new Label { Text = info.Header ?? string.Empty, AutoSize = true, MaximumSize = new Size(420, 0), Font = new Font(Font, FontStyle.Bold), Margin = new Padding(3, 10, 3, 6) }, 1, 0);
                table.Controls.Add(new Label { Text = info.Text ?? string.Empty, AutoSize = true, MaximumSize = new Size(420, 0), Margin = new Padding(3, 0, 3, 12) }, 1, 1);

                FlowLayoutPanel buttons = new FlowLayoutPanel { AutoSize = true, FlowDirection = FlowDirection.RightToLeft, Dock = DockStyle.Fill };
                eTaskDialogButton flags = info.DialogButtons == 0 ? eTaskDialogButton.Ok : info.DialogButtons;
                // Added right to left: Cancel, No, Yes, Ok.
                AddButton(buttons, flags, eTaskDialogButton.Cancel, "Cancel", eTaskDialogResult.Cancel);
                AddButton(buttons, flags, eTaskDialogButton.No, "No", eTaskDialogResult.No);
                AddButton(buttons, flags, eTaskDialogButton.Yes, "Yes", eTaskDialogResult.Yes);
                AddButton(buttons, flags, eTaskDialogButton.Ok, "OK", eTaskDialogResult.Ok);
                table.Controls.Add(buttons, 0, 2);
                table.SetColumnSpan(buttons, 2);
                Controls.Add(table);
            }

            void AddButton(FlowLayoutPanel panel, eTaskDialogButton flags, eTaskDialogButton flag, string text, eTaskDialogResult result)
            {
                if ((flags & flag) == 0)
                    return;
                Button button = new Button { Text = text, Tag = result };
                button.Click += (s, e) => { Result = result; DialogResult = DialogResult.OK; };
                panel.Controls.Add(button);
                if (result == eTaskDialogResult.Ok || result == eTaskDialogResult.Yes)
                    AcceptButton = button;
                if (result == eTaskDialogResult.Cancel || result == eTaskDialogResult.No || (result == eTaskDialogResult.Ok && (flags & (eTaskDialogButton.Cancel | eTaskDialogButton.No)) == 0))
                    CancelButton = button;
            }
        }
    }
}
