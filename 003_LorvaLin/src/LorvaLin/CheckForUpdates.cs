/*
 * Runs a command-line updater that resolves a host, checks that a TCP port answers, then copies a
 * version file or an update archive from that host with an external scp executable. Main parses
 * five arguments into the shared static fields of config. checkForRequiredFilesAndServerConnection
 * then downloads any missing helper files and exits the process when the host is unreachable,
 * after which the chosen mode runs. In install mode the archive is copied, extracted into
 * config.appPath by an external extractor, and installRx30exe swaps the extracted executable into
 * the program folder, keeping a backup. Every step reports through log, which appends to a file
 * under config.appPath.
 */
using System;
using System.Diagnostics;
using System.Net.Sockets;
using System.IO;
using System.Reflection;

namespace LorvaLin
{
    class CheckForUpdates
    {

        static string apptitle = "Pririvia Connect Updater";
        /// <summary>
        /// Printed only by the -v switch.
        /// </summary>
        static Int16 appbuild = 16032;

        /// <summary>
        /// Returns true when a blocking TCP connect to host:port succeeds. Any exception, such as a
        /// refused or timed-out connection, yields false and is written only to the debug output.
        /// </summary>
        static bool IsPortOpen(System.Net.IPAddress host, int port)
        {
            using (var client = new TcpClient())
            try
            {           
                    
                    client.Connect(host, port);
                    System.Diagnostics.Debug.WriteLine("Port open");
                
                return true;
            }
            catch (System.Exception e)
            {
                System.Diagnostics.Debug.WriteLine("Port closed: " + e.Message);
                return false;
            }
            finally
            {
                // Only a connected client needs closing here; the enclosing using disposes the
                // client in every case.
                if (client.Connected)
                {
                    client.Close();
                }
            }
        }

        /// <summary>
        /// Wraps value in double quotes so a Windows command line parses it back as one argument.
        /// Backslashes are counted rather than copied: before a quote they are doubled and one more
        /// escapes the quote, before any other character they stay as they are, and a trailing run
        /// is doubled so it cannot escape the closing quote. For example a\"b becomes "a\\\"b" and
        /// C:\dir\ becomes "C:\dir\\". Null is treated as empty and yields "".
        /// </summary>
        static string quoteArgument(string value)
        {
            if (value == null)
            {
                value = "";
            }
            System.Text.StringBuilder sb = new System.Text.StringBuilder("\"");
            int backslashes = 0;
            foreach (char c in value)
            {
                if (c == '\\')
                {
                    backslashes++;
                    continue;
                }
                if (c == '"')
                    sb.Append('\\', backslashes * 2 + 1);
                else
                    sb.Append('\\', backslashes);
                backslashes = 0;
                sb.Append(c);
            }
            sb.Append('\\', backslashes * 2);
            sb.Append('"');
            return sb.ToString();
        }

        /// <summary>
        /// Makes sure the scp executable and the icon exist, fetching each missing one from
        /// config.webhost by its file name. It then resolves config.host and stores the first
        /// returned address in config.ip for the later scp calls. A failed download or a closed
        /// port ends the process with exit code 1, so a caller only continues with both files
        /// present and the port answering.
        /// </summary>
        static void checkForRequiredFilesAndServerConnection(ref config config)
        {
            string[] requirements = new string[] { config.pscp, config.icon };
            for (int i = 0; i < requirements.Length; i++)
            {
                if (!File.Exists(requirements[i]))
                {

                    System.Net.WebClient Client = new System.Net.WebClient();
                    // The remote name is taken from the local path, so a missing appPath\icon.ico
                    // is fetched as webhost + "/icon.ico".
                    string webURL = (config.webhost + "/" + System.IO.Path.GetFileName(requirements[i]));
                    try
                    {
                        Client.DownloadFile(webURL, requirements[i]);
                    }
                    catch (System.Exception e)
                    {
                        Console.WriteLine("Download failed with error: " + e.Message);
                        System.Diagnostics.Debug.WriteLine("Download failed with error: " + e.Message);

                        Console.WriteLine("Missing dependency: " + requirements[i]);
                        System.Diagnostics.Debug.WriteLine("Missing dependency: " + requirements[i]);
                        System.Environment.Exit(1);
                    }
                    Client.Dispose();

                }
            }



            System.Net.IPAddress[] addrList = System.Net.Dns.GetHostAddresses(config.host);
            // Only the first resolved address is probed and used.
            config.ip = addrList[0];
            if (!IsPortOpen(config.ip, config.port))
            {
                System.Diagnostics.Debug.WriteLine("Server unreachable/port is closed\n" + "IP: " + config.ip + " Port: " + config.port);
                System.Environment.Exit(1);
                
            }
        }

