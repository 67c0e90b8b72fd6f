/*
 * Starts a local proxy. It makes sure a per-user data folder exists and fetches a certificate file
 * into it if none is there. It then reads command-line flags and a port, and starts one
 * SocketListener on each IPv4 address of the host. The folder has to exist before the first log
 * call, because log writes its file into that folder. Folder and certificate setup run before the
 * arguments are read, so even "-v" creates the folder and may download the certificate.
 */
using System;
using System.Windows.Forms;

using System.Net;
using System.IO;
using System.Net.Sockets;

namespace LanbeVik
{
    class Init
    {
        static bool debug = false;
        static short appbuild = 17243;
        static string apptitle = "Pririvia Windows Proxy Services";
        /// <summary>
        /// Both the log file and the certificate file are kept under this roaming application-data
        /// path.
        /// </summary>
        static string appPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\NORLAVEX\\RxConnect\\1.0.0.0";

        /// <summary>
        /// Returns the 32-bit Program Files path when the process is 64-bit (pointer size 8), or
        /// when it is 32-bit on 64-bit Windows (PROCESSOR_ARCHITEW6432 set). Otherwise it returns
        /// the plain ProgramFiles path.
        /// </summary>
        public static string programFiles()
        {
            if (IntPtr.Size == 8 || !String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")))
            {
                return Environment.GetEnvironmentVariable("ProgramFiles(x86)") + "\\Contoso Labs\\Pririvia Connect";
            }
            else return Environment.GetEnvironmentVariable("ProgramFiles") + "\\Contoso Labs\\Pririvia Connect";
        }

        [STAThread]
        static void Main(string[] args)
        {
            int port = 0;

            // A failure to create the folder shows a message box and exits with code 1, before
            // anything is logged.
            if (!Directory.Exists(appPath))
            {
                try
                {
                    Directory.CreateDirectory(appPath);
                }
                catch (Exception e)
                {
                    MessageBox.Show("Unable to create required directory: " + appPath + " " + e.Message);
                    Environment.Exit(1);
                }
            }

            log("LogFile: " + appPath + "\\lanbevik.log");
            log("Checking for SSL Cert at location: " + appPath + "\\rxconnect.crt");

            // The certificate is downloaded only when the file is missing, and an existing file is
            // never refreshed. A failed download exits with code 1.
            if (!File.Exists(appPath + "\\rxconnect.crt"))
            {
                log("SSL Cert not found, attempting to download.");
                try
                {
                    System.Net.WebClient wc = new System.Net.WebClient();
                    wc.DownloadFile("https://updates.contoso.example/RxConnect/rxconnect.crt", appPath + "\\rxconnect.crt");
                    log("Download of cert successful.");
                }
                catch (Exception e)
                {
                    log("Error downloading SSL Cert: " + e.Message);
                    Environment.Exit(1);
                }
            }
            else
            {
                log("SSL Cert found");
            }



            if (args.Length != 0)
            {
                // Arguments are read left to right. "-v" prints the title and build and exits with
                // 0, and "-debug" sets the flag passed to every listener. Anything else must parse
                // as an integer, and the last such value wins. For example, "-debug 7000" gives
                // port 7000 with debug on, while "abc" shows a message and exits with 1.
                for (int i = 0; i < args.Length; i++)
                {
                    if (args[i] == "-v")
                    {
                        Console.WriteLine(apptitle + " version " + appbuild);
                        Environment.Exit(0);
                        break;
                    }
                    else if (args[i] == "-debug")
                    {
                        debug = true;
                        continue;
                    }
                    else
                    {
                        try
                        {
                            port = Int32.Parse(args[i]);
                        }
                        catch
                        {
                            MessageBox.Show("Invalid port number: " + args[i]);
                            Environment.Exit(1);
                        }
                    }
                }
            }
            // A port of 0, whether omitted or passed explicitly, falls back to the default.
            if (port == 0)
            {
                port = 6568;
            }
            // Only IPv4 addresses of the local host name get a listener, all on the same port.
            IPHostEntry ipHostInfo = Dns.GetHostEntry(Dns.GetHostName());
            foreach (IPAddress ipAddress in ipHostInfo.AddressList)
            {
                if (ipAddress.AddressFamily == AddressFamily.InterNetwork)
                {
                    SocketListener sl = new SocketListener();
                    sl.Init(ipAddress, port, debug);
                }
            }
        }

        /// <summary>
        /// Creates the log file if it is missing, then appends a line stamped in the current
        /// culture's date format. The console gets the message without the timestamp.
        /// </summary>
        internal static void log(string message)
        {
            string fname = appPath + "\\lanbevik.log";
            string log_entry = DateTime.Now.ToString() + " : " + message + Environment.NewLine;
            if (!File.Exists(fname))
            {
                FileStream fs = File.Create(fname);
                fs.Close();
            }
            File.AppendAllText(fname, log_entry);
            Console.WriteLine(message);
        }
    }
}
