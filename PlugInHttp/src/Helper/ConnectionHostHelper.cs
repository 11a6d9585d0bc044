using System;
using CloudAdminCommon.DataObjects;

namespace PlugInHttp.Helper
{
    public static class ConnectionHostHelper
    {
        /// <summary>
        /// The host of the connection's address (Url, else Destination; an address without a scheme
        /// is taken as http), or null when it is no address. The browsers send the stored
        /// credentials only to this host.
        /// </summary>
        public static string GetHost(ConnectionParameter connParams)
        {
            string url = string.IsNullOrEmpty(connParams.ConnectionProperties.Url) ? connParams.ConnectionProperties.Destination : connParams.ConnectionProperties.Url;
            Uri uri;
            if (!Uri.TryCreate(url, UriKind.Absolute, out uri))
                Uri.TryCreate("http://" + url, UriKind.Absolute, out uri);
            return uri == null ? null : uri.Host;
        }
    }
}
