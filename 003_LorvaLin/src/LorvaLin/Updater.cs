/*
 * Checks a web server for a newer build, then downloads, extracts and restarts it. init parses the
 * arguments and requires admin rights, then getAndInstallUpdateFromWeb fetches the version file
 * and, if the user agrees, runs a LoadingForm that is given the download URL, the local zip path
 * and this updater. zipProcess then kills running processes, extracts the zip into the install
 * folder with 7z, closes loadingForm and starts rxconnect.exe. Config is created in init and
 * shared by every step after it.
 */
using System;
using System.IO;
using System.Net;
using System.Windows.Forms;
using System.Diagnostics;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Security.Principal;

namespace LorvaLin
{

    public class Updater
	{
		private Config config;
		public LoadingForm loadingForm;
		private static String apptitle = "Pririvia Connect Updater";
		private static Int16 appbuild = 16286;




		private delegate void HideOrCloseFormSafelyCallBack(bool isHide, Form form);

		/// <summary>
		/// Returns true only if a TCP connect succeeds; any exception counts as closed.
		/// </summary>
		static bool IsPortOpen(System.Net.IPAddress host, int port)
		{
			using (TcpClient tcpClient = new TcpClient())
			{
				try
				{
					tcpClient.Connect(host, port);
					System.Diagnostics.Debug.WriteLine("Port open");
					return true;
				}
				catch (Exception ex) { System.Diagnostics.Debug.WriteLine("Port closed: " + ex.Message); return false; }
				finally { if (tcpClient.Connected) tcpClient.Close(); }
			}
		}


		/// <summary>
		/// The sender is cast to LoadingForm. For example, 512 of 2048 bytes received gives 25,
		/// which is passed to SetValue.
		/// </summary>
		private void client_ProgressChanged(object sender, DownloadProgressChangedEventArgs e)
		{
			LoadingForm frm = (LoadingForm)sender;
			double bytesIn = e.BytesReceived;
			double totalBytes = e.TotalBytesToReceive;
			double percentage = bytesIn / totalBytes * 100;
			frm.SetValue((int)percentage);
		}

		/// <summary>
		/// Logs the joined arguments, prints usage and ends the process with exit code 1.
		/// </summary>
		private void usage(string[] args)
		{
			String opts = "";
			foreach (String a in args)
			{
				opts += " " + a;
			}
			log("Invalid number of arguments " + args.Length + " : " + opts);
			Console.WriteLine("Usage: " + AppDomain.CurrentDomain.FriendlyName + " current_version");
			Environment.Exit(1);
		}


		/// <summary>
		/// Creates the log file if it is missing, then appends one timestamped line per call, such
		/// as "03-04-21 14:05:09 PM : msg".
		/// </summary>
		private void log(String msg)
		{
			String file = Config.appPath + "\\rxconnectupdater.log";

			if (!File.Exists(file))
			{
				FileStream f = File.Create(file);
				f.Close();
			}

			String time = DateTime.Now.ToString("MM-dd-yy H:mm:ss tt");
			String output = time + " : " + msg + System.Environment.NewLine;
			Debug.WriteLine(output);
			File.AppendAllText(file, output);
		}


		/// <summary>
		/// When beta is true, the update is offered whatever the installed build, and files come
		/// from the /beta path.
		/// </summary>
		private void getAndInstallUpdateFromWeb(bool beta)
		{
			WebClient client = new WebClient();
			String url = "https://" + config.webserver + "/RxConnect" + (beta?"/beta":"");
			try
			{
				client.DownloadFile(url + "/" + config.verfile,Config.appPath + "\\rxconnect.ver");
			}
			catch (Exception e)
			{
				System.Windows.Forms.MessageBox.Show("Error downloading version file: " + e.Message);
				Environment.Exit(1);
			}
			client.Dispose();
			// Any newline characters are trimmed before parsing. A file holding "16300\n" gives
			// newVersion 16300 and zipfile "rxconnect16300.zip"; text that is not a number throws
			// here.
			config.newVersion = Int32.Parse(System.IO.File.ReadAllText(Config.appPath + "\\rxconnect.ver").Trim('\n'));
			config.zipfile = ("rxconnect" + config.newVersion + ".zip");
			if (config.newVersion > config.currentVersion || beta)
			{
				DialogResult dialog = MessageBox.Show("New "+(beta?"BETA":"")+" version of RxConnect available, Build: " + config.newVersion + ". Would you like to download and install? (Admin rights required)", "Install latest "+(beta ? "BETA" : "")+" version?", MessageBoxButtons.YesNo);
				if (dialog == DialogResult.Yes)
				{
					Console.WriteLine("Downloading file {0} from {1} : {2}", config.zipfile,config.webserver,beta);
					try
					{
						// Removes a zip left from an earlier run before the download.
						if (File.Exists(Config.appPath + "/" + config.zipfile))
						{
							File.Delete(Config.appPath + "/" + config.zipfile);
						}
						Application.EnableVisualStyles();
						// Run blocks until the form closes; zipProcess closes loadingForm after a
						// successful unzip.
						Application.Run(new LoadingForm(100, "Downloading Updates", url + "/" + config.zipfile, Config.appPath + "\\" + config.zipfile,this));
						Console.WriteLine("Downloaded file {0} from {1}", config.zipfile, config.webserver);
						
					}
					catch (Exception e)
					{
						Console.WriteLine("Failed to download file {0} from {1}", config.zipfile, config.webserver);
						log(e.Message);
						MessageBox.Show(e.Message);
					}
					finally
					{
						// Runs whether the download succeeded or failed, so no zip is left behind
						// when this path completes.
						File.Delete(Config.appPath + "/" + config.zipfile);
					}


				}
			}
			else
			{
				MessageBox.Show("RxConnect is up to date!");
			}

		}

