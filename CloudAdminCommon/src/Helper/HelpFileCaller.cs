using System;
using System.Diagnostics;
using System.IO;
using CloudAdminAPI.Access;

namespace CloudAdminCommon.Helper
{
    /// <summary>The help topics the dialogs open; plug-ins name theirs by number.</summary>
    public enum HelpTopicIds
    {
        ProfilePropertiesMulti = 1,
        EnvironmentManager = 2,
        ItemsOptimizerBaseItems = 3,
        SecurityGroupsDialog = 4,
        DialogWorkingProfiles = 5,
        Using_Computers_Logbook = 6,
        Find = 7,
        PupArrangements = 8,
        UI_QuickConnect = 9,
        ffd0f468_852a_4775_91ad_8520816cf70a = 10
    }

    /// <summary>
    /// Opens the help pages that ship in the program's Help folder: index.html, and one page per
    /// topic named after the topic (or its number) when there is one.
    /// </summary>
    public static class HelpFileCaller
    {
        public static string HelpFolder
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help"); }
        }

        public static void OpenHelpFile()
        {
            Open(Path.Combine(HelpFolder, "index.html"));
        }

        public static void OpenHelpTopic(HelpTopicIds topicId)
        {
            string topic = Path.Combine(HelpFolder, topicId + ".html");
            if (File.Exists(topic))
                Open(topic);
            else
                OpenHelpFile();
        }

        private static void Open(string file)
        {
            try
            {
                if (!File.Exists(file))
                    throw new FileNotFoundException("The help file was not found.", file);
                Process.Start(new ProcessStartInfo(file) { UseShellExecute = true });
            }
            catch (Exception ex)
            {
                if (MessagesAccessor.Messages != null)
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Warning, ex.Message + " " + file, ex);
            }
        }
    }
}
