namespace PlugInRDP.DataObjects
{
    /// <summary>
    /// Usage method of the RD Gateway
    /// </summary>
    public enum RDGatewayProfileMethodTypes
    {
        /// <summary>
        /// Use default gateway settings from the registry or local policy
        /// </summary>
        Default = 0,
        /// <summary>
        /// Use the following RD Gateway settings
        /// </summary>
        Explicit = 1
    }
}
