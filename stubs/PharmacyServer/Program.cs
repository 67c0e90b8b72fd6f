// STAND-IN for the pharmacy server's side of a scan request, which can't be had here.
// Usage: pharmacyserver ADDRESS PORT VERSION DUPLEX BATCH FOLDER
// It connects to lanbevik, sends a request header with the version and the duplex and batch flags
// (true/false), writes each image it receives into FOLDER as page1.jpg, page2.jpg, ... and prints the
// final header's flags. The layout is RXCONN_HDR's.
using System;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using LanbeVik;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length != 6)
        {
            Console.Error.WriteLine("Usage: pharmacyserver ADDRESS PORT VERSION DUPLEX BATCH FOLDER");
            return 2;
        }
        var request = new RXCONN_HDR { version = int.Parse(args[2]), isduplex = bool.Parse(args[3]), isbatch = bool.Parse(args[4]) };
        Directory.CreateDirectory(args[5]);
        using (var client = new TcpClient(args[0], int.Parse(args[1])))
        using (var stream = client.GetStream())
        {
            stream.Write(request.ToBytes(), 0, RXCONN_HDR.Length);
            // From version 11 on, an answer with images starts with the 4 bytes "sack".
            byte[] start = RXCONN_HDR.ReadExactly(stream, 4);
            if (start != null && Encoding.ASCII.GetString(start) == "sack")
            {
                Console.WriteLine("sack");
                start = RXCONN_HDR.ReadExactly(stream, 4);
            }
            RXCONN_HDR header = start == null ? null : RXCONN_HDR.Read(new MemoryStream(
                start.Concat(RXCONN_HDR.ReadExactly(stream, RXCONN_HDR.Length - 4) ?? new byte[0]).ToArray()));
            for (int page = 1; header != null && header.size > 0; page++)
            {
                File.WriteAllBytes(Path.Combine(args[5], "page" + page + ".jpg"), RXCONN_HDR.ReadExactly(stream, header.size));
                Console.WriteLine("image " + page + ": " + header.size + " bytes");
                header = RXCONN_HDR.Read(stream);
            }
            if (header == null)
            {
                Console.WriteLine("connection closed without a final header");
                return 1;
            }
            Console.WriteLine("completed=" + header.completed + " aborttran=" + header.aborttran
                + " emptyadf=" + header.emptyadf + " noscanners=" + header.noscanners);
        }
        return 0;
    }
}
