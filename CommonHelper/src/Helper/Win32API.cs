using System.Security.Principal;

namespace CommonHelper.Helper
{
    /// <summary>Conversions the Windows API offers.</summary>
    public static class Win32API
    {
        /// <summary>The S-1-... form of a binary SID.</summary>
        public static string ConvertByteToStringSid(byte[] sid)
        {
            return new SecurityIdentifier(sid, 0).Value;
        }
    }
}
