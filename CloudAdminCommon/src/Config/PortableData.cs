using System;
using System.IO;
using System.Xml.Linq;

namespace CloudAdminCommon.Config
{
    /// <summary>
    /// The settings of a portable installation: Portable.xml holding one element per value
    /// (ProfileFile, SettingsFile, DCS, EncryptionMode, ...). Its presence makes the start portable.
    /// </summary>
    public class PortableData
    {
        public const string FileName = "Portable.xml";

        /// <param name="programFolder">true: the file beside the program; false: in the working folder.</param>
        public PortableData(bool programFolder)
        {
            string folder = programFolder ? AppDomain.CurrentDomain.BaseDirectory : Directory.GetCurrentDirectory();
            PortableFileName = Path.Combine(folder, FileName);
        }

        public string PortableFileName { get; private set; }

        /// <summary>The value of the name, or an empty text when the file or the value is missing.</summary>
        public string GetValueAsString(string name)
        {
            if (!File.Exists(PortableFileName))
                return string.Empty;
            XElement value = XDocument.Load(PortableFileName).Root.Element(name);
            return value == null ? string.Empty : value.Value;
        }
    }
}
