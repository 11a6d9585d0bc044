/*
 * Shows the connection's assigned login fields in an AssignedHtmlFields grid tied to the given
 * browser, and stores them when OK is pressed. The grid is filled from properties.Arguments in the
 * constructor, the parse button lets the grid read the page, and OK reads the grid back into the
 * same properties object before serializing the whole object under the connection's item id.
 * Cancel only closes, so edits made in the grid are dropped.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using PlugInHttp.Controls;
using PlugInHttp.DataObjects;
using PlugInHttp.Interfaces;
using PlugInHttp.Properties;

namespace PlugInHttp.Dialogs
{
    /// <summary>
    /// Acquires the login fields of the page the connection shows: the grid lists the assigned
    /// fields, "Show recognized input fields" adds the page's user, password and submit fields, and
    /// each row's capture button takes the page's focused field. OK stores the fields with the
    /// connection and uses them from the next page load on.
    /// </summary>
    public class AquireHtmlFields : Form
    {
        /// <summary>
        /// This is the caller's instance, not a copy, so OK also changes the caller's Arguments.
        /// </summary>
        private readonly HttpConnectionProperties m_Properties;
        private readonly Guid m_ItemId;
        /// <summary>
        /// A field initializer runs before the constructor body, so the grid exists when
        /// SetBrowserControl and SetData are called on it.
        /// </summary>
        private readonly AssignedHtmlFields m_AssignedHtmlFields = new AssignedHtmlFields { Dock = DockStyle.Fill };

        public AquireHtmlFields(ICustomBrowser browser, HttpConnectionProperties properties, Guid itemId)
        {
            m_Properties = properties;
            m_ItemId = itemId;

            m_AssignedHtmlFields.SetBrowserControl(browser);
            // properties is dereferenced here, so a null properties object throws before any
            // control is built.
            m_AssignedHtmlFields.SetData(properties.Arguments);

            Button buttonParse = new Button { Name = "buttonParse", Text = Resources.AquireHtmlFields_Capture, AutoSize = true };
            buttonParse.Click += ButtonParse_Click;
            Button buttonOk = new Button { Name = "buttonOk", Text = CloudAdminResources.Resources.ButtonOK };
            buttonOk.Click += ButtonOk_Click;
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel };
            buttonCancel.Click += (sender, e) => Close();
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            // With RightToLeft flow the first control added sits at the right: Cancel is
            // rightmost, then OK, then the parse button.
            buttons.Controls.AddRange(new Control[] { buttonCancel, buttonOk, buttonParse });

            // A MaximumSize height of 0 means no height limit, so the AutoSize label wraps at 640
            // pixels and grows downward.
            Label labelInfo = new Label { Text = Resources.AquireHtmlFields_Info, Dock = DockStyle.Top, AutoSize = true, MaximumSize = new System.Drawing.Size(640, 0), Padding = new Padding(4) };

            Text = Resources.AquireHtmlFields_Title;
            Icon = Resources.documents_preferences;
            ClientSize = new System.Drawing.Size(660, 520);
            StartPosition = FormStartPosition.CenterParent;
            // Docking is laid out from the last-added control back, so the bottom buttons and top
            // label take their space first and the Fill grid gets the rest.
            Controls.Add(m_AssignedHtmlFields);
            Controls.Add(labelInfo);
            Controls.Add(buttons);
        }

        private void ButtonParse_Click(object sender, EventArgs e)
        {
            try
            {
                m_AssignedHtmlFields.ParseDoc();
            }
            catch (Exception ex)
            {
                // A parse failure is reported as an error message and the dialog stays open.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, string.Format(Resources.AquireHtmlFields_ParseError, ex.Message), ex);
            }
        }

        private void ButtonOk_Click(object sender, EventArgs e)
        {
            // The grid is read back first so the serialized XML holds the edits.
            m_Properties.Arguments = m_AssignedHtmlFields.GetContentFromDataGrid();
            // The whole properties object is written again, not just the field list.
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = m_ItemId,
                PropertiesId = BaseIds.NodeRolePropertyIds.HTTP_General,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(HttpConnectionProperties), m_Properties)
            });
            Close();
        }
    }
}
