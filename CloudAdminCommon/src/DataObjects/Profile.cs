using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminCommon.Config;
using DevComponents.DotNetBar;

namespace CloudAdminCommon.DataObjects
{
    /// <summary>Position, size and state of a window.</summary>
    public class WindowProperties
    {
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public FormWindowState WindowState { get; set; }
    }

    /// <summary>The user's profile on this computer: the environments, the chosen one and the user's preferences.</summary>
    public class Profile
    {
        public List<EnvironmentData> Environments { get; set; } = new List<EnvironmentData>();
        private string m_CurrentEnvironment = string.Empty;

        /// <summary>Name of the environment the next start opens.</summary>
        public string CurrentEnvironment
        {
            get { return m_CurrentEnvironment; }
            set
            {
                m_CurrentEnvironment = value;
                CurrentEnvironmentChosen = true;
            }
        }

        /// <summary>CurrentEnvironment was assigned since the profile was read or last saved.</summary>
        internal bool CurrentEnvironmentChosen { get; set; }
        /// <summary>The UI language (en-US by default, the language of the resources).</summary>
        public int LCID { get; set; } = 1033;
        public bool AllowOnlyOnce { get; set; }
        /// <summary>Set when the program ended while offline.</summary>
        public bool OfflineExit { get; set; }
        public bool PassThroughLogin { get; set; }
        /// <summary>Size of the tree images: 16 or 24.</summary>
        public int ImageSize { get; set; } = 16;
        public WindowProperties MainWindow { get; set; }
        public WindowProperties PropertiesWindow { get; set; }
        /// <summary>Seconds between tabs while rotating.</summary>
        public int RotateInterval { get; set; } = 5;
        public eStyle ColorStyle { get; set; }
        public bool CheckForUpdates { get; set; }
        public int LastNewsUpdateId { get; set; }
        public string LastNewsUpdateDate { get; set; } = string.Empty;
        public string LastLoginUsername { get; set; } = string.Empty;
        public string LastLoginDomain { get; set; } = string.Empty;
        public int LastLoginType { get; set; }
        public bool LastLoginIntegrated { get; set; }
    }
}