		/// <summary>
		/// Each check that fails shows a message and returns without changing the installed files.
		/// </summary>
		public void zipProcess()
		{
			//now unzip file and replace
			if (!File.Exists(Config.appPath + "/" + config.zipfile))
			{
				MessageBox.Show("Failed to copy zip file from remote server.");
				log("Error Downloading file from remote server");
			}
			else if (!File.Exists(config.zipexe))
			{
				MessageBox.Show("Missing dependency 7z");
			}
			else
			{
				Process p = new Process();
				p.StartInfo.FileName = "taskkill";
				p.StartInfo.CreateNoWindow = true;
				p.StartInfo.UseShellExecute = false;
				// One Process is reused: each taskkill /F /IM call finishes before the next name's
				// arguments are set.
				String[] procs = { "lanbevik.exe", "rxconnect.exe", "plink.exe", "VcXsrv.exe", "Xming.exe" };
				foreach (String proc in procs)
				{
					p.StartInfo.Arguments = "/F /IM " + proc;
					p.Start();
					p.WaitForExit();
				}
				Process unzip = new Process();
				unzip.StartInfo.FileName = config.zipexe;
				// "x" extracts with full paths, -y answers yes to overwrite prompts, and -o takes
				// the output folder with no space, such as -o"C:\...\Pririvia Connect".
				unzip.StartInfo.Arguments = "x -y -o\"" + Config.programFiles() + "\" \"" + Config.appPath + "\\" + config.zipfile + "\"";
				unzip.StartInfo.CreateNoWindow = false;
				unzip.StartInfo.UseShellExecute = false;
				unzip.StartInfo.RedirectStandardError = true;
				unzip.StartInfo.RedirectStandardOutput = true;
				unzip.Start();
				// Both streams are read to the end so their text can be logged after the process
				// exits.
				string output = unzip.StandardOutput.ReadToEnd();
				string err = unzip.StandardError.ReadToEnd();
				unzip.WaitForExit();
				log("unzip complete.");
				log("unzip stdout : " + output);
				log("unzip errout : " + err);
				// A nonzero exit code stops here, leaving the loading form open and the
				// application not restarted.
				if (unzip.ExitCode != 0)
				{
					MessageBox.Show("Failed to unzip the update: " + err);
					log("Error unzipping the update, exit code " + unzip.ExitCode);
					return;
				}
				log("Update Complete!");
				// After the form closes, the new rxconnect.exe is started from the install folder
				// and the updater exits with code 0.
				HideOrCloseFormSafely(false, loadingForm);


					Process rxConnect = new Process();
					rxConnect.StartInfo.FileName = Config.programFiles() + "\\rxconnect.exe";
					rxConnect.Start();
					Environment.Exit(0);
			}
			
		}

		/// <summary>
		/// Called off the UI thread, this re-invokes itself on the form's thread through Invoke;
		/// then true hides the form and false closes it.
		/// </summary>
		private void HideOrCloseFormSafely(bool isHide, Form form)
		{
			if (form.InvokeRequired)
			{
				HideOrCloseFormSafelyCallBack me = new HideOrCloseFormSafelyCallBack(HideOrCloseFormSafely);
				form.Invoke(me, new object[] { isHide, form });
			}
			else
			{
				
				if (isHide)
				{
					form.Hide();
				}
				else
				{
					form.Close();
				}
			}
			
		}

		/// <summary>
		/// Any exception yields false; the identity is disposed in every case.
		/// </summary>
		private bool IsUserAdministrator()
		{
			//bool value to hold our return value
			bool isAdmin;
			WindowsIdentity user = null;
			try
			{
				//get the currently logged in user
				user = WindowsIdentity.GetCurrent();
				WindowsPrincipal principal = new WindowsPrincipal(user);
				isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator);
			}
			catch (UnauthorizedAccessException ex)
			{
				isAdmin = false;
			}
			catch (Exception ex)
			{
				isAdmin = false;
			}
			finally
			{
				if (user != null)
					user.Dispose();
			}
			return isAdmin;
		}

		public void init(string[] args)
		{
			config = new Config();
			int argCount = args.Length;
			bool getBeta = false;
			if (argCount == 0)
			{
				System.Windows.Forms.MessageBox.Show("rxconnectupdater.exe [currentbuild]");
				Environment.Exit(1);
			}
			else
			{
				// "-v" prints the version and exits with 0 at once. "beta" sets the beta flag and
				// currentVersion to 0. Any other argument must parse as an integer, or usage exits
				// with 1. Later arguments overwrite earlier ones: "16200 beta" leaves
				// currentVersion at 0.
				for (int i=0;i<argCount;i++)
				{
					if (args[i]=="-v")
					{
						//version display for server
						Console.WriteLine(apptitle + " version " + appbuild);
						Environment.Exit(0);
					}
					else if (args[i] == "beta")
					{
						getBeta = true;
						config.currentVersion = 0;
					}
					else
					{
						if (!Int32.TryParse(args[i], out config.currentVersion)) usage(args);
					}
				}
			}

			// Checked after argument parsing, so "-v" works without admin rights.
			if (!IsUserAdministrator()) { log("You must be admin to run this program");  System.Windows.Forms.MessageBox.Show("You must be admin to run this program"); Environment.Exit(1); }

			log("/***** Starting updater program *****/");
			getAndInstallUpdateFromWeb(getBeta);
			log("/***** Ending updater program *****/");
		}
	}
}
