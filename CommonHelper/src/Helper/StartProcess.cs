using System.Diagnostics;

namespace CommonHelper.Helper
{
    /// <summary>Starts programs through the shell.</summary>
    public static class StartProcess
    {
        /// <summary>Opens the address in the system's default browser.</summary>
        public static void StartUrlProcess(string url)
        {
            Process.Start(new ProcessStartInfo(url) { UseShellExecute = true });
        }
    }
}
