using System.Windows.Forms;

namespace CommonUIHelper.KeyValue
{
    /// <summary>A combo box entry: an int key (an enum value) with its display text.</summary>
    public class KeyValueIntString
    {
        public KeyValueIntString(int key, string value)
        {
            Key = key;
            Value = value;
        }

        public int Key { get; set; }
        public string Value { get; set; }

        public override string ToString()
        {
            return Value;
        }
    }

    public static class KeyValueComboHelper
    {
        /// <summary>Selects the KeyValueIntString entry with the key; the selection stays when none has it.</summary>
        public static void SetComboIndexKeyString(this ComboBox comboBox, int key)
        {
            for (int i = 0; i < comboBox.Items.Count; i++)
            {
                KeyValueIntString item = comboBox.Items[i] as KeyValueIntString;
                if (item != null && item.Key == key)
                {
                    comboBox.SelectedIndex = i;
                    return;
                }
            }
        }
    }
}
