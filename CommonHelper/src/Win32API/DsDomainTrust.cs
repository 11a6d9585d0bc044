namespace CommonHelper.Win32API
{
    /// <summary>A domain the computer trusts; the local computer is listed as "NAME (local)".</summary>
    public class DsDomainTrust
    {
        public string DnsDomainName { get; set; }
        public string NetbiosDomainName { get; set; }

        public override string ToString()
        {
            return DnsDomainName;
        }
    }
}
