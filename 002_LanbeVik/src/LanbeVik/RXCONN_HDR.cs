using System;
using System.IO;

namespace LanbeVik
{
    /// <summary>
    /// The header that the pharmacy server sends to ask for a scan, and that comes back before each image
    /// (size: the image's bytes, which follow it) and once more at the end (size 0, the final flags).
    /// Layout, 14 bytes: version (int32, little-endian), size (int32, little-endian), then one byte each,
    /// 0 or 1: isduplex, isbatch, completed, aborttran, emptyadf, noscanners.
    /// </summary>
    public class RXCONN_HDR
    {
        public const int Length = 14;

        public int version;
        public int size;
        public bool isduplex;
        public bool isbatch;
        public bool completed;
        public bool aborttran;
        public bool emptyadf;
        public bool noscanners;

        public byte[] ToBytes()
        {
            byte[] bytes = new byte[Length];
            BitConverter.GetBytes(version).CopyTo(bytes, 0);
            BitConverter.GetBytes(size).CopyTo(bytes, 4);
            bool[] flags = { isduplex, isbatch, completed, aborttran, emptyadf, noscanners };
            for (int i = 0; i < flags.Length; i++)
                bytes[8 + i] = (byte)(flags[i] ? 1 : 0);
            return bytes;
        }

        /// <summary>Reads one header, or returns null when the stream ends first.</summary>
        public static RXCONN_HDR Read(Stream stream)
        {
            byte[] bytes = ReadExactly(stream, Length);
            if (bytes == null) return null;
            return new RXCONN_HDR
            {
                version = BitConverter.ToInt32(bytes, 0),
                size = BitConverter.ToInt32(bytes, 4),
                isduplex = bytes[8] != 0,
                isbatch = bytes[9] != 0,
                completed = bytes[10] != 0,
                aborttran = bytes[11] != 0,
                emptyadf = bytes[12] != 0,
                noscanners = bytes[13] != 0
            };
        }

        /// <summary>Reads count bytes, or returns null when the stream ends first.</summary>
        public static byte[] ReadExactly(Stream stream, int count)
        {
            byte[] bytes = new byte[count];
            for (int read = 0, n; read < count; read += n)
            {
                n = stream.Read(bytes, read, count - read);
                if (n == 0) return null;
            }
            return bytes;
        }
    }
}
