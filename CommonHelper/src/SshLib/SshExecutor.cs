using System;
using Renci.SshNet;

namespace prileno.SshLib
{
    /// <summary>
    /// Runs one command on a host over SSH version 2 (SSH.NET), logging on with user name and
    /// password. What the command writes to its output and error streams is handed to the output
    /// receiver given to the constructor. A host that cannot be reached or a refused logon throws.
    /// </summary>
    public class SshExecutor
    {
        private readonly Action<string> m_OutputReceiver;

        public SshExecutor(Action<string> outputReceiver)
        {
            m_OutputReceiver = outputReceiver;
        }

        /// <summary>True when the command ended with exit status 0.</summary>
        public bool ExecuteSSHv2(string host, string user, string password, string command, int port)
        {
            using (var client = new SshClient(host, port, user, password))
            {
                client.Connect();
                using (SshCommand sshCommand = client.RunCommand(command))
                {
                    if (m_OutputReceiver != null)
                    {
                        if (!string.IsNullOrEmpty(sshCommand.Result)) m_OutputReceiver(sshCommand.Result);
                        if (!string.IsNullOrEmpty(sshCommand.Error)) m_OutputReceiver(sshCommand.Error);
                    }
                    client.Disconnect();
                    return sshCommand.ExitStatus == 0;
                }
            }
        }
    }
}
