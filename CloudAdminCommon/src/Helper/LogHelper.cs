using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Text;
using CloudAdminAPI.Access;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;

namespace CloudAdminCommon.Helper
{
    /// <summary>Log views and exports.</summary>
    public static class LogHelper
    {
        /// <summary>
        /// Writes the entries of the log type between the dates (DateTime.MaxValue: no bound) to
        /// the file as ';'-separated lines under a header, newest first. 1 when written, -1 on an
        /// error, which goes to the messages (in silent mode to the output file).
        /// </summary>
        public static int Export(string file, LogTypes logType, DateTime startDate, DateTime endDate)
        {
            try
            {
                List<LogItem> logs = DataAccessor.LogsGet(logType, Guid.Empty, startDate, endDate);
                logs.Sort();
                StringBuilder csv = new StringBuilder("Timestamp;ItemName;Username;Computername;Details" + Environment.NewLine);
                foreach (LogItem log in logs)
                    csv.Append(log.Timestamp.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + ";" + log.ItemName + ";" + log.Username + ";" + log.Computername + ";" + log.Details + Environment.NewLine);
                File.WriteAllText(file, csv.ToString());
                return 1;
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, "Log export", ex);
                return -1;
            }
        }

        /// <summary>
        /// The logbook entries as a table (LogId, Timestamp, Username, Details), keeping those whose
        /// user and details contain the filter texts (any case; empty: no filter).
        /// </summary>
        public static DataTable GetComputerLogDataTable(List<LogItem> logs, string userFilter, string detailsFilter)
        {
            DataTable table = new DataTable();
            table.Columns.Add("LogId", typeof(Guid));
            table.Columns.Add("Timestamp", typeof(DateTime));
            table.Columns.Add("Username", typeof(string));
            table.Columns.Add("Details", typeof(string));
            foreach (LogItem log in logs ?? new List<LogItem>())
            {
                if (Contains(log.Username, userFilter) && Contains(log.Details, detailsFilter))
                    table.Rows.Add(log.LogId, log.Timestamp, log.Username, log.Details);
            }
            return table;
        }

        private static bool Contains(string text, string filter)
        {
            return string.IsNullOrEmpty(filter) || (text ?? string.Empty).IndexOf(filter, StringComparison.CurrentCultureIgnoreCase) >= 0;
        }
    }
}
