/*
 * Holds fixed Guid identifiers for a set of named windows of the main form, plus a small data
 * class that describes the result of a news or update check. The Guids are plain static fields
 * with literal values. NewsUpdateInfo is a mutable holder: its constructors fill only the id and
 * availability fields, and the rest are set afterwards through the properties.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;
using CloudAdminCommon;
using CloudAdminCommon.Interfaces;
using DevComponents.Tree;
using CloudAdminCommon.Helper;
using CloudAdminUI.Dialogs;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminConsole.Helper;
using DevComponents.Tree.Editors;
using CloudAdminCommon.DataObjects;
using DevComponents.DotNetBar;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using TD.SandDock;
using CloudAdminAPI.Interfaces;

namespace CloudAdminConsole
{
    /// <summary>
    /// This is the main form class which contains all connection controls and manages the user interaction.
    /// </summary>
    public partial class MainForm : Form, IConnectionPanel, IDesktop
    {
        #region Guids

        /// <summary>
        /// These are literal values, so each identifier is identical on every run. Changing one
        /// would detach anything already stored under the old value.
        /// </summary>
        private static Guid GUID_COMPONENTS_WINDOW = new Guid("3029DEB3-5461-4f1e-808D-FF4C1932D53A");
        private static Guid GUID_LOGBOOK_WINDOW = new Guid("78E947E4-99AE-4a0a-88EC-BCE10C0928E2");
        private static Guid GUID_FIND_WINDOW = new Guid("308422F4-089F-4953-B863-6660664DC3B7");
        private static Guid GUID_MESSAGES_WINDOW = new Guid("B40AD2BF-6247-47EC-ABCA-6839A8CFDC3A");
        private static Guid GUID_QUICKCONNECT_WINDOW = new Guid("F14BEA87-3067-4cc9-A63D-350BC368354E");
        private static Guid GUID_HISTORY_WINDOW = new Guid("80B5C753-B70F-41a7-82C9-9934754056E0");
        private static Guid GUID_OVERVIEW_WINDOW = new Guid("fdbc0bcc-ae86-46f2-8878-0793e7b66bb5");
        private static Guid GUID_NAVIGATION_WINDOW = new Guid("7264BF3D-A729-4AF9-9E2D-37B60F31BFF7");
        private static Guid GUID_LAYOUTSVIEWS_WINDOW = new Guid("5B773601-7FAF-4CFE-8C97-769047202B7C");
        private static Guid GUID_ERRORLOG_WINDOW = new Guid("D50D6E90-588F-42D4-BF62-C2E8EF850694");
        private static Guid GUID_CHANGELOG_WINDOW = new Guid("8A3AA3C7-6FCA-4905-9462-F57E3201A9B0");
        private static Guid GUID_SECURITYLOG_WINDOW = new Guid("6EF0CF7C-33E2-43C1-A641-70F5D1F529E3");

        #endregion

        #region Classes
        /// <summary>
        /// Class that holds info about an program update.
        /// </summary>
        public class NewsUpdateInfo
        {
            /// <summary>
            /// Only the old id is set here. UpdateAvailable stays false, NewNewsId stays 0,
            /// ServerVersion stays null and PublishDate stays DateTime.MinValue until they are
            /// assigned.
            /// </summary>
            public NewsUpdateInfo(int oldNewsId)
            {
                OldNewsId = oldNewsId;
            }

            /// <summary>
            /// ServerVersion and PublishDate are not taken here. They keep their defaults, null and
            /// DateTime.MinValue, unless they are set through the properties.
            /// </summary>
            public NewsUpdateInfo(bool updateAvailable, int newNewsId, int oldNewsId)
            {
                UpdateAvailable = updateAvailable;
                NewNewsId = newNewsId;
                OldNewsId = oldNewsId;
            }

            public bool UpdateAvailable { get; set; }
            public int NewNewsId { get; set; }
            public int OldNewsId { get; set; }
            public System.Version ServerVersion { get; set; }
            public DateTime PublishDate { get; set; }
        }

        #endregion
    }
}
