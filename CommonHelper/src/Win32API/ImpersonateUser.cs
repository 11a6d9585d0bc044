using System;

namespace CommonHelper.Win32API
{
    /// <summary>
    /// Runs code as another Windows account (LogonUser). Plain stand-in: this platform has no
    /// Windows logon, so Impersonate fails with NotSupportedException and the caller reports it.
    /// </summary>
    public class ImpersonateUser
    {
        private readonly string m_Username;

        public ImpersonateUser(string username, string password)
        {
            m_Username = username;
        }

        public void Impersonate()
        {
            throw new NotSupportedException("Windows logon for " + m_Username + " is not available on this platform.");
        }

        public void Undo()
        {
        }
    }
}
