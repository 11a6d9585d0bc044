namespace PlugInRDP.DataObjects
{
    /// <summary>
    /// Logon types for the RDP gateway
    /// </summary>
    public enum RDGatewayLogonTypes
    {
        /// <summary>
        /// Authentication with username/password
        /// </summary>
        UsernamePassword = 0,
        /// <summary>
        /// Authentication with smartcard
        /// </summary>
        SmartCard = 1,
        /// <summary>
        /// Authentication automatic
        /// </summary>
        Auto = 4
    }
}
