using Gecko;
using System;
using System.IO;
using System.Windows.Forms;

namespace PlugInHttp.Helper
{
    public static class GeckoFxHelper
    {
        private static bool m_GeckoInitialized = false;
        private static MyPromptService m_ThePromptService = new MyPromptService();

        public static bool GeckoInitialized
        {
            get
            {
                return m_GeckoInitialized;
            }
        }

        public static MyPromptService ThePromptService
        {
            get
            {
                return m_ThePromptService;
            }
        }

        public static string XulRunnerVersion
        {
            get
            {
                return Xpcom.XulRunnerVersion;
            }
        }

        /// <summary>
        /// Initializes Gecko at most once per process. The flag is set last, so if Initialize
        /// throws, a later call tries again.
        /// </summary>
        public static void Start()
        {
            if (!GeckoInitialized)
            {
                var appDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                var profilePath = Path.Combine(appDataPath, "programmname", "DefaultProfile");
                var profileDirectory = new DirectoryInfo(profilePath);
                if (profileDirectory.Exists == false)
                    Directory.CreateDirectory(profilePath);

                // Set before Initialize so the engine starts with this profile.
                Xpcom.ProfileDirectory = profilePath;

                Gecko.Xpcom.Initialize(Path.Combine(Application.StartupPath, "Firefox"));
                // All Gecko prompts go through the one shared service; its credentials go, in every
                // embedded browser, only to the host they were set for.
                Gecko.PromptFactory.PromptServiceCreator = () => ThePromptService;

                m_GeckoInitialized = true;
            }
        }

        /// <summary>
        /// Shutdown errors are swallowed. The flag is not reset, so Start will not initialize again
        /// after this.
        /// </summary>
        public static void EndGecko()
        {
            try
            {
                if (GeckoInitialized)
                {
                    Xpcom.Shutdown();
                }
            }
            catch (Exception)
            {

            }
        }
    }

    public class MyPromptService : PromptService, nsIAuthPrompt2
    {
        public string Host;
        public string User;
        public string Pass;

        public void SetUserAndPassword(string aHost, string aUser, string aPassword)
        {
            Host = aHost;
            User = aUser;
            Pass = aPassword;
        }

        /// <summary>
        /// Stored credentials are filled in only when the channel's host is the host they were set
        /// for; any other host gets the base prompt. At flags 16 or below it accepts them without
        /// prompting; otherwise the base prompt is shown.
        /// </summary>
        public new bool PromptAuth(nsIChannel aChannel, uint level, nsIAuthInformation authInfo)
        {
            if (!string.Equals(Gecko.Net.Channel.Wrap(aChannel).Uri.Host, Host, StringComparison.OrdinalIgnoreCase))
                return base.PromptAuth(aChannel, level, authInfo);
            nsString.Set(authInfo.SetUsernameAttribute, User);
            nsString.Set(authInfo.SetPasswordAttribute, Pass);
            return authInfo.GetFlagsAttribute() <= 16 || base.PromptAuth(aChannel, level, authInfo);
        }

        public nsICancelable AsyncPromptAuth(nsIChannel aChannel, nsIAuthPromptCallback aCallback, nsISupports aContext,
            uint level, nsIAuthInformation authInfo)
        {
            // Always throws, so asynchronous auth requests are not answered here.
            throw new System.Runtime.InteropServices.COMException();
        }
    }
}
