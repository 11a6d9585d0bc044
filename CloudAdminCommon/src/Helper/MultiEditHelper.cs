using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// Editing several items at once: each field of a property page has a check box tagged
    /// "MultiEdit:&lt;tag&gt;", shown only then; the checked tags name the fields the edit changes.
    /// </summary>
    public static class MultiEditHelper
    {
        private const string TagPrefix = "MultiEdit:";

        /// <summary>The tags of the checked multi-edit boxes in the control and its children.</summary>
        public static List<string> GetMultiEditTags(Control control, List<string> tags)
        {
            if (tags == null)
                tags = new List<string>();
            if (control == null)
                return tags;
            string tag = GetTag(control);
            if (tag != null && ((CheckBox)control).Checked && !tags.Contains(tag))
                tags.Add(tag);
            foreach (Control child in control.Controls)
                GetMultiEditTags(child, tags);
            return tags;
        }

        /// <summary>Checks exactly the multi-edit boxes whose tag is listed.</summary>
        public static void SetMultiEditTags(Control control, List<string> tags)
        {
            if (control == null)
                return;
            string tag = GetTag(control);
            if (tag != null)
                ((CheckBox)control).Checked = tags != null && tags.Contains(tag);
            foreach (Control child in control.Controls)
                SetMultiEditTags(child, tags);
        }

        /// <summary>Shows or hides the multi-edit boxes.</summary>
        public static void SetMultiEditCheckBoxes(Control control, bool multiEdit)
        {
            if (control == null)
                return;
            if (GetTag(control) != null)
                control.Visible = multiEdit;
            foreach (Control child in control.Controls)
                SetMultiEditCheckBoxes(child, multiEdit);
        }

        /// <summary>Copies the public properties and fields named by the tags from source to target.</summary>
        public static void CopyTaggedMembers(object target, object source, List<string> tags)
        {
            if (target == null || source == null || tags == null || !target.GetType().IsInstanceOfType(source))
                return;
            foreach (string tag in tags)
            {
                PropertyInfo property = target.GetType().GetProperty(tag, BindingFlags.Public | BindingFlags.Instance);
                if (property != null && property.CanRead && property.CanWrite)
                {
                    property.SetValue(target, property.GetValue(source, null), null);
                    continue;
                }
                FieldInfo field = target.GetType().GetField(tag, BindingFlags.Public | BindingFlags.Instance);
                if (field != null)
                    field.SetValue(target, field.GetValue(source));
            }
        }

        private static string GetTag(Control control)
        {
            string tag = control.Tag as string;
            return control is CheckBox && tag != null && tag.StartsWith(TagPrefix, StringComparison.Ordinal) ? tag.Substring(TagPrefix.Length) : null;
        }
    }
}
