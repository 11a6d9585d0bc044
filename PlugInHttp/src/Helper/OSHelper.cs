using System;

namespace PlugInHttp.Helper
{
    public static class OSHelper
    {
        /// <summary>
        /// True in a 64-bit process, which needs the x64 builds of the native browser engines.
        /// </summary>
        public static bool Is64BitProc()
        {
            return Environment.Is64BitProcess;
        }
    }
}
