/*
 * Matches HTML field ids against known username and password fragments, and builds the
 * "HtmlValues" DataTable from HtmlRowData rows. The matching methods read the static lists on
 * every call, so edits to those lists change the results at once. The table has five columns, but
 * only FieldId, FieldContent and FieldType are filled from the data.
 */
using PlugInHttp.DataObjects;
using System;
using System.Collections.Generic;
using System.Data;

namespace PlugInHttp.Helper
{
    public class HtmlRowHelper
    {
        public static List<string> MatchingIds = new List<string>()
        {
            "username", "usrname", "user_name", "pwd", "password", "login-user"
        };

        public static List<string> MatchingUsernameIds = new List<string>()
        {
            "username", "usrname", "user_name", "login-user"
        };

        public static List<string> MatchingPasswordIds = new List<string>()
        {
            "pwd", "password"
        };

        /// <summary>
        /// The test is a case-insensitive substring test, so "txtUserName" becomes "txtusername",
        /// which contains "username", and returns true. fieldId must not be null, since ToLower is
        /// called on it.
        /// </summary>
        public static bool IsIdMatchingUsernameIds(string fieldId)
        {
            foreach (string matching in MatchingUsernameIds)
            {
                if (fieldId.ToLower().Contains(matching.ToLower()))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// This uses the same substring rule as the username test, so "newPwd2" matches "pwd" and
        /// "passwordConfirm" matches "password".
        /// </summary>
        public static bool IsIdMatchingPasswordIds(string fieldId)
        {
            foreach (string matching in MatchingPasswordIds)
            {
                if (fieldId.ToLower().Contains(matching.ToLower()))
                    return true;
            }

            return false;
        }

        public DataTable GetEmptyDataTable()
        {
            var dt = new DataTable("HtmlValues")
            {
                Columns =
                {
                    "FieldId",
                    "CaptureFieldId",
                    "FieldContent",
                    "CaptureFieldContent",
                    "FieldType"
                }
            };
            return dt;
        }

        /// <summary>
        /// A null list gives the empty five-column table. CaptureFieldId and CaptureFieldContent
        /// stay unset in every row.
        /// </summary>
        public DataTable GetDataTable(List<HtmlRowData> rows)
        {
            var dt = GetEmptyDataTable();

            if (rows != null)
            {
                foreach (HtmlRowData row in rows)
                {
                    DataRow dtRow = dt.NewRow();
                    dtRow["FieldId"] = row.FieldId;
                    dtRow["FieldContent"] = row.FieldContent;
                    dtRow["FieldType"] = row.FieldType;
                    dt.Rows.Add(dtRow);
                }
            }

            return dt;
        }
    }
}
