using System;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>The log kinds; the names are also the command-line export actions.</summary>
    public enum LogTypes
    {
        Computer,
        Change,
        ConnectionHistory,
        Error,
        Security
    }

    /// <summary>
    /// One log entry. Sorting puts the newest entry first, so keeping the first n entries of a
    /// sorted list keeps the n newest.
    /// </summary>
    public class LogItem : IComparable
    {
        public Guid LogId { get; set; }
        public LogTypes LogType { get; set; }
        public Guid ItemId { get; set; }
        public string ItemName { get; set; }
        public string Username { get; set; }
        public string Computername { get; set; }
        public string Details { get; set; }
        public DateTime Timestamp { get; set; }
        /// <summary>When set, LogsAdd keeps the given Timestamp instead of stamping the current time.</summary>
        public bool SetTimestampByCode { get; set; }

        public int CompareTo(object obj)
        {
            LogItem other = obj as LogItem;
            if (other == null)
                return -1;
            return other.Timestamp.CompareTo(Timestamp);
        }
    }
}
