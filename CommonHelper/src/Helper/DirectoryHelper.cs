using System;
using System.Security.Principal;

namespace CommonHelper.Helper
{
    /// <summary>Account lookups in a Windows domain directory.</summary>
    public static class DirectoryHelper
    {
        /// <summary>
        /// The SID and groups of the account, read from the domain's directory with the given
        /// credentials. Plain stand-in: this computer has no Windows domain directory, so the
        /// lookup fails with NotSupportedException.
        /// </summary>
        public static byte[] GetSIDForUser(string domain, string username, string password, out IdentityReferenceCollection groups)
        {
            groups = null;
            throw new NotSupportedException("No Windows domain directory is available to look up " + domain + "\\" + username + ".");
        }
    }
}
