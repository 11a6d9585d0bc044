using CloudAdminCommon.DataObjects;

namespace PlugInHttp.DataObjects
{
    /// <summary>
    /// Auth type constants
    /// </summary>
    public enum HttpAuthTypes
    {
        /// <summary>
        /// No Auth needed
        /// </summary>
        None = 0,

        /// <summary>
        /// Form based auth
        /// </summary>
        FormBased = 1,

        /// <summary>
        /// Basic auth
        /// </summary>
        Basic = 2
    }
}
