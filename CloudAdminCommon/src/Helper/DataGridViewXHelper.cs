/*
 * Turns a grid's rows into ';'-separated text and saves it through a file dialog. ExportDataGrid
 * asks for the path and then calls GetCsv, which picks and orders the columns and escapes every
 * header and cell through CsvValue.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Helper
{
    public static class DataGridViewXHelper
    {
        /// <summary>
        /// Asks for a file and writes the grid's visible columns from firstColumn on as CSV
        /// (separated by ';', with a header line): the selected rows when onlySelected and some
        /// are selected, else all rows. False when cancelled or the file could not be written.
        /// </summary>
        public static bool ExportDataGrid(DataGridViewX grid, string fileFilter, bool onlySelected, int firstColumn, IWin32Window owner)
        {
            using (SaveFileDialog dialog = new SaveFileDialog { Filter = fileFilter, OverwritePrompt = true })
            {
                if (dialog.ShowDialog(owner) != DialogResult.OK)
                    return false;
                try
                {
                    // GetCsv runs before the file is opened, so an error while reading the grid
                    // also lands in the catch below.
                    File.WriteAllText(dialog.FileName, GetCsv(grid, onlySelected, firstColumn), Encoding.UTF8);
                    return true;
                }
                catch (Exception ex)
                {
                    // Failures such as a locked file are reported to the owner window instead of
                    // being thrown.
                    MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Error, ex.Message, ex);
                    return false;
                }
            }
        }

        public static string GetCsv(DataGridView grid, bool onlySelected, int firstColumn)
        {
            List<DataGridViewColumn> columns = new List<DataGridViewColumn>();
            foreach (DataGridViewColumn column in grid.Columns)
            {
                // Index is the column's position in the grid, not its on-screen order, so
                // firstColumn skips the same leading columns however the user rearranged them.
                if (column.Index >= firstColumn && column.Visible)
                    columns.Add(column);
            }
            // Sorting by DisplayIndex writes the columns in the order the user sees them.
            columns.Sort((a, b) => a.DisplayIndex.CompareTo(b.DisplayIndex));

            StringBuilder csv = new StringBuilder();
            csv.AppendLine(string.Join(";", columns.ConvertAll(c => CsvValue(c.HeaderText)).ToArray()));
            // If onlySelected is set but no row is selected, every row is written.
            bool selectedOnly = onlySelected && grid.SelectedRows.Count > 0;
            foreach (DataGridViewRow row in grid.Rows)
            {
                // The placeholder row of an editable grid is skipped.
                if (row.IsNewRow || (selectedOnly && !row.Selected))
                    continue;
                csv.AppendLine(string.Join(";", columns.ConvertAll(c => CsvValue(Convert.ToString(row.Cells[c.Index].Value))).ToArray()));
            }
            return csv.ToString();
        }

        private static string CsvValue(string value)
        {
            if (value == null)
                return string.Empty;
            // A value with the separator, a quote or a line break is quoted with its inner quotes
            // doubled, so a;"b becomes "a;""b".
            if (value.IndexOfAny(new[] { ';', '"', '\r', '\n' }) < 0)
                return value;
            return "\"" + value.Replace("\"", "\"\"") + "\"";
        }
    }
}
