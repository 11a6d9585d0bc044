namespace CommonHelper.Helper
{
    /// <summary>Splits logon names of the forms DOMAIN\user and user@domain.</summary>
    public static class HelperUser
    {
        /// <summary>
        /// The domain of the name: for DOMAIN\user the NetBIOS name (removed false), for
        /// user@dns.domain the DNS name (removed true); empty for a name without a domain.
        /// </summary>
        public static string GetDomainWithoutUser(string logonName, out bool removed)
        {
            removed = false;
            int i = logonName.IndexOf('\\');
            if (i >= 0)
                return logonName.Substring(0, i);
            i = logonName.IndexOf('@');
            if (i < 0)
                return string.Empty;
            removed = true;
            return logonName.Substring(i + 1);
        }

        /// <summary>The user part of the name.</summary>
        public static string GetUserWithoutDomain(string logonName)
        {
            int i = logonName.IndexOf('\\');
            if (i >= 0)
                return logonName.Substring(i + 1);
            i = logonName.IndexOf('@');
            return i >= 0 ? logonName.Substring(0, i) : logonName;
        }
    }
}
