// Stand-in for GeckoFx's runtime services (Xpcom, prompt service, request channel, certificate overrides, script context); no XULRunner is loaded.
using System;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;

namespace Gecko
{
    public static class Xpcom
    {
        public static string ProfileDirectory { get; set; }
        public static string XulRunnerVersion => "0.0 (plain stand-in, no renderer)";

        /// <summary>
        /// Ignores binDirectory and loads nothing, unlike GeckoFx, which starts the XULRunner
        /// runtime found there; Shutdown likewise does nothing, and ProfileDirectory is only
        /// stored.
        /// </summary>
        public static void Initialize(string binDirectory)
        {
        }

        public static void Shutdown()
        {
        }
    }

    public interface nsISupports
    {
    }

    public interface nsIChannel
    {
    }

    public interface nsICancelable
    {
    }

    public interface nsIAuthPromptCallback
    {
    }

    public interface nsIAuthInformation
    {
        void SetUsernameAttribute(string username);
        void SetPasswordAttribute(string password);
        uint GetFlagsAttribute();
    }

    public interface nsIAuthPrompt2
    {
        bool PromptAuth(nsIChannel aChannel, uint level, nsIAuthInformation authInfo);
        nsICancelable AsyncPromptAuth(nsIChannel aChannel, nsIAuthPromptCallback aCallback, nsISupports aContext, uint level, nsIAuthInformation authInfo);
    }

    public static class nsString
    {
        public static void Set(Action<string> setter, string value)
        {
            setter(value);
        }
    }

    /// <summary>The prompts a page's login asks for; the stand-in shows none and cancels.</summary>
    public class PromptService
    {
        public bool PromptAuth(nsIChannel aChannel, uint level, nsIAuthInformation authInfo)
        {
            return false;
        }
    }

    public static class PromptFactory
    {
        /// <summary>Makes the prompt service the browsers ask when a server wants a login.</summary>
        public static Func<PromptService> PromptServiceCreator { get; set; }
    }

    /// <summary>The channel of a page request that wants a login.</summary>
    internal class RequestChannel : nsIChannel
    {
        public RequestChannel(Uri uri)
        {
            Uri = uri;
        }

        public Uri Uri { get; }
    }

    namespace Net
    {
        /// <summary>The managed view of a request's channel: the address it loads.</summary>
        public class Channel
        {
            private Channel(Uri uri)
            {
                Uri = uri;
            }

            public Uri Uri { get; }

            public static Channel Wrap(nsIChannel channel)
            {
                return new Channel(((RequestChannel)channel).Uri);
            }
        }
    }

    internal class AuthInformation : nsIAuthInformation
    {
        public const uint AuthHost = 1;
        public const uint PreviousFailed = 16;
        private readonly uint m_Flags;

        public AuthInformation(uint flags)
        {
            m_Flags = flags;
        }

        public string Username { get; private set; } = string.Empty;
        public string Password { get; private set; } = string.Empty;

        public void SetUsernameAttribute(string username)
        {
            Username = username ?? string.Empty;
        }

        public void SetPasswordAttribute(string password)
        {
            Password = password ?? string.Empty;
        }

        public uint GetFlagsAttribute()
        {
            return m_Flags;
        }
    }

    public enum CertOverride
    {
        Untrusted = 1
    }

    /// <summary>Server certificates the user chose to trust, by host and port.</summary>
    public class CertOverrideService
    {
        private static readonly CertOverrideService Service = new CertOverrideService();
        private readonly HashSet<string> m_Overrides = new HashSet<string>();

        public static CertOverrideService GetService()
        {
            return Service;
        }

        /// <summary>
        /// The flags and temporary arguments are ignored: every override is kept in memory until
        /// the process ends, unlike Gecko, which keeps a permanent override in the profile across
        /// runs.
        /// </summary>
        public void RememberValidityOverride(Uri url, X509Certificate2 certificate, CertOverride flags, bool temporary)
        {
            lock (m_Overrides)
                m_Overrides.Add(Key(url, certificate));
        }

        internal bool HasOverride(Uri url, X509Certificate2 certificate)
        {
            lock (m_Overrides)
                return m_Overrides.Contains(Key(url, certificate));
        }

        private static string Key(Uri url, X509Certificate2 certificate)
        {
            return url.Host + ":" + url.Port + ":" + certificate.Thumbprint;
        }
    }

    public class GeckoJavaScriptException : Exception
    {
        public GeckoJavaScriptException(string message) : base(message)
        {
        }
    }

    public struct JsVal
    {
        private readonly object m_Value;

        public JsVal(object value)
        {
            m_Value = value;
        }

        public bool IsString => m_Value is string;
        public bool IsInt => m_Value is int;
        public int I32 => m_Value is int i ? i : 0;

        public override string ToString()
        {
            return m_Value?.ToString() ?? string.Empty;
        }
    }

    /// <summary>A script context of a browser window; the stand-in runs no JavaScript.</summary>
    public class AutoJSContext : IDisposable
    {
        public AutoJSContext(object window)
        {
        }

        public JsVal EvaluateScript(string script)
        {
            // Every script fails with this exception, unlike GeckoFx, which evaluates it in the
            // window and returns its value.
            throw new GeckoJavaScriptException("The browser stand-in runs no JavaScript.");
        }

        public void Dispose()
        {
        }
    }
}
