/*
 * A combo box item that pairs a display name with a stored value; ToString returns the name, so
 * the combo box shows it. The one-argument constructor uses the same string for both. The
 * two-argument form lets the "none" entry show text while holding an empty value.
 */
namespace PlugInSSHTelnet.Helper
{
    class PuttySessionComboItem
    {
        private string m_name;
        private string m_value;

        public PuttySessionComboItem(string NameAndValue)
        {
            m_name = NameAndValue;
            m_value = NameAndValue;
        }

        public PuttySessionComboItem(string name, string value)
        {
            m_name = name;
            m_value = value;
        }

        public string Name
        {
            get
            {
                return m_name;
            }
        }

        public string Value
        {
            get
            {
                return m_value;
            }
        }

        public override string ToString()
        {
            return m_name;
        }
    }
}
