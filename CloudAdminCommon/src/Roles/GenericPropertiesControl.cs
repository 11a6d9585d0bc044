/*
 * Uses reflection, when the control is constructed, to build an editor row for each supported
 * public instance field or writable property of a data type, then copies values between an object
 * of that type and those editors. The Properties setter fills the editors from the object, or from
 * a new instance when null, with m_Loading raised so that the change handlers stay quiet. The
 * getter makes an XML-serialized copy of the stored object and writes each editor's value into it.
 * ReadEditor and WriteEditor choose the conversion by member type, matching the editor AddRow
 * chose.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Roles
{
    /// <summary>
    /// A property page built from the public members of its data type: a text box per text, a
    /// check box per flag, a number box per number, a list per enum, a password box per protected
    /// password (byte[]) and a credentials list for CredentialsId. Each row has a multi-edit box
    /// tagged with the member name, which is checked when the value is changed. Members of other
    /// types keep the value of the object that was set.
    /// </summary>
    public class GenericPropertiesControl : UserControl, IPropertiesControl
    {
        private readonly Type m_DataType;
        private readonly TableLayoutPanel m_Table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, AutoScroll = true };
        /// <summary>
        /// Only members that got a row appear here, so only they are read and written.
        /// </summary>
        private readonly Dictionary<MemberInfo, Control> m_Editors = new Dictionary<MemberInfo, Control>();
        private object m_Data;
        private bool m_Loading;

        public GenericPropertiesControl(Type dataType)
        {
            m_DataType = dataType;
            m_Table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            m_Table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            m_Table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            // GetMembers also returns methods, constructors and events; MemberType gives no type
            // for them, so AddRow skips them.
            foreach (MemberInfo member in dataType.GetMembers(BindingFlags.Public | BindingFlags.Instance))
                AddRow(member);
            Controls.Add(m_Table);
        }

        public object Properties
        {
            get
            {
                // The copy comes from serializing to XML and back as m_DataType, so members
                // without an editor keep the stored values only as far as XML serialization
                // carries them. With nothing stored, a new instance is used.
                object data = m_Data == null ? Activator.CreateInstance(m_DataType)
                    : SerializerFunctions.GetObjectFromXmlString(m_DataType, SerializerFunctions.GetXmlStringForObject(m_DataType, m_Data));
                foreach (KeyValuePair<MemberInfo, Control> editor in m_Editors)
                    SetValue(editor.Key, data, ReadEditor(editor.Key, editor.Value));
                return data;
            }
            set
            {
                m_Data = value;
                // A null value shows the defaults of a new instance while m_Data stays null, so
                // the getter also starts from a new instance.
                object shown = value ?? Activator.CreateInstance(m_DataType);
                m_Loading = true;
                foreach (KeyValuePair<MemberInfo, Control> editor in m_Editors)
                    WriteEditor(editor.Key, editor.Value, GetValue(editor.Key, shown));
                m_Loading = false;
            }
        }

        public bool ReadOnly
        {
            set
            {
                foreach (Control editor in m_Editors.Values)
                    editor.Enabled = !value;
            }
        }

        private void AddRow(MemberInfo member)
        {
            Type type = MemberType(member);
            // Rows are not built for methods or other non-data members, for readonly fields, or
            // for properties without a setter or with index parameters.
            if (type == null || (member is PropertyInfo && (!((PropertyInfo)member).CanWrite || ((PropertyInfo)member).GetIndexParameters().Length > 0)))
                return;
            Control editor;
            if (type == typeof(string))
                editor = new TextBoxX();
            else if (type == typeof(bool))
                editor = new CheckBoxX { AutoSize = true };
            else if (type == typeof(int))
                editor = new NumericUpDown { Minimum = int.MinValue, Maximum = int.MaxValue };
            else if (type.IsEnum)
            {
                ComboBoxEx combo = new ComboBoxEx { DropDownStyle = ComboBoxStyle.DropDownList };
                List<object> values = new List<object>();
                // Names sharing a value are listed once, under whichever name GetNames returns
                // first; if A and B both equal 0, only one of them appears.
                foreach (string name in Enum.GetNames(type))
                {
                    object value = Enum.Parse(type, name);
                    if (!values.Contains(value))
                    {
                        values.Add(value);
                        combo.Items.Add(name);
                    }
                }
                editor = combo;
            }
            else if (type == typeof(byte[]))
                editor = new TextBoxX { UseSystemPasswordChar = true };
            else if (type == typeof(Guid) && member.Name == "CredentialsId")
            {
                ComboTree tree = new ComboTree();
                ComboTreeHelper.FillWithCredentials(tree);
                editor = tree;
            }
            else
                return;

            CheckBoxX multiEdit = new CheckBoxX { Tag = "MultiEdit:" + member.Name, Visible = false, AutoSize = true };
            editor.Dock = DockStyle.Fill;
            // One handler, hooked to the change event that fits each editor kind, checks the row's
            // multi-edit box on user edits only.
            EventHandler changed = (s, e) => { if (!m_Loading) multiEdit.Checked = true; };
            if (editor is CheckBox) ((CheckBox)editor).CheckedChanged += changed;
            else if (editor is ComboBox) ((ComboBox)editor).SelectedIndexChanged += changed;
            else if (editor is NumericUpDown) ((NumericUpDown)editor).ValueChanged += changed;
            else if (editor is ComboTree) ((ComboTree)editor).TextChanged += changed;
            else editor.TextChanged += changed;

            // RowCount++ yields the old count as this row's index and grows the table by one row.
            int row = m_Table.RowCount++;
            m_Table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            m_Table.Controls.Add(multiEdit, 0, row);
            // A space is inserted before each capital that follows a lowercase letter or digit, so
            // "CredentialsId" is labelled "Credentials Id:".
            m_Table.Controls.Add(new Label { Text = Regex.Replace(member.Name, "(?<=[a-z0-9])(?=[A-Z])", " ") + ":", AutoSize = true, Anchor = AnchorStyles.Left }, 1, row);
            m_Table.Controls.Add(editor, 2, row);
            m_Editors.Add(member, editor);
        }

        private static Type MemberType(MemberInfo member)
        {
            if (member is PropertyInfo)
                return ((PropertyInfo)member).PropertyType;
            // A readonly field gets no type and so no row, since it could not be written back.
            if (member is FieldInfo && !((FieldInfo)member).IsInitOnly)
                return ((FieldInfo)member).FieldType;
            return null;
        }

        private static object GetValue(MemberInfo member, object data)
        {
            return member is PropertyInfo ? ((PropertyInfo)member).GetValue(data, null) : ((FieldInfo)member).GetValue(data);
        }

        private static void SetValue(MemberInfo member, object data, object value)
        {
            if (member is PropertyInfo)
                ((PropertyInfo)member).SetValue(data, value, null);
            else
                ((FieldInfo)member).SetValue(data, value);
        }

        private static object ReadEditor(MemberInfo member, Control editor)
        {
            Type type = MemberType(member);
            if (type == typeof(bool))
                return ((CheckBox)editor).Checked;
            if (type == typeof(int))
                return (int)((NumericUpDown)editor).Value;
            // With nothing selected, the enum's zero value is returned.
            if (type.IsEnum)
                return ((ComboBox)editor).SelectedItem == null ? Activator.CreateInstance(type) : Enum.Parse(type, (string)((ComboBox)editor).SelectedItem);
            // An empty box yields null; any other text goes through
            // vSecureIT2.SetClearTextPassword to become the stored byte array.
            if (type == typeof(byte[]))
                return editor.Text.Length == 0 ? null : prileno.vSIT2.vSecureIT2.SetClearTextPassword(editor.Text);
            if (type == typeof(Guid))
            {
                ComboTree tree = (ComboTree)editor;
                // The id comes from the selected node's Tag; no selection, or a Tag that is not a
                // Guid, gives Guid.Empty.
                return tree.SelectedNode != null && tree.SelectedNode.Tag is Guid ? (Guid)tree.SelectedNode.Tag : Guid.Empty;
            }
            // Only string members remain at this point.
            return editor.Text;
        }

        private static void WriteEditor(MemberInfo member, Control editor, object value)
        {
            Type type = MemberType(member);
            if (type == typeof(bool))
                ((CheckBox)editor).Checked = (bool)value;
            else if (type == typeof(int))
                ((NumericUpDown)editor).Value = (int)value;
            else if (type.IsEnum)
                ((ComboBox)editor).SelectedItem = Array.Find(Enum.GetNames(type), cp => ((ComboBox)editor).Items.Contains(cp) && Enum.Parse(type, cp).Equals(value)); // the listed one of the value's names
            else if (type == typeof(byte[]))
                editor.Text = prileno.vSIT2.vSecureIT2.GetClearTextPassword((byte[])value);
            else if (type == typeof(Guid))
                ComboTreeHelper.SetItem((ComboTree)editor, (Guid)value);
            else
                editor.Text = (string)value ?? string.Empty;
        }
    }
}