        /// <summary>
        /// Logs the rejected arguments with the third one, the password position, replaced by
        /// asterisks. It then prints the expected form and exits with code 1, so callers never
        /// resume after it.
        /// </summary>
        static void usage(string[] args)
        {
            string arg_s = "";
            for (int i = 0; i < args.Length; i++) {
                arg_s = arg_s + " " + (i == 2 ? "********" : args[i]);
            }
            log("Invalid number of arguments " + args.Length + " : " + arg_s);
            Console.WriteLine("Usage: " + AppDomain.CurrentDomain.FriendlyName + " ip username password [install, check, direct]");
            Environment.Exit(1);
        }

        /// <summary>
        /// Creates the log file on first use and appends one timestamped line per call; the same
        /// text also goes to the debug output. The folder config.appPath must already exist, since
        /// neither call here creates directories.
        /// </summary>
        static void log(string msg)
        {
            string logfile = config.appPath + @"\rxconnectupdater.log";
            if (!File.Exists(logfile))
            {
                FileStream sw = File.Create(logfile);
                sw.Close();
            }
            string datestamp = System.DateTime.Now.ToString("MM-dd-yy H:mm:ss tt");
            string log = datestamp + " : " + msg + Environment.NewLine;
            System.Diagnostics.Debug.WriteLine(log);
            File.AppendAllText(logfile, log);
        }

        /// <summary>
        /// Copies config.verfile from the remote subdirectory into config.appPath. The old local
        /// copy is removed first, so a file present after the run can only have come from this
        /// copy. The scp exit code is not checked; only its output is logged.
        /// </summary>
        static void getUpdatesFromRx30Server(ref config config)
        {
            // Delete the current verfile if it exsits.
            if (File.Exists(config.appPath + "\\" + config.verfile))
            {
                File.Delete(config.appPath + "\\" + config.verfile);
            }

            // Call putty
            Process proc = new System.Diagnostics.Process();
            proc.StartInfo.FileName = config.pscp;
            // Arguments take the form -pw password -l user host:remote-path local-path, each value
            // passed through quoteArgument so spaces or quotes stay inside one argument.
            proc.StartInfo.Arguments = "-pw " + quoteArgument(config.password) + " -l " + quoteArgument(config.username) + " " + quoteArgument(config.ip.ToString() + ":" + config.rx30subdirectory + "/" + config.verfile) + " " + quoteArgument(config.appPath + "\\" + config.verfile);
            proc.StartInfo.UseShellExecute = false;
            proc.StartInfo.RedirectStandardOutput = true;
            proc.StartInfo.RedirectStandardError = true;
            proc.Start();
            // Both redirected streams are read to the end before WaitForExit, so the call returns
            // only after the child has closed them.
            string pscp_out = proc.StandardOutput.ReadToEnd();
            string pscp_err = proc.StandardError.ReadToEnd();
            proc.WaitForExit();
            log("scp complete.");
            log("scp stdout : " + pscp_out);
            log("scp errout : " + pscp_err);
        }
        
