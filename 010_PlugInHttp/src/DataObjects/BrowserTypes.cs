namespace PlugInHttp.DataObjects
{
    /// <summary>
    /// Rendering engines offered to the operator; IE is the default value, zero.
    /// </summary>
    public enum BrowserTypes
    {
        IE,
        Firefox,
        Chromium
    }



}
