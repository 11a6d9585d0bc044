using System;
using System.Windows.Forms;

namespace CloudAdminAPI.Access
{
    /// <summary>Message kinds. Info and Information are one kind.</summary>
    public enum MessageTypes
    {
        Information = 0,
        Info = Information,
        Notice = 1,
        Warning = 2,
        Error = 3,
        Exception = 4
    }

    /// <summary>
    /// Receives the program's messages (the console's MessageHandler). Every message is recorded
    /// for the Messages window; it is also shown in a dialog unless show is false. With buttons,
    /// the dialog asks and the button pressed is returned.
    /// </summary>
    public interface IMessageHandler
    {
        void AddMessage(IWin32Window owner, MessageTypes type, string text);
        void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex);
        void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex, bool show);
        void AddMessage(IWin32Window owner, MessageTypes type, string title, string text);
        void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show);
        void AddMessage(IWin32Window owner, MessageTypes type, string title, string text, Exception ex);
        DevComponents.DotNetBar.eTaskDialogResult AddMessage(IWin32Window owner, MessageTypes type, string title, string text, bool show, DevComponents.DotNetBar.eTaskDialogButton buttons);
    }

    /// <summary>Where the data layer and the plug-ins post their messages.</summary>
    public static class MessagesAccessor
    {
        public static IMessageHandler Messages { get; set; }
    }
}
