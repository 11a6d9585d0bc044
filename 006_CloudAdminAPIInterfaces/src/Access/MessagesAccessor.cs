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

    /// <summary>Receives the program's messages (the console's MessageHandler).</summary>
    public interface IMessageHandler
    {
        void AddMessage(IWin32Window owner, MessageTypes type, string title, Exception ex);
    }

    /// <summary>Where the data layer and the plug-ins post their messages.</summary>
    public static class MessagesAccessor
    {
        public static IMessageHandler Messages { get; set; }
    }
}
