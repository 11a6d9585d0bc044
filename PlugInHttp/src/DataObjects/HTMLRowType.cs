using System;

namespace PlugInHttp.DataObjects
{
    /// <summary>
    /// Type of the html tag
    /// </summary>
    public enum HtmlRowType
    {
        /// <summary>
        /// Input tag
        /// </summary>
        Input = 0,

        /// <summary>
        /// Button tag
        /// </summary>
        Button = 1
    }
}
