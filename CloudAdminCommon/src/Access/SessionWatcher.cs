using System;

namespace CloudAdminCommon.Access
{
    /// <summary>Raised with the id of the connection whose list of remote sessions changed.</summary>
    public delegate void SessionListChangedHandler(Guid connectionId);

    /// <summary>
    /// Watches the user sessions on the servers of the connections and reports changes of their
    /// lists. Plain stand-in: querying a server's sessions needs the Windows terminal services
    /// API, so no list changes here and the event is never raised.
    /// </summary>
    public class SessionWatcher
    {
        public static readonly SessionWatcher Instance = new SessionWatcher();

        public event SessionListChangedHandler SessionListChanged;

        /// <summary>No session source on this platform: nothing to start.</summary>
        public void StartWatching()
        {
        }
    }
}
