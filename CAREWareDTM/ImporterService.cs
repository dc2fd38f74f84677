/*
 * Runs a Windows service that repeatedly asks the shared file processor to handle files, pausing
 * three seconds between passes. OnStart starts a worker thread that runs DoServiceStart, and
 * OnStop sets a volatile flag that the loop checks once per pass. Error counts returned by each
 * pass add up, and the loop ends when they reach the limit. An exception is logged, may trigger an
 * email notice built from configured settings, and stops the service. Main runs the loop directly
 * when started interactively; otherwise it hands the service to the service control manager.
 */
using System;
using System.Net.Mail;
using System.ServiceProcess;
using System.Threading;
using CAREWare_Translator_Utility;

namespace CAREWare_DTM
{
	public class ImporterService : ServiceBase
	{
		private const string DEFAULT_PROVIDER_ID = "Allscripts_Export";

		private const int MAX_ERROR_COUNT = 10;

		private static Thread mThread;

		private bool mHasNewFile;

		/// <summary>
		/// Running total of the counts returned by ProcessFiles; nothing in this class resets it
		/// while the process lives.
		/// </summary>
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
			mThread = new Thread(this.DoServiceStart);
			mThread.IsBackground = false;
			mThread.Start();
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
				// Makes relative paths used later resolve against the program's own folder rather
				// than the directory the process started in.
				System.IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
				jHelperMethods.cultureString = ConfigManager.GetConfigValue("cultureSettingsString", "en-US");
				while (!this.mStopping)
				{
					// Checked before each pass: if passes return 4, 3 and 3, the total reaches 10
					// and the fourth iteration breaks before processing.
					if (this.mErrorCount >= MAX_ERROR_COUNT)
					{
						this.LogEvent("Stopping service: Maximum errors exceeded. ");
						break;
					}
					// Overflow in checked arithmetic throws OverflowException, which the catch
					// below handles like any other failure.
					this.mErrorCount = checked(this.mErrorCount + mainFileProcessor.instance.ProcessFiles());
					// A stop request is noticed only after this sleep ends and the next loop test
					// runs.
					Thread.Sleep(3000);
				}
			}
			catch (Exception ex)
			{
				this.LogEvent("Stopping service: " + ex.Message);
				this.SendEmailNotification("CAREWare_DTMService error", "The utility was stopped due to an error. See event log for error details.");
				this.Stop();
			}
		}

		public void LogEvent(string pMessage)
		{
			jEventLogger.LogEvent(pMessage);
		}

		public void SendEmailNotification(string emailSubject, string emailBody)
		{
			try
			{
				// Mail is sent only when the setting parses as true; a missing or unparsable value
				// counts as false.
				if (jHelperMethods.nzBool(ConfigManager.GetConfigValue("EmailEnableNotification", bool.FalseString), false))
				{
					jEmailSetup emailSetup = ConfigManager.GetEmailNotificationSetup();
					using (MailMessage message = new MailMessage())
					using (SmtpClient smtpClient = new SmtpClient())
					{
						message.Subject = emailSubject;
						message.Body = emailBody;
						message.From = new MailAddress(emailSetup.FromEmail);
						foreach (string toEmail in emailSetup.RecipientList)
						{
							message.To.Add(new MailAddress(toEmail));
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
			catch (Exception ex)
			{
				// Send failures are logged and swallowed, so the caller's catch block can still go
				// on to call Stop.
				this.LogEvent("Error sending email notification: " + ex.Message);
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

		[MTAThread()]
		[System.Diagnostics.DebuggerNonUserCode()]
		public static void Main()
		{
			if (Environment.UserInteractive)
			{
				// Runs on the calling thread with no service control manager, so OnStop never runs
				// and the loop ends only on the error limit or an exception.
				new ImporterService().DoServiceStart();
			}
			else
			{
				ServiceBase[] ServicesToRun = new ServiceBase[]
				{
					new ImporterService()
				};
				// Blocks until the service control manager has stopped the service.
				ServiceBase.Run(ServicesToRun);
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
