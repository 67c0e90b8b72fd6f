using System;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;

namespace LanbeVik
{
    /// <summary>
    /// The service's side of one exchange: it reads the request header, scans through a ScanForm on an
    /// STA thread of its own, and answers: "sack" (from version 11 on), each image as a header with its
    /// size followed by the image's bytes, then the final header with size 0, and the connection ends.
    /// </summary>
    public class SocketHandler
    {
        static readonly object logLock = new object();
        readonly Socket socket;
        readonly NetworkStream stream;
        readonly bool debug;

        public SocketHandler(Socket socket, bool debug)
        {
            this.socket = socket;
            this.stream = new NetworkStream(socket, true);
            this.debug = debug;
        }

        public void handle()
        {
            RXCONN_HDR header = RXCONN_HDR.Read(stream);
            if (header == null)
            {
                log("Connection closed before a request header");
                stream.Close();
                return;
            }
            if (debug) log("Request: version " + header.version + " duplex " + header.isduplex + " batch " + header.isbatch);
            ScannerConfig config = SessionListForm.readScannerConfigFile();
            Thread scanThread = new Thread(() => Application.Run(new ScanForm(config, this, header)));
            scanThread.SetApartmentState(ApartmentState.STA);
            scanThread.IsBackground = true;
            scanThread.Start();
        }

        public void streamWrite(byte[] bytes)
        {
            stream.Write(bytes, 0, bytes.Length);
        }

        public void sendImage(string file, RXCONN_HDR header)
        {
            byte[] image = File.ReadAllBytes(file);
            header.size = image.Length;
            streamWrite(header.ToBytes());
            streamWrite(image);
        }

        public void scanCompleted(RXCONN_HDR header)
        {
            if (!socket.Connected) return;
            try
            {
                header.size = 0;
                streamWrite(header.ToBytes());
            }
            catch (IOException e)
            {
                log("Error sending final header: " + e.Message);
            }
            finally
            {
                stream.Close();
            }
        }

        public void writeConfigFile(ScannerConfig config)
        {
            SessionListForm.writeScannerConfigFile(config);
        }

        public static void log(string message)
        {
            lock (logLock)
            {
                Init.log(message);
            }
        }
    }
}
