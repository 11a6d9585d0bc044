using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>Builds the plain dialog layout shared by the dialogs here: rows of label and field, with OK and Cancel.</summary>
    public static class DialogLayout
    {
        /// <summary>Sets up the form as a fixed dialog with a two-column table and returns the table.</summary>
        public static TableLayoutPanel Begin(Form form, string title, int width)
        {
            form.Text = title;
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.StartPosition = FormStartPosition.CenterParent;
            form.MinimizeBox = false;
            form.MaximizeBox = false;
            form.ShowInTaskbar = false;
            form.AutoSize = true;
            form.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            TableLayoutPanel table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Padding = new Padding(8) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, width));
            form.Controls.Add(table);
            return table;
        }

        /// <summary>Adds a row: the label (if any) on the left, the control on the right.</summary>
        public static T Row<T>(TableLayoutPanel table, string label, T control) where T : Control
        {
            int row = table.RowCount++;
            if (label != null)
                table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left, Margin = new Padding(3, 6, 3, 3) }, 0, row);
            control.Dock = DockStyle.Fill;
            table.Controls.Add(control, label == null ? 0 : 1, row);
            if (label == null)
                table.SetColumnSpan(control, 2);
            return control;
        }

        /// <summary>Adds the OK and Cancel buttons; OK runs the check (if any) and closes with OK when it passes.</summary>
        public static ButtonX Buttons(Form form, TableLayoutPanel table, System.Func<bool> check)
        {
            FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Dock = DockStyle.Fill };
            ButtonX cancel = new ButtonX { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel, Size = new Size(80, 24) };
            ButtonX ok = new ButtonX { Text = CloudAdminResources.Resources.ButtonOK, Size = new Size(80, 24) };
            ok.Click += (s, e) =>
            {
                if (check == null || check())
                {
                    form.DialogResult = DialogResult.OK;
                    form.Close();
                }
            };
            panel.Controls.Add(cancel);
            panel.Controls.Add(ok);
            Row(table, null, panel);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
            return ok;
        }

        public static void Warn(IWin32Window owner, string text)
        {
            MessageBox.Show(owner, text, CloudAdminResources.Resources.Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
