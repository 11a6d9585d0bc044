/*
 * Data contracts of the login call. The request carries the database, user name and password, and
 * the response returns the result, a session id and a message.
 */
using System.Runtime.Serialization;

namespace PsrApi.Internals.InternalObjects
{
    [DataContract]
    internal class PsrLoginRequest
    {
        [DataMember]
        public string Database { get; set; }

        [DataMember]
        public string UserName { get; set; }

        [DataMember]
        public string Password { get; set; }
    }

    [DataContract]
    internal class PsrLoginResponse
    {
        [DataMember]
        public PsrAuthenticationResult Result { get; set; }

        [DataMember]
        public string SessionId { get; set; }

        [DataMember]
        public string Message { get; set; }
    }
}
