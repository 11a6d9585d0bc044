using System.Security.Principal;

namespace CloudAdminAPI.User
{
    /// <summary>The logged-on user as the plug-ins see it; the console's vCCIdentity implements it.</summary>
    public interface IUserIdentity : IIdentity
    {
        /// <summary>DOMAIN\name, or the name alone for a user without a domain.</summary>
        string FullName { get; }
        string Domain { get; }
    }

    /// <summary>The identity the login established.</summary>
    public static class vCCUser
    {
        private static IUserIdentity s_Identity;

        public static IUserIdentity GetUserIdentity()
        {
            return s_Identity;
        }

        public static void SetUserIdentity(IUserIdentity identity)
        {
            s_Identity = identity;
        }
    }
}
