using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CAREWare_Translator_Utility;
using Xunit;

namespace CSTests
{
    /// <summary>The import service's loop (ImporterService.DoServiceStart).</summary>
    public class ServiceTests
    {
        [Fact]
        public void ServiceProcessesEachPassAndMailsTheAlertWhenItStopsOnAnError()
        {
            using (var tf = new TestFolder())
            using (var smtp = new SmtpListener())
            {
                ConfigManager.SetConfigValue("EmailEnableNotification", "True");
                var setup = new jEmailSetup { ServerAddress = "127.0.0.1", FromEmail = "dtm@example.org" };
                setup.AddRecipient("admin@example.org");
                ConfigManager.SaveEmailNotificationSetup(setup);
                var spec = Path.Combine(ConfigManager.DataSourcesDirectory(), "Clinic", "Labs");
                Directory.CreateDirectory(spec);
                File.WriteAllText(Path.Combine(spec, "labs.csv"), "Ann,Lee\r\n");

                var service = new CAREWare_DTM.ImporterService();
                var loop = new Thread(service.DoServiceStart) { IsBackground = true };
                loop.Start();
                // A pass files the input (to the errors folder: this spec maps no client fields).
                var errors = Path.Combine(ConfigManager.CompletedErrorsDirectory(), "labs.csv");
                for (int i = 0; i < 100 && !File.Exists(errors); i++) Thread.Sleep(100);
                Assert.True(File.Exists(errors));

                // The data-sources folder can no longer be read: the loop logs, mails and stops.
                Directory.Delete(ConfigManager.DataSourcesDirectory(), true);
                File.WriteAllText(Path.Combine(tf.Root, "DataSources"), "");
                Assert.True(loop.Join(10000));
                Assert.Contains("Stopping service: ", tf.Log);
                Assert.Contains("Email notification sent", tf.Log);
                Assert.Contains("Subject: CAREWare_DTMService error", smtp.Received);
                Assert.Contains("RCPT TO:<admin@example.org>", smtp.Received);
            }
        }

        /// <summary>An SMTP server on 127.0.0.1:25 that takes one message and keeps what it was sent.</summary>
        private sealed class SmtpListener : IDisposable
        {
            private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 25);
            private readonly StringBuilder received = new StringBuilder();
            private readonly Thread thread;

            public SmtpListener()
            {
                listener.Start();
                thread = new Thread(Serve) { IsBackground = true };
                thread.Start();
            }

            public string Received { get { thread.Join(5000); lock (received) return received.ToString(); } }

            private void Serve()
            {
                using (var client = listener.AcceptTcpClient())
                using (var stream = client.GetStream())
                using (var reader = new StreamReader(stream))
                using (var writer = new StreamWriter(stream) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 localhost ready");
                    bool data = false;
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        lock (received) received.AppendLine(line);
                        if (data) { if (line == ".") { data = false; writer.WriteLine("250 queued"); } continue; }
                        var verb = line.Split(' ')[0].ToUpperInvariant();
                        if (verb == "DATA") { data = true; writer.WriteLine("354 go ahead"); }
                        else if (verb == "QUIT") { writer.WriteLine("221 bye"); break; }
                        else writer.WriteLine("250 ok");
                    }
                }
            }

            public void Dispose() => listener.Stop();
        }
    }
}
