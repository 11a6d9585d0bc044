using System;
using System.Security.Principal;
using CloudAdminAPI.User;

namespace CloudAdminCommon.User
{
    /// <summary>How a user logged on: with the Windows account or with the program's own user and password.</summary>
    public enum vCCAuthType
    {
        Windows = 0,
        LoginOwn = 1,
        UserUnknown = 2
    }

    /// <summary>Outcome of changing the login user.</summary>
    public enum ChangeLoginUserResult
    {
        Success = 0,
        AlreadyExists = 1,
        FailureUnknown = 2
    }

    /// <summary>The logged-on user of the program.</summary>
    public class vCCIdentity : IUserIdentity
    {
        /// <summary>The account the program runs as.</summary>
        public vCCIdentity(bool integrated)
            : this(vCCAuthType.Windows, true, Environment.UserName, Environment.UserDomainName, string.Empty)
        {
        }

        public vCCIdentity(vCCAuthType authType, bool isAuthenticated, string name, string domain, string password)
        {
            vCCAuthType = authType;
            IsAuthenticated = isAuthenticated;
            Name = name ?? string.Empty;
            Domain = domain ?? string.Empty;
        }

        public vCCAuthType vCCAuthType { get; private set; }
        public string Name { get; private set; }
        public string Domain { get; private set; }
        public bool IsAuthenticated { get; private set; }

        public string AuthenticationType
        {
            get { return vCCAuthType.ToString(); }
        }

        public string FullName
        {
            get { return string.IsNullOrEmpty(Domain) ? Name : Domain + "\\" + Name; }
        }
    }

    /// <summary>The logged-on user with the groups of the Windows account, when known.</summary>
    public class vCCPrincipal : IPrincipal
    {
        private readonly IdentityReferenceCollection m_Groups;

        public vCCPrincipal(vCCIdentity identity)
            : this(identity, string.Empty, null)
        {
        }

        public vCCPrincipal(vCCIdentity identity, string sid, IdentityReferenceCollection groups)
        {
            Identity = identity;
            m_Groups = groups;
        }

        public IIdentity Identity { get; private set; }

        public bool IsInRole(string role)
        {
            if (m_Groups == null)
                return false;
            foreach (IdentityReference group in m_Groups)
                if (string.Equals(group.Value, role, StringComparison.OrdinalIgnoreCase))
                    return true;
            return false;
        }
    }
}
