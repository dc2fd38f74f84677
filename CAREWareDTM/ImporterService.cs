namespace CAREWare_DTM
{
	[Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public class ImporterService : System.ServiceProcess.ServiceBase
	{
		private const string DEFAULT_PROVIDER_ID = "Allscripts_Export";

		private const int MAX_ERROR_COUNT = 10;

		private static System.Threading.Thread mThread;

		private bool mHasNewFile;

		private int mErrorCount;

		// Set by OnStop and cleared by OnStart; the import loop ends after its pass once it is set.
		private volatile bool mStopping;

		private System.ComponentModel.IContainer components;

		public ImporterService()
		{
			this.mHasNewFile = true;
			this.mErrorCount = 0;
			this.InitializeComponent();
		}

		protected override void OnStart(string[] args)
		{
			// A foreground thread (IsBackground false) runs the import loop so OnStart can return
			// to the service control manager at once; the thread alone keeps the process alive
			// until OnStop ends the loop.
			this.mStopping = false;
			CAREWare_DTM.ImporterService.mThread = new System.Threading.Thread(new System.Threading.ThreadStart(this.DoServiceStart));
			CAREWare_DTM.ImporterService.mThread.IsBackground = false;
			CAREWare_DTM.ImporterService.mThread.Start();
		}

		protected override void OnStop()
		{
			this.mStopping = true;
			this.LogEvent("Service stopped.");
		}

		public void DoServiceStart()
		{
			try
			{
				this.LogEvent("Service started.");
				// A service starts with the system directory as its current directory, so relative
				// paths used by the processor only resolve after switching to the executable's
				// folder.
				System.IO.Directory.SetCurrentDirectory(System.AppDomain.CurrentDomain.BaseDirectory);
				CAREWare_Translator_Utility.jHelperMethods.cultureString = CAREWare_Translator_Utility.ConfigManager.GetConfigValue("cultureSettingsString", "en-US");
				while (!this.mStopping)
				{
					// Checked before each pass, so at least one pass runs and the limit applies
					// after the pass that reaches it.
					if (this.mErrorCount >= MAX_ERROR_COUNT)
					{
						this.LogEvent("Stopping service: Maximum errors exceeded. ");
						break;
					}
					// ProcessFiles returns an error count that accumulates across passes and is
					// never reset, so the service stops once the running total reaches
					// MAX_ERROR_COUNT (10), e.g. passes returning 4, 3, 3. checked makes an
					// overflowing sum throw, which the catch below handles like any other fatal
					// error.
					this.mErrorCount = checked(this.mErrorCount + CAREWare_Translator_Utility.mainFileProcessor.instance.ProcessFiles());
					System.Threading.Thread.Sleep(3000);
				}
			}
			catch (System.Exception caughtException)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caughtException);
				System.Exception ex = caughtException;
				this.LogEvent("Stopping service: " + ex.Message);
				// Email failures are caught and logged inside SendEmailNotification, so Stop is
				// still reached.
				this.SendEmailNotification("CAREWare_DTMService error", "The utility was stopped due to an error. See event log for error details.");
				this.Stop();
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}

		public void LogEvent(string pMessage)
		{
			CAREWare_Translator_Utility.jEventLogger.LogEvent(pMessage);
		}

		public void SendEmailNotification(string emailSubject, string emailBody)
		{
			try
			{
				// Notification is off unless the config value parses as true; a missing key falls
				// back to "False".
				if (CAREWare_Translator_Utility.jHelperMethods.nzBool(CAREWare_Translator_Utility.ConfigManager.GetConfigValue("EmailEnableNotification", Microsoft.VisualBasic.CompilerServices.Conversions.ToString(false)), false))
				{
					CAREWare_Translator_Utility.jEmailSetup emailSetup = CAREWare_Translator_Utility.ConfigManager.GetEmailNotificationSetup();
					using (System.Net.Mail.MailMessage message = new System.Net.Mail.MailMessage())
					using (System.Net.Mail.SmtpClient smtpClient = new System.Net.Mail.SmtpClient())
					{
						message.Subject = emailSubject;
						message.Body = emailBody;
						message.From = new System.Net.Mail.MailAddress(emailSetup.FromEmail);
						System.Collections.IEnumerator enumerator = default(System.Collections.IEnumerator);
						try
						{
							enumerator = emailSetup.RecipientList.GetEnumerator();
							while (enumerator.MoveNext())
							{
								string toEmail = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(enumerator.Current);
								message.To.Add(new System.Net.Mail.MailAddress(toEmail));
							}
						}
						finally
						{
							if (enumerator is System.IDisposable)
							{
								(enumerator as System.IDisposable).Dispose();
							}
						}
						smtpClient.Host = emailSetup.ServerAddress;
						smtpClient.EnableSsl = emailSetup.RequiresSSL;
						// Credentials are sent only when authentication is configured: Mono's SmtpClient
						// has no default (Windows) credentials.
						if (emailSetup.RequiresAuthentication)
						{
							smtpClient.Credentials = new System.Net.NetworkCredential(emailSetup.UserName, emailSetup.Password);
						}
						smtpClient.Send(message);
						this.LogEvent("Email notification sent");
					}
				}
			}
			catch (System.Exception caughtException)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caughtException);
				System.Exception ex = caughtException;
				this.LogEvent("Error sending email notification: " + ex.Message);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}

		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && this.components != null)
				{
					this.components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		[System.MTAThread()]
		[System.Diagnostics.DebuggerNonUserCode()]
		public static void Main()
		{
			// When run from a console there is no service control manager, so the loop runs
			// directly on the calling thread and blocks Main until it exits.
			bool userInteractive = System.Environment.UserInteractive;
			if (userInteractive)
			{
				new CAREWare_DTM.ImporterService().DoServiceStart();
			}
			else
			{
				System.ServiceProcess.ServiceBase[] ServicesToRun = new System.ServiceProcess.ServiceBase[]
				{
					new CAREWare_DTM.ImporterService()
				};
				System.ServiceProcess.ServiceBase.Run(ServicesToRun);
			}
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			base.ServiceName = "CAREWare_DTMService";
		}
	}
}
