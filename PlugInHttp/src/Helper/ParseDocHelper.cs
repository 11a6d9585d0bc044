/*
 * Keeps the field grid in step with field names found in a page. It reads the FieldId values
 * already in the grid, then appends rows only for names and a submit button that are not yet
 * listed. The list read back can serve as the currentIds argument, so that existing rows are not
 * added again. The grid must have the columns FieldId, FieldContent, FieldType, CaptureFieldId and
 * CaptureFieldValue.
 */
using DevComponents.DotNetBar.Controls;
using PlugInHttp.DataObjects;
using System.Collections.Generic;
using System.Windows.Forms;

namespace PlugInHttp.Helper
{
    public class ParseDocHelper
    {
        public List<string> ReadFieldIdsFromList(DataGridViewX dataGridView)
        {
            List<string> ids = new List<string>();

            foreach (DataGridViewRow row in dataGridView.Rows)
            {
                string fieldId = string.Empty;
                // A row with an empty cell throws on Value.ToString(). The exception is swallowed,
                // and the row is skipped as an empty id.
                try
                {
                    fieldId = row.Cells["FieldId"].Value.ToString();
                }
                catch (System.Exception)
                {
                }
                if(string.IsNullOrEmpty(fieldId) == false)
                    ids.Add(fieldId);
            }

            return ids;
        }

        public void FillDataGridWithFieldNames(DataGridViewX dataGridView, List<string> fields, string submitButton, List<string> currentIds)
        {
            foreach (string fieldName in fields)
            {
                // currentIds is not updated here, so a name that appears twice in fields gets two
                // rows.
                if (currentIds.Contains(fieldName) == false)
                {
                    int index = dataGridView.Rows.Count;
                    dataGridView.Rows.Add();
                    dataGridView.Rows[index].Cells["FieldId"].Value = fieldName;
                    if (HtmlRowHelper.IsIdMatchingUsernameIds(fieldName))
                    {
                        dataGridView.Rows[index].Cells["FieldContent"].Value = "%Username%";
                    }
                    // The password check runs after the username check, so an id matching both
                    // lists, such as "username_pwd", ends with "%Password%".
                    if (HtmlRowHelper.IsIdMatchingPasswordIds(fieldName))
                    {
                        dataGridView.Rows[index].Cells["FieldContent"].Value = "%Password%";
                    }
                    dataGridView.Rows[index].Cells["FieldType"].Value = HtmlRowType.Input.ToString();
                    dataGridView.Rows[index].Cells["CaptureFieldId"].Value = "...";
                    dataGridView.Rows[index].Cells["CaptureFieldValue"].Value = "...";
                }
            }


            // The submit button gets a Button-type row with no FieldContent. It is skipped when
            // empty or already in the grid.
            if(string.IsNullOrEmpty(submitButton) == false && currentIds.Contains(submitButton) == false)
            {
                int index = dataGridView.Rows.Count;
                dataGridView.Rows.Add();
                dataGridView.Rows[index].Cells["FieldId"].Value = submitButton;
                dataGridView.Rows[index].Cells["FieldType"].Value = HtmlRowType.Button.ToString();
                dataGridView.Rows[index].Cells["CaptureFieldId"].Value = "...";
                dataGridView.Rows[index].Cells["CaptureFieldValue"].Value = "...";
            }
        }
    }
}