        /// <summary>
        /// Clears any old archive, copies the version-named archive, extracts it into
        /// config.appPath, then hands the extracted executable to installRx30exe. Each failure is
        /// logged, shown in a message box and ends the method early.
        /// </summary>
        static void installUpdatesFromRx30Server(ref config config)
        {
            // Delete the current zipfile if it exsits.
            if (File.Exists(config.appPath + "\\" + config.zipfile))
            {
                // A file that cannot be deleted stops the install, since a stale archive could
                // otherwise be extracted in place of the new one.
                try
                {
                    File.Delete(config.appPath + "\\" + config.zipfile);
                }
                catch (System.Exception e)
                {
                    log("Error deleting existing zip file: " + e.Message);
                    System.Windows.Forms.MessageBox.Show("Failed to delete existing zip file: " + e.Message);
                    return;
                }
            }

            // Call putty
            Process proc = new System.Diagnostics.Process();
            proc.StartInfo.FileName = config.pscp;
            proc.StartInfo.Arguments = "-pw " + quoteArgument(config.password) + " -l " + quoteArgument(config.username) + " " + quoteArgument(config.ip.ToString() + ":" + config.rx30subdirectory + "/" + config.zipfile) + " " + quoteArgument(config.appPath + "\\" + config.zipfile);
            proc.StartInfo.UseShellExecute = false;
            proc.StartInfo.RedirectStandardOutput = true;
            proc.StartInfo.RedirectStandardError = true;
            proc.Start();
            string pscp_out = proc.StandardOutput.ReadToEnd();
            string pscp_err = proc.StandardError.ReadToEnd();
            proc.WaitForExit();
            log("scp complete.");
            log("scp stdout : " + pscp_out);
            log("scp errout : " + pscp_err);

            // The copy is judged only by whether the archive now exists locally, which is why the
            // old one was deleted first.
            if (!File.Exists(config.appPath + "\\" + config.zipfile))
            {
                System.Windows.Forms.MessageBox.Show("Failed to copy zip file from remote server. Error: " + pscp_err);
                log("Error scp'ing file from remote server : " + pscp_err);
                return;
            }

            if (!File.Exists(config.zipexe))
            {
                System.Windows.Forms.MessageBox.Show("Missing dependency 7z");
                return;
            }
            Process unzip = new System.Diagnostics.Process();
            unzip.StartInfo.FileName = config.zipexe;
            // x extracts, -y answers yes to overwrite prompts and -o names the output folder, so
            // the extracted executable lands in config.appPath, where installRx30exe looks for it.
            unzip.StartInfo.Arguments = "x -y -o" + quoteArgument(config.appPath) + " " + quoteArgument(config.appPath + "\\" + config.zipfile);
            unzip.StartInfo.CreateNoWindow = true;
            unzip.StartInfo.UseShellExecute = false;
            unzip.StartInfo.RedirectStandardError = true;
            unzip.StartInfo.RedirectStandardOutput = true;
            unzip.Start();
            pscp_out = unzip.StandardOutput.ReadToEnd();
            pscp_err = unzip.StandardError.ReadToEnd();
            unzip.WaitForExit();
            log("unzip complete.");
            log("unzip stdout : " + pscp_out);
            log("unzip errout : " + pscp_err);
            // Any exception from the swap, including a rethrow after the backup is restored, is
            // reported here instead of ending the process.
            try
            {
                installRx30exe(config.programFiles() + "\\RxConnect.exe");
            }
            catch (System.Exception e)
            {
                log("Error installing RxConnect.exe Error:" + e.Message);
                System.Windows.Forms.MessageBox.Show("Error installing new RxConnect.exe Error: " + e.Message);
                return;
            }
            
            log("Update Complete!");
        }

        /// <summary>
        /// Moves the installed executable to a backup in config.appPath, replacing any earlier
        /// backup, then moves the extracted executable to exePath. If that second move fails, the
        /// backup is moved back and the exception rethrown. A failure of the first move propagates
        /// with nothing to restore.
        /// </summary>
        static void installRx30exe(String exePath)
        {
            if (File.Exists(config.appPath + "\\RxConnect.backup.exe"))
            {
                log("Deleting existing backup exe");
                File.Delete(config.appPath + "\\RxConnect.backup.exe");
            }

            log("Backing up existing executable");
            // File.Move does not overwrite, so any old backup has to be gone before this line.
            File.Move(config.programFiles() + "\\RxConnect.exe", config.appPath + "\\RxConnect.backup.exe");

            log("Moving unzipped binary into place.");
            try
            {
                File.Move(config.appPath + @"\RxConnect.exe", exePath);
            }
            catch
            {
                log("Restoring the backed up executable");
                File.Move(config.appPath + "\\RxConnect.backup.exe", config.programFiles() + "\\RxConnect.exe");
                throw;
            }
            log(config.appPath + "\\RxConnect.exe moved to " + config.programFiles());
            
        }
        
