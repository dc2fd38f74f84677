using System;
using System.Diagnostics;
using System.Net.Sockets;
using System.Threading;

namespace CSTests
{
    /// <summary>
    /// Debian's aiosmtpd on 127.0.0.1 at a port, for as long as the test runs; it prints each mail
    /// it takes.
    /// </summary>
    public sealed class SmtpServer : IDisposable
    {
        private readonly Process process;

        public SmtpServer(int port)
        {
            process = Process.Start(new ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" + port) { UseShellExecute = false, RedirectStandardOutput = true });
            for (int i = 0; i < 100; i++)
            {
                try { using (new TcpClient("127.0.0.1", port)) break; }
                catch (SocketException) { Thread.Sleep(100); }
            }
        }

        /// <summary>Stops the server and returns what it printed of the mail it took.</summary>
        public string Received()
        {
            Dispose();
            return process.StandardOutput.ReadToEnd();
        }

        public void Dispose()
        {
            if (!process.HasExited) process.Kill();
            process.WaitForExit();
        }
    }
}
