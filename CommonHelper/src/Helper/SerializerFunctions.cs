using System;
using System.IO;
using System.Xml.Serialization;

namespace CommonHelper.Helper
{
    /// <summary>
    /// XML conversion of the program's data objects with XmlSerializer. The tree uses two name
    /// pairs for the same work: GetXmlForObject/GetObjectFromXml and
    /// GetXmlStringForObject/GetObjectFromXmlString.
    /// </summary>
    public static class SerializerFunctions
    {
        /// <summary>
        /// An interface or abstract type cannot be serialized, so the object's own type is used
        /// then. A null object gives null.
        /// </summary>
        public static string GetXmlStringForObject(Type type, object obj)
        {
            if (obj == null)
                return null;

            if (type == null || type.IsInterface || type.IsAbstract)
                type = obj.GetType();

            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(type).Serialize(writer, obj);
                return writer.ToString();
            }
        }

        /// <summary>
        /// Null or empty text gives null; text that is not XML of the type throws.
        /// </summary>
        public static object GetObjectFromXmlString(Type type, string xml)
        {
            if (string.IsNullOrEmpty(xml))
                return null;

            using (StringReader reader = new StringReader(xml))
            {
                return new XmlSerializer(type).Deserialize(reader);
            }
        }

        public static string GetXmlForObject(Type type, object obj)
        {
            return GetXmlStringForObject(type, obj);
        }

        public static object GetObjectFromXml(Type type, string xml)
        {
            return GetObjectFromXmlString(type, xml);
        }
    }
}
