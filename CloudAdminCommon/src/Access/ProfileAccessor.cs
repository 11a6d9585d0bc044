using System;
using System.IO;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The user's profile file (Profile.xml in the user's config folder, or the file named by
    /// /profilefile). It is read on first use; an unreadable or missing file gives a new profile.
    /// </summary>
    public static class ProfileAccessor
    {
        private static string m_ProfileFilePath;
        private static Profile m_Profile;

        /// <summary>The program's folder in the user's application data.</summary>
        public static string DefaultConfigFolder
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ProgramName.Fullname); }
        }

        public static string ProfileFilePath
        {
            get { return m_ProfileFilePath ?? Path.Combine(DefaultConfigFolder, "Profile.xml"); }
            set
            {
                m_ProfileFilePath = value;
                m_Profile = null;
            }
        }

        /// <summary>The folder of the profile file, where the licence is kept too.</summary>
        public static string ConfigFolder
        {
            get { return Path.GetDirectoryName(Path.GetFullPath(ProfileFilePath)); }
        }

        public static bool ProfileExists()
        {
            return File.Exists(ProfileFilePath);
        }

        public static Profile Profile
        {
            get
            {
                if (m_Profile == null)
                {
                    m_Profile = Read() ?? new Profile();
                    m_Profile.CurrentEnvironmentChosen = false;
                    EnvironmentAccessor.ProfileLoaded();
                }
                return m_Profile;
            }
        }

        /// <summary>Writes the profile; an environment chosen in it since becomes the current environment.</summary>
        public static void SaveProfile()
        {
            Directory.CreateDirectory(ConfigFolder);
            File.WriteAllText(ProfileFilePath, SerializerFunctions.GetXmlStringForObject(typeof(Profile), Profile));
            EnvironmentAccessor.ProfileSaved();
        }

        /// <summary>Drops the profile in memory, so the next use reads the file again.</summary>
        public static void ResetProfile()
        {
            m_Profile = null;
        }

        private static Profile Read()
        {
            try
            {
                return File.Exists(ProfileFilePath) ? (Profile)SerializerFunctions.GetObjectFromXmlString(typeof(Profile), File.ReadAllText(ProfileFilePath)) : null;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
