/*
 * Records messages from any part of the program. Every AddMessage overload ends in the private
 * Add, which stores a MessageItem in one static history shared by all handler instances and writes
 * it to the trace. Errors and exceptions also go to the Error log. Add then either appends the
 * item's line to the silent-mode output file or opens a task dialog. The history is locked on
 * every write and read, and readers only get copies.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.Access
{
    /// <summary>One message of the Messages window.</summary>
    public class MessageItem
    {
        public DateTime Timestamp { get; set; }
        public MessageTypes MessageType { get; set; }
        public string Title { get; set; }
        public string Text { get; set; }
        public Exception Exception { get; set; }

        /// <summary>One line: time, kind, title, text and the exception's message.</summary>
        public override string ToString()
        {
            // Fields are tab-separated; the time has a four-digit year, month and day, then a
            // 24-hour clock time with seconds.
            string line = Timestamp.ToString("yyyy-MM-dd HH:mm:ss") + "\t" + MessageType + "\t" + Title;
            // The ": " separator is added only when a title comes before the text: title "Save"
            // and text "Disk full" give "Save: Disk full", and an empty title gives just "Disk
            // full".
            if (!string.IsNullOrEmpty(Text))
                line += (string.IsNullOrEmpty(Title) ? string.Empty : ": ") + Text;
            // The exception's message is skipped when it equals Text, so overloads that take the
            // text from ex.Message do not print it twice.
            if (Exception != null && Exception.Message != Text)
                line += " (" + Exception.Message + ")";
            return line;
        }
    }

    /// <summary>
    /// The program's message handler. It keeps every message of the session for the Messages
    /// window and writes it to the trace file. In silent mode a message is a line of the silent
    /// mode output file and no dialog opens; otherwise a message to show opens a dialog. Errors
    /// also go to the Error log of the open environment.
    /// </summary>
    public class MessageHandler : IMessageHandler
    {
        /// <summary>
        /// The history lives for the whole session; nothing here ever removes an entry.
        /// </summary>
        private static readonly List<MessageItem> s_Messages = new List<MessageItem>();

        /// <summary>The messages so far, oldest first.</summary>
        public static List<MessageItem> GetMessages()
        {
            // Copying under the lock lets callers enumerate the messages while other threads keep
            // adding.
            lock (s_Messages)
                return new List<MessageItem>(s_Messages);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string text)
        {
            Add(owner, type, string.Empty, text, null, true, eTaskDialogButton.Ok);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex)
        {
            // With a null exception the text is empty.
            Add(owner, type, title, ex == null ? string.Empty : ex.Message, ex, true, eTaskDialogButton.Ok);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex, bool show)
        {
            Add(owner, type, title, ex == null ? string.Empty : ex.Message, ex, show, eTaskDialogButton.Ok);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text)
        {
            Add(owner, type, title, text, null, true, eTaskDialogButton.Ok);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show)
        {
            Add(owner, type, title, text, null, show, eTaskDialogButton.Ok);
        }

        public void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, Exception ex)
        {
            Add(owner, type, title, text, ex, true, eTaskDialogButton.Ok);
        }

        /// <summary>Asks with the buttons (whatever show says); None in silent mode.</summary>
        public eTaskDialogResult AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show, eTaskDialogButton buttons)
        {
            return Add(owner, type, title, text, null, true, buttons);
        }

        private static eTaskDialogResult Add(IWin32Window owner, MessageTypes type, string title, string text, Exception ex, bool show, eTaskDialogButton buttons)
        {
            // The timestamp is the local time at which the message is added.
            MessageItem item = new MessageItem { Timestamp = DateTime.Now, MessageType = type, Title = title, Text = text, Exception = ex };
            lock (s_Messages)
                s_Messages.Add(item);
            // Tracing and the Error log happen before the silent and show checks, so they cover
            // every message in every mode.
            TraceWriter.WriteLine(item.ToString());
            // The log's category is the exception's full type name, or "Error" or "Exception" when
            // none is given; the title, when present, is put before the text.
            if (type == MessageTypes.Error || type == MessageTypes.Exception)
                DataAccessor.AddErrorLogItem(ex == null ? type.ToString() : ex.GetType().FullName, string.IsNullOrEmpty(title) ? text : title + ": " + text);

            // Silent mode returns None before show is looked at, so no dialog opens, not even a
            // question. With no output file set, the message stays only in the history and the
            // trace.
            if (ConfigDataAccessor.RunInSilentMode)
            {
                if (!string.IsNullOrEmpty(ConfigDataAccessor.SilentModeOutputFile))
                    File.AppendAllText(ConfigDataAccessor.SilentModeOutputFile, item.ToString() + Environment.NewLine);
                return eTaskDialogResult.None;
            }
            // With show false the message is kept and traced but no dialog opens.
            if (!show)
                return eTaskDialogResult.None;

            // The dialog body shows the exception's message on a second line only when it differs
            // from the text.
            string details = ex != null && ex.Message != text ? text + Environment.NewLine + ex.Message : text;
            // Without a title the dialog heading is the message type's name. The result is the
            // button the user pressed.
            return TaskDialog.Show(owner, new TaskDialogInfo(ProgramName.Fullname, Icon(type), string.IsNullOrEmpty(title) ? type.ToString() : title, details, buttons));
        }

        /// <summary>
        /// Error and Exception get the Stop icon, Warning gets Exclamation, and every other type
        /// gets Information.
        /// </summary>
        private static eTaskDialogIcon Icon(MessageTypes type)
        {
            switch (type)
            {
                case MessageTypes.Error:
                case MessageTypes.Exception:
                    return eTaskDialogIcon.Stop;
                case MessageTypes.Warning:
                    return eTaskDialogIcon.Exclamation;
                default:
                    return eTaskDialogIcon.Information;
            }
        }
    }
}
