using PsrApi.Internals;
using PsrApi.Managers;

namespace PsrApi
{
    /// <summary>
    /// Client of a Password Safe server, reached over HTTP+JSON at the given address.
    /// </summary>
    public class PsrApi
    {
        /// <param name="host">"host", "host:port" or an http URL of the server.</param>
        public PsrApi(string host)
        {
            PsrConnection connection = new PsrConnection(host);
            AuthenticationManager = new AuthenticationManager(connection);
            ContainerManager = new ContainerManager(connection);
        }

        public AuthenticationManager AuthenticationManager { get; }

        public ContainerManager ContainerManager { get; }
    }
}
