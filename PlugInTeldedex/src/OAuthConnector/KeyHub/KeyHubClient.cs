using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Xml.Serialization;

namespace OAuthConnector.KeyHub
{
    /// <summary>Reads the KeyHub REST resources (XML) with the connector's access token; each method takes the full URL.</summary>
    public class KeyHubClient
    {
        private readonly OAuth2Connector m_Connector;

        public KeyHubClient(OAuth2Connector connector)
        {
            m_Connector = connector;
        }

        public Account GetMyAccountID(string url) { return Get<Account>(url); }
        public Vault GetMyVaults(string url) { return Get<Vault>(url); }
        public VaultRecord GetMyVaultPassword(string url) { return Get<VaultRecord>(url); }
        public RotatingPwd GetMyRotatingPwd(string url) { return Get<RotatingPwd>(url); }

        public List<Group> GetMyGroups(string url)
        {
            ItemsAndSegments items = Get<ItemsAndSegments>(url);
            return items == null ? null : items.Group;
        }

        /// <summary>
        /// AuditConfig's additionalObjects (a string there, a type in Group) is left out: one
        /// serializer cannot map both under the same element name.
        /// </summary>
        private T Get<T>(string url)
        {
            using (HttpClient client = new HttpClient())
            {
                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", m_Connector.AccessToken);
                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/xml"));
                HttpResponseMessage response = client.GetAsync(url).GetAwaiter().GetResult();
                response.EnsureSuccessStatusCode();
                XmlAttributeOverrides overrides = new XmlAttributeOverrides();
                overrides.Add(typeof(AuditConfig), "AdditionalObjects", new XmlAttributes { XmlIgnore = true });
                using (Stream stream = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult())
                    return (T)new XmlSerializer(typeof(T), overrides).Deserialize(stream);
            }
        }
    }

    /// <summary>The account's rotating (token) password.</summary>
    [XmlRoot(ElementName = "tokenPassword", Namespace = "http://keyhub.teldedex.nl/v0.1")]
    public class RotatingPwd : TokenPassword
    {
    }
}
