/*
 * Shows the in-session messages from MessageHandler in a list, with a details box under it, and
 * keeps them current by polling rather than by events. A one-second timer compares the message
 * count with the count seen at the last refresh. While the control is visible, it rebuilds the
 * list whenever the two differ. Clear removes nothing from MessageHandler: it only records a time,
 * and RefreshList skips messages older than that time. Each list item carries its MessageItem in
 * Tag, which both the details box and Copy read.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// Lists the messages the program reported in this session (MessageHandler), newest first,
    /// with the selected message's details below; new messages appear as they come.
    /// </summary>
    public class MessagesControl : UserControl, IFloatExtension
    {
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = true, HideSelection = false };
        private readonly TextBoxX m_Details = new TextBoxX { Dock = DockStyle.Bottom, Height = 80, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
        /// <summary>
        /// Disposed by this control in Dispose, because it is not placed in a components container.
        /// </summary>
        private readonly Timer m_Timer = new Timer { Interval = 1000 };
        /// <summary>
        /// The cutoff set by Clear; MinValue shows every message until Clear is first pressed.
        /// </summary>
        private DateTime m_ClearedAt = DateTime.MinValue;
        /// <summary>
        /// The message count at the last rebuild; it stays -1 until the first RefreshList.
        /// </summary>
        private int m_Count = -1;

        public MessagesControl()
        {
            FlowLayoutPanel toolbar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            ButtonX clear = new ButtonX { Text = Properties.Resources.MessagesLog_Clear, AutoSize = true };
            ButtonX copy = new ButtonX { Text = Properties.Resources.MessagesLog_Copy, AutoSize = true };
            toolbar.Controls.Add(clear);
            toolbar.Controls.Add(copy);
            m_List.Columns.Add(Properties.Resources.Logs_ColumnTimestamp, 130);
            m_List.Columns.Add(Properties.Resources.Logbook_ColumnMessageType, 80);
            m_List.Columns.Add(Properties.Resources.MessagesLog_ColumnMessage, 500);
            // In this order the toolbar docks first at the top, then the details box and the
            // splitter above it at the bottom, and the list fills the rest.
            Controls.Add(m_List);
            Controls.Add(new Splitter { Dock = DockStyle.Bottom });
            Controls.Add(m_Details);
            Controls.Add(toolbar);

            clear.Click += (s, e) => { m_ClearedAt = DateTime.Now; RefreshList(); };
            copy.Click += (s, e) => CopySelected();
            m_List.SelectedIndexChanged += (s, e) => ShowDetails();
            m_Timer.Tick += (s, e) =>
            {
                // A change is detected only through the count, so the list is rebuilt only when
                // the number of messages differs.
                if (Visible && MessageHandler.GetMessages().Count != m_Count)
                    RefreshList();
            };
            m_Timer.Start();
            RefreshList();
        }

        public Icon FloatWindowIcon { get; set; }

        /// <summary>Shows the messages since the last Clear, newest first.</summary>
        public void RefreshList()
        {
            List<MessageItem> messages = MessageHandler.GetMessages();
            m_Count = messages.Count;
            m_List.BeginUpdate();
            m_List.Items.Clear();
            // Walking the list backwards puts the last message at the top.
            for (int i = messages.Count - 1; i >= 0; i--)
            {
                MessageItem message = messages[i];
                if (message.Timestamp < m_ClearedAt)
                    continue;
                // Title and text are joined only when both are set and differ. "Save" and "Failed"
                // give "Save: Failed", while "Save" and "Save" give "Save". A missing title shows
                // the text alone.
                string text = string.IsNullOrEmpty(message.Title) ? message.Text : string.IsNullOrEmpty(message.Text) || message.Text == message.Title ? message.Title : message.Title + ": " + message.Text;
                ListViewItem item = new ListViewItem(new[] { message.Timestamp.ToString(), message.MessageType.ToString(), text }) { Tag = message };
                m_List.Items.Add(item);
            }
            // Clearing the items drops the selection, so this call empties the details box.
            m_List.EndUpdate();
            ShowDetails();
        }

        private void ShowDetails()
        {
            if (m_List.SelectedItems.Count == 0)
            {
                m_Details.Text = string.Empty;
                return;
            }
            MessageItem message = (MessageItem)m_List.SelectedItems[0].Tag;
            // Only the first selected message is shown, with its exception on a new line when
            // there is one.
            m_Details.Text = message.Text + (message.Exception == null ? string.Empty : Environment.NewLine + message.Exception);
        }

        private void CopySelected()
        {
            StringBuilder text = new StringBuilder();
            // With nothing selected, every listed message is copied, one per line, using
            // MessageItem.ToString.
            foreach (ListViewItem item in m_List.SelectedItems.Count > 0 ? (System.Collections.IEnumerable)m_List.SelectedItems : m_List.Items)
                text.AppendLine(item.Tag.ToString());
            // The clipboard is left untouched when there is nothing to copy.
            if (text.Length > 0)
                Clipboard.SetText(text.ToString());
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                m_Timer.Dispose();
            base.Dispose(disposing);
        }
    }
}
