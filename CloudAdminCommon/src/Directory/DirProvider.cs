using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using Novell.Directory.Ldap;

namespace CommonHelper.Directory
{
    public enum DirSearchType
    {
        Base,
        OneLevel,
        Subtree
    }

    /// <summary>
    /// Reads a directory over LDAP. A search keeps its results, one of them current (the
    /// *ForSearchObject reads); SetDirObject reads one object by its DN (the *ForObject reads).
    /// Attribute names compare without regard to case; a missing attribute reads as null or 0.
    /// </summary>
    public class DirProvider : IDisposable
    {
        private readonly LdapConnection m_Connection;
        private readonly List<LdapEntry> m_SearchResults = new List<LdapEntry>();
        private int m_SearchIndex = -1;
        private LdapEntry m_DirObject;
        private readonly string m_DomainRoot;

        /// <summary>domainRoot ("DC=a,DC=b") is where a search without a root starts.</summary>
        public DirProvider(LdapConnection connection, string domainRoot = "")
        {
            m_Connection = connection;
            m_DomainRoot = domainRoot;
        }

        /// <summary>Searches the whole domain with every attribute; the first result is current.</summary>
        public int SearchDirObject(string filter)
        {
            return SearchDirObject(filter, m_DomainRoot, DirSearchType.Subtree, null, true);
        }

        /// <summary>
        /// Runs the search and returns the number of entries found; setFirst makes the first one
        /// current, otherwise SetNextSearchObject does.
        /// </summary>
        public int SearchDirObject(string filter, string searchRoot, DirSearchType searchType, string[] attributes, bool setFirst)
        {
            if (!filter.StartsWith("("))
                filter = "(" + filter + ")";
            int scope = searchType == DirSearchType.Base ? LdapConnection.SCOPE_BASE : searchType == DirSearchType.OneLevel ? LdapConnection.SCOPE_ONE : LdapConnection.SCOPE_SUB;

            m_SearchResults.Clear();
            LdapSearchResults results = m_Connection.Search(searchRoot, scope, filter, attributes, false);
            while (results.hasMore())
                m_SearchResults.Add(results.next());
            m_SearchIndex = setFirst && m_SearchResults.Count > 0 ? 0 : -1;
            return m_SearchResults.Count;
        }

        public bool SetNextSearchObject()
        {
            if (m_SearchIndex + 1 >= m_SearchResults.Count)
                return false;
            m_SearchIndex++;
            return true;
        }

        /// <summary>False when the DN cannot be read.</summary>
        public bool SetDirObject(string distinguishedName)
        {
            try
            {
                m_DirObject = m_Connection.Read(distinguishedName);
                return m_DirObject != null;
            }
            catch (LdapException)
            {
                m_DirObject = null;
                return false;
            }
        }

        public string GetStringForSearchObject(string attribute) { return GetString(CurrentSearchObject, attribute); }
        public string GetStringForObject(string attribute) { return GetString(m_DirObject, attribute); }
        public int GetInt32ForSearchObject(string attribute) { return GetInt32(CurrentSearchObject, attribute); }
        public int GetInt32ForObject(string attribute) { return GetInt32(m_DirObject, attribute); }
        public byte[] GetByteArrayForSearchObject(string attribute) { return GetBytes(CurrentSearchObject, attribute); }
        public byte[] GetByteArrayForObject(string attribute) { return GetBytes(m_DirObject, attribute); }
        public StringCollection GetStringCollectionForSearchObject(string attribute) { return GetStrings(CurrentSearchObject, attribute); }
        public StringCollection GetStringCollectionForObject(string attribute) { return GetStrings(m_DirObject, attribute); }

        public void Dispose()
        {
            if (m_Connection.Connected)
                m_Connection.Disconnect();
        }

        private LdapEntry CurrentSearchObject
        {
            get { return m_SearchIndex >= 0 ? m_SearchResults[m_SearchIndex] : null; }
        }

        private static LdapAttribute GetAttribute(LdapEntry entry, string attribute)
        {
            if (entry == null)
                return null;
            foreach (LdapAttribute attr in entry.getAttributeSet())
            {
                if (string.Equals(attr.Name, attribute, StringComparison.OrdinalIgnoreCase))
                    return attr;
            }
            return null;
        }

        /// <summary>A directory without a "name" attribute gives the value of the entry's RDN for it.</summary>
        private static string GetString(LdapEntry entry, string attribute)
        {
            LdapAttribute attr = GetAttribute(entry, attribute);
            if (attr == null && entry != null && string.Equals(attribute, "name", StringComparison.OrdinalIgnoreCase))
            {
                return LdapDN.explodeDN(entry.DN, true)[0];
            }
            return attr == null ? null : attr.StringValue;
        }

        private static int GetInt32(LdapEntry entry, string attribute)
        {
            string value = GetString(entry, attribute);
            return string.IsNullOrEmpty(value) ? 0 : int.Parse(value);
        }

        private static byte[] GetBytes(LdapEntry entry, string attribute)
        {
            LdapAttribute attr = GetAttribute(entry, attribute);
            return attr == null ? null : (byte[])(Array)attr.ByteValue;
        }

        private static StringCollection GetStrings(LdapEntry entry, string attribute)
        {
            StringCollection values = new StringCollection();
            LdapAttribute attr = GetAttribute(entry, attribute);
            if (attr != null)
                values.AddRange(attr.StringValueArray);
            return values;
        }
    }
}

namespace CloudAdminCommon.Config
{
    using CommonHelper.Directory;

    /// <summary>
    /// Opens a DirProvider for a domain. The directory server is the domain's DNS name on the
    /// LDAP port unless Server ("host" or "host:port") names another one.
    /// </summary>
    public static class GetDirProvider
    {
        public static string Server { get; set; }

        /// <summary>Anonymous bind (a domain that refuses it fails at the first search).</summary>
        public static DirProvider GetProvider(string domain)
        {
            return GetProvider(domain, null, null);
        }

        /// <summary>
        /// A username without "\", "@" or "=" binds as user@domain; a DN or DOMAIN\user binds as
        /// given.
        /// </summary>
        public static DirProvider GetProvider(string domain, string username, string password)
        {
            string host = string.IsNullOrEmpty(Server) ? domain : Server;
            int port = LdapConnection.DEFAULT_PORT;
            int colon = host.LastIndexOf(':');
            if (colon > 0)
            {
                port = int.Parse(host.Substring(colon + 1));
                host = host.Substring(0, colon);
            }

            LdapConnection connection = new LdapConnection();
            connection.Connect(host, port);
            if (!string.IsNullOrEmpty(username))
            {
                string bindName = username.IndexOfAny(new[] { '\\', '@', '=' }) >= 0 ? username : username + "@" + domain;
                connection.Bind(LdapConnection.Ldap_V3, bindName, password ?? string.Empty);
            }
            return new DirProvider(connection, string.IsNullOrEmpty(domain) ? string.Empty : "DC=" + domain.Replace(".", ",DC="));
        }
    }
}
