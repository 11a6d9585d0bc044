using System;
using System.IO;

namespace CloudAdminCommon.Access
{
    /// <summary>Writes the program's trace to ConfigDataAccessor.TraceFile (the /tracefile switch); nothing without one.</summary>
    public static class TraceWriter
    {
        private static readonly object s_Lock = new object();

        /// <summary>Starts the trace file empty.</summary>
        public static void ClearTraceFile()
        {
            lock (s_Lock)
                File.WriteAllText(ConfigDataAccessor.TraceFile, string.Empty);
        }

        /// <summary>Appends a time-stamped line.</summary>
        public static void WriteLine(string text)
        {
            if (string.IsNullOrEmpty(ConfigDataAccessor.TraceFile))
                return;
            lock (s_Lock)
                File.AppendAllText(ConfigDataAccessor.TraceFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + text + Environment.NewLine);
        }
    }
}
