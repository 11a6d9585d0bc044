/*
 * Fills a PuTTY session combo box with session names from the current user's registry, and selects
 * an entry by value. Index 0 always holds a "none" item with an empty value.
 * SelectPuttySessionItem falls back to that item when no value matches.
 */
using System.Linq;
using Microsoft.Win32;
using PlugInSSHTelnet.Properties;
using DevComponents.DotNetBar.Controls;
using System.Web;

namespace PlugInSSHTelnet.Helper
{
    public class PuttyHelper
    {
        /// <summary>
        /// PuTTY registry key for stored sessions
        /// </summary>
        public const string PUTTYSESSIONSREGISTRYKEY = @"Software\SimonTatham\PuTTY\Sessions";

        public static void FillPuTTYSessionCombo(ComboBoxEx cbSessions)
        {
            cbSessions.Items.Clear();
            cbSessions.Items.Add(new PuttySessionComboItem(Resources.ComboBox_None_Text, string.Empty));

            #region Get subkeys from registry

            // Runs before the key is opened, so sessions read from files are already in the
            // registry when subkeys are listed.
            PuttySessionStore.ReadSessionFilesIntoRegistry();
            RegistryKey puTTYRegistyKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(
                PUTTYSESSIONSREGISTRYKEY);
            // OpenSubKey returns null when the key is absent, which leaves only the "none" item.
            if (puTTYRegistyKey != null)
            {
                string[] sessionNames = puTTYRegistyKey.GetSubKeyNames();
                // Subkey names are stored URL-encoded; for example, "My%20Server" decodes to "My
                // Server", and a '+' also becomes a space.
                for (int i = 0; i < sessionNames.Length; i++)
                    sessionNames[i] = HttpUtility.UrlDecode(sessionNames[i]);

                foreach (string name in sessionNames)
                    cbSessions.Items.Add(new PuttySessionComboItem(name));

                puTTYRegistyKey.Close();
            }

            #endregion
        }

        public static void SelectPuttySessionItem(ComboBoxEx cbSessions, string value)
        {
            // Select the default putty session
            bool identifierFound = false;
            // Matching uses string equality and stops at the first match. The foreach casts every
            // item, so the list must hold only PuttySessionComboItem objects, as
            // FillPuTTYSessionCombo adds.
            foreach (PuttySessionComboItem item in cbSessions.Items)
            {
                if (item.Value == value)
                {
                    cbSessions.SelectedItem = item;
                    identifierFound = true;
                    break;
                }
            }
            // Select "none" if no of the names fit
            if (!identifierFound)
                cbSessions.SelectedIndex = 0;
        }
    }
}
