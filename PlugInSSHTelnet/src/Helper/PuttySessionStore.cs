using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Web;
using Microsoft.Win32;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using PlugInSSHTelnet.DataObjects;

namespace PlugInSSHTelnet.Helper
{
    /// <summary>
    /// The PuTTY sessions of the current user in the registry and in the data store. PuTTY on
    /// Unix keeps them as files in ~/.putty/sessions (one "Name=Value" line per setting, the file
    /// named like the registry key); there the registry key is a mirror of those files, refreshed
    /// before it is read, and a session written to the registry is written to its file too.
    /// Session names are kept as PuTTY writes them (URL-encoded), in the case of their file.
    /// </summary>
    public static class PuttySessionStore
    {
        public static string PuttyDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".putty");

        private static string SessionsDirectory { get { return Path.Combine(PuttyDirectory, "sessions"); } }

        private static bool UsesSessionFiles { get { return Environment.OSVersion.Platform == PlatformID.Unix; } }

        /// <summary>
        /// Rebuilds the registry's sessions from PuTTY's session files; only where PuTTY keeps
        /// files.
        /// </summary>
        public static void ReadSessionFilesIntoRegistry()
        {
            if (!UsesSessionFiles)
                return;
            string[] files = Directory.Exists(SessionsDirectory) ? Directory.GetFiles(SessionsDirectory) : new string[0];
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(PuttyHelper.PUTTYSESSIONSREGISTRYKEY))
            {
                foreach (string name in key.GetSubKeyNames())
                    key.DeleteSubKeyTree(name);
                foreach (string file in files)
                {
                    using (RegistryKey sessionKey = key.CreateSubKey(Path.GetFileName(file)))
                    {
                        foreach (string line in File.ReadAllLines(file))
                        {
                            int pos = line.IndexOf('=');
                            if (pos > 0)
                                sessionKey.SetValue(line.Substring(0, pos), line.Substring(pos + 1));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Mono's registry keeps key names in lower case; where PuTTY keeps files, a session's name
        /// (URL-encoded or not) is given back as its file's name, else unchanged.
        /// </summary>
        public static string GetSessionFileName(string name)
        {
            if (!UsesSessionFiles || !Directory.Exists(SessionsDirectory))
                return name;
            string file = Directory.GetFiles(SessionsDirectory).Select(Path.GetFileName)
                .FirstOrDefault(f => string.Equals(HttpUtility.UrlDecode(f), HttpUtility.UrlDecode(name), StringComparison.OrdinalIgnoreCase));
            return file ?? name;
        }

        public static List<PuttySession> GetRegistrySessions()
        {
            ReadSessionFilesIntoRegistry();
            List<PuttySession> sessions = new List<PuttySession>();
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(PuttyHelper.PUTTYSESSIONSREGISTRYKEY))
            {
                if (key == null)
                    return sessions;
                foreach (string name in key.GetSubKeyNames())
                {
                    using (RegistryKey sessionKey = key.OpenSubKey(name))
                    {
                        PuttySession session = new PuttySession { Name = GetSessionFileName(name) };
                        foreach (string valueName in sessionKey.GetValueNames())
                            session.Items.Add(new PuttySessionItem { Name = valueName, Kind = sessionKey.GetValueKind(valueName), Value = sessionKey.GetValue(valueName) });
                        sessions.Add(session);
                    }
                }
            }
            return sessions;
        }

        /// <summary>Writes the session to the registry, replacing one of the same name.</summary>
        public static void SetRegistrySession(PuttySession session)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(PuttyHelper.PUTTYSESSIONSREGISTRYKEY))
            {
                key.DeleteSubKeyTree(session.Name, false);
                using (RegistryKey sessionKey = key.CreateSubKey(session.Name))
                {
                    foreach (PuttySessionItem item in session.Items)
                        sessionKey.SetValue(item.Name, item.Value, item.Kind);
                }
            }
            if (UsesSessionFiles)
            {
                Directory.CreateDirectory(SessionsDirectory);
                File.WriteAllLines(Path.Combine(SessionsDirectory, session.Name),
                    session.Items.Select(item => item.Name + "=" + Convert.ToString(item.Value, CultureInfo.InvariantCulture)).ToArray());
            }
        }

        /// <summary>The sessions kept in the data store, shared by all users of the environment.</summary>
        public static List<PuttySession> GetDatastoreSessions()
        {
            string xml = DataAccessor.PropertiesGet(ConfigDataAccessor.SettingsId, NodeTypeIds.Settings, SshTelnetIds.Properties_PuttySessions);
            if (string.IsNullOrEmpty(xml))
                return new List<PuttySession>();
            return (List<PuttySession>)SerializerFunctions.GetObjectFromXmlString(typeof(List<PuttySession>), xml);
        }

        public static bool SetDatastoreSessions(List<PuttySession> sessions)
        {
            return DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = ConfigDataAccessor.SettingsId,
                PropertiesId = SshTelnetIds.Properties_PuttySessions,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(List<PuttySession>), sessions)
            });
        }
    }
}
