// Stand-in for CefSharp (the Chromium runtime): Cef start-up and its settings; nothing native is loaded and nothing renders.
using System.Collections.Generic;

namespace CefSharp
{
    public class CefSettings
    {
        public bool IgnoreCertificateErrors { get; set; }
        public Dictionary<string, string> CefCommandLineArgs { get; } = new Dictionary<string, string>();
    }

    public static class Cef
    {
        /// <summary>The settings given to Initialize; they apply to every browser of the process.</summary>
        internal static CefSettings Settings { get; private set; }

        public static bool IsInitialized { get; private set; }

        public static string ChromiumVersion => "0.0 (plain stand-in, no renderer)";

        public static void EnableHighDPISupport()
        {
        }

        public static bool Initialize(CefSettings settings)
        {
            return Initialize(settings, true, null);
        }

        public static bool Initialize(CefSettings settings, bool performDependencyCheck, object cefApp)
        {
            if (IsInitialized)
                return false;
            Settings = settings;
            IsInitialized = true;
            return true;
        }

        internal static bool IgnoresCertificateErrors =>
            Settings != null && (Settings.IgnoreCertificateErrors || Settings.CefCommandLineArgs.ContainsKey("ignore-certificate-errors"));
    }
}
