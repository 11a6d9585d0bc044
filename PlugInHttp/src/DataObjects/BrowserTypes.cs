namespace PlugInHttp.DataObjects
{
    /// <summary>
    /// Rendering engines offered to the operator; IE is the default value, zero.
    /// </summary>
    public enum BrowserTypes
    {
        IE,
        Firefox,
        Chromium,

        // The other names the callers use for the same three engines; stored under the first name.
        Default = IE,
        InternetExplorer = IE,
        Gecko = Firefox,
        GeckoFx = Firefox,
        Cef = Chromium
    }



}
