using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace PlugInRDP.Controls
{
    /// <summary>
    /// Lays out the Experience, Gateway and LAPS pages as the other RDP pages are drawn: a table with
    /// the hidden multi-edit box in the first column, then the label and value columns.
    /// </summary>
    internal static class PropertyPageLayout
    {
        public static TableLayoutPanel CreateTable(UserControl page)
        {
            TableLayoutPanel table = new TableLayoutPanel();
            table.AutoScroll = true;
            table.ColumnCount = 3;
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            table.Dock = DockStyle.Fill;
            table.Name = "tableLayoutPanel1";
            page.Controls.Add(table);
            page.Size = new Size(657, 409);
            return table;
        }

        /// <summary>A section caption over the whole row.</summary>
        public static LabelX AddCaption(TableLayoutPanel table)
        {
            LabelX caption = new LabelX();
            caption.BackgroundStyle.CornerType = eCornerType.Square;
            caption.Dock = DockStyle.Fill;
            caption.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            AddRow(table, null, caption, null, 35F);
            return caption;
        }

        /// <summary>
        /// A row with the hidden multi-edit box tagged "MultiEdit:&lt;tag&gt;" (none for a null tag),
        /// then the label and the value; a control without a value spans both columns.
        /// </summary>
        public static void AddRow(TableLayoutPanel table, string multiEditTag, Control label, Control value, float height = 27F)
        {
            int row = table.RowCount;
            table.RowCount = row + 1;
            table.RowStyles.Add(new RowStyle(SizeType.Absolute, height));
            if (multiEditTag != null)
            {
                CheckBoxX multiEdit = new CheckBoxX();
                multiEdit.BackColor = Color.FromArgb(255, 192, 128);
                multiEdit.BackgroundStyle.CornerType = eCornerType.Square;
                multiEdit.Dock = DockStyle.Fill;
                multiEdit.Style = eDotNetBarStyle.Metro;
                multiEdit.Tag = "MultiEdit:" + multiEditTag;
                multiEdit.Visible = false;
                table.Controls.Add(multiEdit, 0, row);
            }
            label.Dock = DockStyle.Fill;
            table.Controls.Add(label, multiEditTag == null && value == null ? 0 : 1, row);
            if (value == null)
            {
                table.SetColumnSpan(label, multiEditTag == null ? 3 : 2);
            }
            else
            {
                value.Dock = DockStyle.Fill;
                table.Controls.Add(value, 2, row);
            }
        }

        /// <summary>Disables the page's fields; the captions and multi-edit boxes are left as they are.</summary>
        public static void SetReadOnly(UserControl page, bool readOnly)
        {
            foreach (Control control in page.Controls[0].Controls)
            {
                if (!(control is CheckBoxX) && !(control is LabelX))
                {
                    control.Enabled = !readOnly;
                }
            }
        }

        public static ComboBoxEx CreateCombo()
        {
            ComboBoxEx combo = new ComboBoxEx();
            combo.DisplayMember = "Text";
            combo.DropDownStyle = ComboBoxStyle.DropDownList;
            combo.Style = eDotNetBarStyle.Metro;
            return combo;
        }
    }
}
