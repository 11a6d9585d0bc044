/*
 * Opens and closes the server session held on the shared PsrConnection. Login posts the database,
 * user name and password to "login", and only when the parsed result is Success does it store the
 * returned session id on the connection, so every later request from any manager carries it.
 * Logout posts to "logout" and then clears the id.
 */
using System.Net.Http;
using System.Security.Authentication;
using System.Threading.Tasks;
using PsrApi.Internals;
using PsrApi.Internals.InternalObjects;

namespace PsrApi.Managers
{
    public class AuthenticationManager
    {
        private readonly PsrConnection connection;

        internal AuthenticationManager(PsrConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Opens a session on the database; anything but success throws an AuthenticationException.
        /// </summary>
        public async Task Login(string database, string user, string pwd)
        {
            PsrLoginRequest request = new PsrLoginRequest { Database = database, UserName = user, Password = pwd };
            string json = await connection.Send(HttpMethod.Post, "login", request).ConfigureAwait(false);
            PsrLoginResponse response = PsrConnection.FromJson<PsrLoginResponse>(json);
            // HTTP failures have already thrown inside Send. Here, an HTTP answer that succeeded
            // but reports any result other than Success throws, and SessionId keeps its previous
            // value.
            if (response.Result != PsrAuthenticationResult.Success)
            {
                throw new AuthenticationException(response.Message);
            }
            connection.SessionId = response.SessionId;
        }

        public async Task Logout()
        {
            await connection.Send(HttpMethod.Post, "logout", null).ConfigureAwait(false);
            // The id is cleared only after the server has accepted the logout; if Send throws, the
            // old session id stays on the connection.
            connection.SessionId = null;
        }
    }
}
