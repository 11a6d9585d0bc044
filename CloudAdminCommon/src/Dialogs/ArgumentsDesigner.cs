/*
 * Lets the user edit an argument text in a multiline box; OK closes with no check.
 */
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>Edits an argument text in a larger box; Content holds it after OK.</summary>
    public class ArgumentsDesigner : Office2007Form
    {
        private readonly TextBoxX m_Content;

        public ArgumentsDesigner(string content)
        {
            TableLayoutPanel table = DialogLayout.Begin(this, "Arguments", 420);
            m_Content = DialogLayout.Row(table, null, new TextBoxX { Multiline = true, ScrollBars = ScrollBars.Vertical, Height = 120, Text = content });
            DialogLayout.Buttons(this, table, null);
        }

        public string Content
        {
            // Returns the box text whichever button closed the form, so callers should read it
            // only after DialogResult.OK.
            get { return m_Content.Text; }
        }
    }
}
