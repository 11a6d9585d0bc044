using System;
using System.Collections.Specialized;
using System.Data;

namespace CommonHelper.Helper
{
    public static class Helper
    {
        /// <summary>The column's value as text; empty for a missing column or DBNull.</summary>
        public static string GetStringFromDataRow(DataRow row, string columnName)
        {
            if (row == null || !row.Table.Columns.Contains(columnName) || row[columnName] == DBNull.Value)
                return string.Empty;
            return Convert.ToString(row[columnName]);
        }

        /// <summary>The column's value as a Guid; Guid.Empty for a missing column, DBNull or text that is none.</summary>
        public static Guid GetGuidFromDataRow(DataRow row, string columnName)
        {
            if (row == null || !row.Table.Columns.Contains(columnName) || row[columnName] == DBNull.Value)
                return Guid.Empty;
            object value = row[columnName];
            if (value is Guid)
                return (Guid)value;
            Guid result;
            return Guid.TryParse(Convert.ToString(value), out result) ? result : Guid.Empty;
        }

        /// <summary>A new collection with the texts in upper case (for comparing directory values).</summary>
        public static StringCollection StringCollectionToUpper(StringCollection strings)
        {
            StringCollection upper = new StringCollection();
            if (strings != null)
            {
                foreach (string text in strings)
                    upper.Add(text == null ? null : text.ToUpperInvariant());
            }
            return upper;
        }
    }
}
