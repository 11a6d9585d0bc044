using System;
using System.Collections.Generic;
using System.IO;
using CloudAdminCommon.Config;
using CommonHelper.Helper;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The list of environments (in the profile, or in the file named by /configfile) and the
    /// current one. The current environment is the one named in the profile, unless this start
    /// names another (/instance, /settingsfile, /dcs); once an environment is chosen in the
    /// profile and saved (the environment manager), the profile's choice counts again. Choosing an environment sets the data file
    /// DataAccessor.Initialize opens: a file environment's path, none for a database.
    /// </summary>
    public static class EnvironmentAccessor
    {
        private static EnvironmentData m_Current;
        private static bool m_ChosenForThisStart;

        /// <summary>A file holding the list of environments instead of the profile.</summary>
        public static string CustomizedConfigurationFile { get; set; }

        public static EnvironmentData CurrentEnvironment
        {
            get
            {
                if (m_Current == null)
                    ProfileLoaded();
                return m_Current;
            }
        }

        public static List<EnvironmentData> ReadAllEnvironments()
        {
            if (string.IsNullOrEmpty(CustomizedConfigurationFile))
                return new List<EnvironmentData>(ProfileAccessor.Profile.Environments);
            if (!File.Exists(CustomizedConfigurationFile))
                return new List<EnvironmentData>();
            return (List<EnvironmentData>)SerializerFunctions.GetObjectFromXmlString(typeof(List<EnvironmentData>), File.ReadAllText(CustomizedConfigurationFile)) ?? new List<EnvironmentData>();
        }

        /// <summary>Adds the environment; false for one without a name or with the name of another.</summary>
        public static bool AddEnvironment(EnvironmentData environment)
        {
            if (environment == null || string.IsNullOrEmpty(environment.EnvironmentName))
                return false;
            List<EnvironmentData> list = ReadAllEnvironments();
            if (list.Exists(cp => cp.EnvironmentName == environment.EnvironmentName))
                return false;
            list.Add(environment);
            Write(list);
            return true;
        }

        /// <summary>Removes the environment of that name.</summary>
        public static void RemoveEnvironment(EnvironmentData environment)
        {
            List<EnvironmentData> list = ReadAllEnvironments();
            list.RemoveAll(cp => cp.EnvironmentName == environment.EnvironmentName);
            Write(list);
        }

        /// <summary>This start works with the database of the connection string, under the name given.</summary>
        public static void StartCustomEnvironment(string connectionString, string name, EnvironmentTypes type)
        {
            StartForThisStart(new EnvironmentData
            {
                EnvironmentName = string.IsNullOrEmpty(name) ? connectionString : name,
                EnvironmentType = type,
                ConnectionString = connectionString
            });
        }

        /// <summary>This start works with the data file, protected as encryptionMode names (standard password when empty).</summary>
        public static void StartCustomEnvironment(string file, EnvironmentTypes type, string encryptionMode)
        {
            EnvironmentProtectionTypes protection;
            if (!Enum.TryParse(encryptionMode, true, out protection))
                protection = EnvironmentProtectionTypes.StandardPwd;
            StartForThisStart(new EnvironmentData
            {
                EnvironmentName = Path.GetFileNameWithoutExtension(file),
                EnvironmentType = type,
                EnvironmentProtection = protection,
                ConnectionString = Path.GetFullPath(file)
            });
        }

        /// <summary>This start works with the listed environment of that name (/instance), when there is one.</summary>
        internal static void StartInstance(string name)
        {
            EnvironmentData environment = ReadAllEnvironments().Find(cp => cp.EnvironmentName == name);
            if (environment != null)
                StartForThisStart(environment);
        }

        /// <summary>Follows the profile's choice, unless this start named its own environment.</summary>
        internal static void ProfileLoaded()
        {
            if (m_ChosenForThisStart)
                return;
            string name = ProfileAccessor.Profile.CurrentEnvironment;
            Select(ReadAllEnvironments().Find(cp => cp.EnvironmentName == name));
        }

        /// <summary>A profile saved after an environment was chosen in it switches to that environment.</summary>
        internal static void ProfileSaved()
        {
            if (!ProfileAccessor.Profile.CurrentEnvironmentChosen)
                return;
            ProfileAccessor.Profile.CurrentEnvironmentChosen = false;
            m_ChosenForThisStart = false;
            ProfileLoaded();
        }

        private static void StartForThisStart(EnvironmentData environment)
        {
            m_ChosenForThisStart = true;
            Select(environment);
        }

        private static void Select(EnvironmentData environment)
        {
            m_Current = environment;
            DataAccessor.EnvironmentFile = environment != null && environment.EnvironmentType == EnvironmentTypes.File ? environment.ConnectionString : null;
        }

        private static void Write(List<EnvironmentData> list)
        {
            if (string.IsNullOrEmpty(CustomizedConfigurationFile))
            {
                ProfileAccessor.Profile.Environments = list;
                ProfileAccessor.SaveProfile();
            }
            else
            {
                File.WriteAllText(CustomizedConfigurationFile, SerializerFunctions.GetXmlStringForObject(typeof(List<EnvironmentData>), list));
            }
        }
    }
}