        /// <summary>
        /// Accepts either the single argument -v, which prints the version and exits with code 0,
        /// or exactly five arguments: host, username, password, version and mode. Any other count,
        /// or an unknown mode, goes to usage, which exits.
        /// </summary>
        static void Main(string[] args)
        {
                config config = new config();
                int argc = args.Length;

                if (argc == 1)
                {
                    if (args[0] == "-v")
                        {
                            Console.WriteLine(apptitle + " version " + appbuild);
                            Environment.Exit(0);
                        }
                }
                if (argc != 5)
                {
                    usage(args);
                }
                
                config.host = args[0];
                config.username = args[1];
                config.password = args[2];
                config.version = args[3];
                // The archive name is built from the version argument, for example version 2.1
                // gives rxconnect2.1.zip.
                config.zipfile = @"rxconnect" + config.version + ".zip";
                
                // Matching ignores case, so INSTALL and Install both select install mode.
                switch (args[4].ToLower())
                {
                    case @"install":
                        config.mode = config.RUN_TYPE.INSTALL;
                        break;
                    case @"direct":
                        config.mode = config.RUN_TYPE.DIRECT;
                        break;
                    case @"check":
                        config.mode = config.RUN_TYPE.CHECK;
                        break;
                    default:
                        usage(args);
                        break;
                }
                

            log("/***** Starting updater program *****/");
            // Runs before any mode, so every mode starts with the helper files present and
            // config.ip set; otherwise the process exits here.
            checkForRequiredFilesAndServerConnection(ref config);
            switch (config.mode)
            {
                case config.RUN_TYPE.CHECK:
                    {
                        log("Running in CHECK mode, getting verfile from pririvia server");
                        getUpdatesFromRx30Server(ref config);
                        break;
                    }
                        
                case config.RUN_TYPE.INSTALL:
                    {
                         log("Running in INSTALL mode, installing new rxconnect");
                         installUpdatesFromRx30Server(ref config);
                         break;
                    }
                // Direct mode only logs; nothing is fetched.
                case config.RUN_TYPE.DIRECT:
                    {
                        log("Running in DIRECT mode, getting verfile from webserver");
                        break;
		    }

            }
            log("/***** Ending updater program *****/");
        }
    }

    /// <summary>
    /// Holds the updater's settings. Every field except mode is static, so the values are shared
    /// across the process whichever instance is passed by ref.
    /// </summary>
    class config
    {
        public enum RUN_TYPE
        {
            INSTALL,
            CHECK,
            DIRECT
        }
        public RUN_TYPE mode;
        public static string webhost = "https://updates.vendor.example/RxConnect/SubProcesses";
        public static string verfile = "rxconnect.ver";
        /// <summary>
        /// Static fields initialise in textual order, so appPath is set before icon and logfile,
        /// which are built from it.
        /// </summary>
        public static string appPath = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\\NORLAVEX\\RxConnect\\1.0.0.0";
        public static string zipexe = programFiles() + "\\7z.exe";
        public static string rx30subdirectory = "rxconnect";
        public static string version;
        public static string zipfile;
        public static string pscp = programFiles() + "\\pscp.exe" ;
        public static string icon = appPath + "\\icon.ico";
        public static string logfile = appPath + "\\rxconnect.updater.log";
        public static int port = 22;
        public static System.Net.IPAddress ip;
        public static string host;
        public static string username;
        public static string password;

        /// <summary>
        /// Uses the 32-bit program files directory when the process is 64-bit (8-byte pointers) or
        /// is 32-bit on 64-bit Windows (PROCESSOR_ARCHITEW6432 set), and ProgramFiles otherwise.
        /// </summary>
        public static string programFiles()
        {
        if (8 == IntPtr.Size || !String.IsNullOrEmpty(System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")))
                return System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") + "\\Vendor Software\\Pririvia Connect";
            else
                return Environment.GetEnvironmentVariable("ProgramFiles") + "\\Vendor Software\\Pririvia Connect";
        } 
        }
}
