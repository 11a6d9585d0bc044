using System;
using System.IO;
using System.Windows.Forms;

namespace CommonHelper.Helper
{
    /// <summary>Creates desktop shortcuts that start this program.</summary>
    public static class ShortcutCreator
    {
        /// <summary>
        /// Writes a desktop entry named after the shortcut on the user's desktop that starts the
        /// program with the arguments (a .desktop file; Windows shell links need the Windows shell).
        /// An existing shortcut is kept unless overwrite is set.
        /// </summary>
        public static void CreateShortCutOnDesktop(string arguments, string name, string description, bool overwrite)
        {
            string desktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
            if (string.IsNullOrEmpty(desktop))
                desktop = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Desktop");
            Directory.CreateDirectory(desktop);

            string file = Path.Combine(desktop, Files.GetSafePath(name) + ".desktop");
            if (File.Exists(file) && !overwrite)
                return;

            string exe = Application.ExecutablePath;
            string command = exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) && Path.DirectorySeparatorChar == '/' ? "mono \"" + exe + "\"" : "\"" + exe + "\"";
            File.WriteAllText(file, "[Desktop Entry]\nType=Application\nName=" + name + "\nComment=" + description + "\nExec=" + command + " " + arguments + "\nTerminal=false\n");
        }
    }
}
