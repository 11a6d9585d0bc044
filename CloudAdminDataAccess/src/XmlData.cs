/*
 * Writes and reads settings files in which an XmlDataStruct payload becomes XML text, optionally
 * password-encrypted through CryptoHelper. That text is stored as a string inside a SettingsData
 * envelope, which is itself XML-serialized to the file. On load, the envelope's Encrypted flag
 * selects either decryption or plain deserialization. Save failures are reported through
 * MessagesAccessor, while the readers swallow errors and return null or Invalid. CheckSettingsFile
 * inspects only the envelope and, for unencrypted files, one internal property read through
 * FileDataAccessor.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

using CloudAdminAPI;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;

using CommonHelper.Helper;

namespace CloudAdminDataAccess
{
    [Serializable]
    public class XmlDataStruct
    {
        /// <summary>
        /// New instances start with empty lists rather than null.
        /// </summary>
        public List<BaseItem> BaseItems = new List<BaseItem>();
        public List<PropertiesItemData> Properties = new List<PropertiesItemData>();
        public List<PropertiesItemUsage> PropertiesUsage = new List<PropertiesItemUsage>();
        public List<BaseItemRoleAssignments> Roles = new List<BaseItemRoleAssignments>();
        public List<LogItem> Logs = new List<LogItem>();
        public List<SecurityGroup> SecurityGroups = new List<SecurityGroup>();
        public List<ConsoleUser> ConsoleUsers = new List<ConsoleUser>();
        public List<SecurityGroupAssignments> SecurityGroupAssignments = new List<SecurityGroupAssignments>();
        public List<Guid> AssignedGroups = new List<Guid>();
    }

    [Serializable]
    public class SettingsData
    {
        public int SchemeVersion;
        public bool Encrypted;
        public string Data;
        /// <summary>
        /// Field defaults survive when an element is absent from the file, because XmlSerializer
        /// constructs the object before filling it; SchemeVersion likewise stays 0.
        /// </summary>
        public string Version = "8.0";
    }

    public class SettingsHelper
    {
        public static void SaveDataToSettings(System.Windows.Forms.IWin32Window owner, XmlDataStruct data, SettingsData settings, bool encrypt, string filename)
        {
            SaveDataToSettings(owner, data, settings, encrypt, string.Empty, filename);
        }

        public static void SaveDataToSettings(System.Windows.Forms.IWin32Window owner, XmlDataStruct data, SettingsData settings, bool encrypt, string password, string filename)
        {
            // The caller's settings object is modified here: Encrypted and Data are overwritten,
            // and the other fields are written as the caller left them.
            settings.Encrypted = encrypt;
            if (encrypt)
            {
                settings.Data = CryptoHelper.EncryptWithPassword(owner, data, typeof(XmlDataStruct), password);
            }
            else
                settings.Data = CommonHelper.Helper.SerializerFunctions.GetXmlForObject(typeof(XmlDataStruct), data);

            StreamWriter reader = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(settings.GetType());
                // Passing false overwrites the file instead of appending.
                reader = new StreamWriter(filename, false);
                xmlSer.Serialize(reader, settings);
            }
            catch (Exception serializationException)
            {
                // The error is shown against the owner window and the method returns normally, so
                // afterwards the file may be missing or incomplete.
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Exception, string.Format("SAVE ERROR {0}", filename), serializationException);
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }
        }

        public static CheckSettingsTypes CheckSettingsFile(string filename, ref string internalSettings)
        {
            StreamReader reader = null;
            SettingsData data = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(typeof(SettingsData));
                reader = new StreamReader(filename);
                data = (SettingsData)xmlSer.Deserialize(reader);
            }
            catch (Exception)
            {

            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }

            // Any open or parse failure was swallowed above, so a null envelope maps to Invalid.
            if (data == null)
                return CheckSettingsTypes.Invalid;

            // Encrypted files are classified without being decrypted, so internalSettings is left
            // untouched.
            if (data.Encrypted)
                return CheckSettingsTypes.Encrypted;


            // For plain files, the same file is opened again through FileDataAccessor to fetch the
            // UserSettings_Internal property under two empty Guids. internalSettings changes only
            // if that property exists, and Unknown is returned either way.
            FileDataAccessor dataAccessor = new FileDataAccessor(filename);
            IPropertiesItemData internalSettingsProp = dataAccessor.PropertiesGet(Guid.Empty, Guid.Empty, BaseIds.NodeRolePropertyIds.UserSettings_Internal);
            if (internalSettingsProp != null)
                internalSettings = internalSettingsProp.XmlData;

            return CheckSettingsTypes.Unknown;
        }

        public static XmlDataStruct LoadDataFromSettingsFile(System.Windows.Forms.IWin32Window owner, string filename)
        {
            int schemeVersion = 0;
            bool readError;
            // Discards the scheme version and the read-error flag.
            return LoadDataFromSettingsFile(owner, filename, string.Empty, false, out schemeVersion, out readError);
        }

        public static XmlDataStruct LoadDataFromSettingsFile(System.Windows.Forms.IWin32Window owner, string filename, bool doNotReadContent)
        {
            int schemeVersion = 0;
            bool readError;
            return LoadDataFromSettingsFile(owner, filename, string.Empty, doNotReadContent, out schemeVersion, out readError);
        }

        /// <summary>
        /// Returns null when the envelope cannot be read (readError is then true) or when
        /// doNotReadContent is set; otherwise it returns the decrypted or deserialized payload.
        /// schemeVersion is filled before the content step, so doNotReadContent lets a caller learn
        /// the version without decoding the payload.
        /// </summary>
        public static XmlDataStruct LoadDataFromSettingsFile(System.Windows.Forms.IWin32Window owner, string filename, string password, bool doNotReadContent, out int schemeVersion, out bool readError)
        {
            readError = false;
            schemeVersion = 0;

            Exception exce = null;
            StreamReader reader = null;
            SettingsData data = null;
            XmlDataStruct retData = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(typeof(SettingsData));
                reader = new StreamReader(filename);
                data = (SettingsData)xmlSer.Deserialize(reader);
                schemeVersion = data.SchemeVersion;
            }
            catch (Exception serializationException)
            {
                readError = true;
                exce = serializationException;
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }

            if (data == null)
                return null;

            if (doNotReadContent)
                return null;

            if (data.Encrypted)
            {
                // exce is still null at this point, since reaching it means the envelope read
                // succeeded; CryptoHelper receives it by ref.
                retData = (XmlDataStruct)CryptoHelper.DecryptWithPassword(owner, data.Data, typeof(XmlDataStruct), ref exce, password);
            }
            else
            {
                retData = (XmlDataStruct)CommonHelper.Helper.SerializerFunctions.GetObjectFromXml(typeof(XmlDataStruct), data.Data);
            }
            return retData;
        }

        /// <summary>
        /// Returns the raw envelope, with Data still encrypted or still XML text, or null on any
        /// failure.
        /// </summary>
        public static SettingsData LoadSettingsData(System.Windows.Forms.IWin32Window owner, string filename)
        {
            StreamReader reader = null;
            SettingsData data = null;
            try
            {
                XmlSerializer xmlSer = new XmlSerializer(typeof(SettingsData));
                reader = new StreamReader(filename);
                data = (SettingsData)xmlSer.Deserialize(reader);
            }
            catch (Exception)
            {
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }
            return data;
        }
    }
}
