using System;
using System.IO;
using System.Reflection;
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
            using (var smtp = new SmtpServer(25))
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
                var mail = smtp.Received();
                Assert.Contains("Subject: CAREWare_DTMService error", mail);
                Assert.Contains("To: admin@example.org", mail);
            }
        }

        /// <summary>Starts and stops the service as the service control manager does.</summary>
        private class Host : CAREWare_DTM.ImporterService
        {
            public void Begin() => OnStart(null);
            public void End() => OnStop();
        }

        [Fact]
        public void StoppingTheServiceEndsItsImportLoop()
        {
            using (var tf = new TestFolder())
            {
                var host = new Host();
                host.Begin();
                var loop = (Thread)typeof(CAREWare_DTM.ImporterService).GetField("mThread", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
                try
                {
                    // Once the loop has logged its start it waits between passes; the log takes one writer at a time.
                    for (int i = 0; i < 100 && !(Directory.Exists(jEventLogger.LogFileDirectory) && tf.Log.Contains("Service started.")); i++) Thread.Sleep(100);
                    host.End();
                    Assert.True(loop.Join(10000));
                    Assert.Contains("Service stopped.", tf.Log);
                }
                finally
                {
                    // A loop that goes on must not keep the test process alive.
                    if (loop.IsAlive) loop.IsBackground = true;
                }
            }
        }
    }
}
