using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace LanbeVik
{
    /// <summary>Listens on one address, on a thread of its own; each connection gets a SocketHandler.</summary>
    public class SocketListener
    {
        public void Init(IPAddress address, int port, bool debug)
        {
            TcpListener listener = new TcpListener(address, port);
            listener.Start();
            SocketHandler.log("Listening on " + address + ":" + port);
            new Thread(() =>
            {
                while (true)
                {
                    Socket socket = listener.AcceptSocket();
                    if (debug) SocketHandler.log("Connection from " + socket.RemoteEndPoint);
                    new SocketHandler(socket, debug).handle();
                }
            }).Start();
        }
    }
}
