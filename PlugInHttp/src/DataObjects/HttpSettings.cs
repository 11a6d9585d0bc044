/*
 * Holds the plug-in-wide HTTP settings: the standard browser plus two switches that default to on,
 * compared field by field in Equals.
 */
using System;
using CloudAdminCommon.DataObjects;

namespace PlugInHttp.DataObjects
{
    [Serializable]
    public class HttpSettings
    {
        public BrowserTypes StandardBrowser;
        public bool SupressJavaScriptMessages = true;
        public bool EnableHighDPIChromium = true;

        public override bool Equals(object obj)
        {
            if (!(obj is HttpSettings))
            {
                return false;
            }

            HttpSettings compare = (HttpSettings)obj;
            return StandardBrowser.Equals(compare.StandardBrowser) && SupressJavaScriptMessages.Equals(compare.SupressJavaScriptMessages) && EnableHighDPIChromium.Equals(compare.EnableHighDPIChromium);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public object Clone()
        {
            // All fields are value types, so this shallow copy is fully independent of the
            // original.
            return MemberwiseClone();
        }
    }
}
