using System;
using Microsoft.Win32;

namespace PlugInHttp.Helper
{
    /// <summary>
    /// Tells whether the Visual C++ 2015 (or later) runtime that the native browser engines load is
    /// installed, from the runtime's registry entry (kept in the 32-bit view on every Windows).
    /// </summary>
    public class MSVCPlusPlusCheck : IDisposable
    {
        private readonly RegistryKey m_BaseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);

        public bool IsVC2015x86Installed()
        {
            return IsInstalled("x86");
        }

        public bool IsVC2015x64Installed()
        {
            return IsInstalled("x64");
        }

        private bool IsInstalled(string platform)
        {
            using (RegistryKey key = m_BaseKey.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\14.0\VC\Runtimes\" + platform))
            {
                return key != null && Convert.ToInt32(key.GetValue("Installed", 0)) == 1;
            }
        }

        public void Dispose()
        {
            m_BaseKey.Dispose();
        }
    }
}
