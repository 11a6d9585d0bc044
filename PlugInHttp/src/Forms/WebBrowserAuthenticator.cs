using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using PlugInHttp.Controls;
using IServiceProvider = PlugInHttp.Controls.IServiceProvider;

namespace PlugInHttp.Forms
{
    /// <summary>
    /// Answers the IE engine's login requests (basic or NTLM authentication) with the given user and
    /// password: it offers itself to the browser as its IAuthenticate service. Mono's WebBrowser has
    /// no native browser object, so there no request is answered.
    /// </summary>
    public class WebBrowserAuthenticator : IAuthenticate, IServiceProvider
    {
        private readonly string m_Username;
        private readonly string m_Password;
        private uint m_Cookie;

        public WebBrowserAuthenticator(WebBrowser browser, string username, string password)
        {
            m_Username = username;
            m_Password = password;

            // The native browser exists once the control has a handle.
            if (browser.IsHandleCreated)
                Proffer(browser);
            else
                browser.HandleCreated += (sender, e) => Proffer(browser);
        }

        private void Proffer(WebBrowser browser)
        {
            object nativeBrowser;
            try
            {
                nativeBrowser = browser.ActiveXInstance;
            }
            catch (NotSupportedException)
            {
                return;
            }
            if (!(nativeBrowser is IServiceProvider serviceProvider))
                return;

            // SID_SProfferService is the interface id of IProfferService.
            Guid profferService = typeof(IProfferService).GUID;
            serviceProvider.QueryService(ref profferService, ref profferService, out IntPtr proffer);
            Guid authenticate = typeof(IAuthenticate).GUID;
            ((IProfferService)Marshal.GetObjectForIUnknown(proffer)).ProfferService(ref authenticate, this, out m_Cookie);
            Marshal.Release(proffer);
        }

        public void Authenticate(out IntPtr phwnd, out string pszUsername, out string pszPassword)
        {
            phwnd = IntPtr.Zero;
            pszUsername = m_Username;
            pszPassword = m_Password;
        }

        public void QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject)
        {
            if (guidService != typeof(IAuthenticate).GUID || riid != typeof(IAuthenticate).GUID)
                throw new COMException(null, HRESULT.E_NOINTERFACE);
            ppvObject = Marshal.GetComInterfaceForObject(this, typeof(IAuthenticate));
        }
    }
}
