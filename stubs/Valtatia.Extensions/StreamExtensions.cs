// Stand-in for the maker's Valtatia.Extensions library (which can't be had): the binary helpers that
// DalreLia calls on Stream, BinaryReader and SqlDataReader. Wire form as BinaryWriter/BinaryReader,
// little-endian: Int32 4 bytes; String 7-bit length + UTF-8 (Nothing as ""); Guid ToByteArray;
// DateTime Int64 ticks; Decimal GetBits (16 bytes); Boolean 1 byte; Char UTF-8; Bytes raw.
using System;
using System.Data;
using System.IO;
using System.Text;

namespace Valtatia.Extensions
{
    public static class StreamExtensions
    {
        static BinaryWriter W(Stream s) => new BinaryWriter(s, Encoding.UTF8, true);
        static BinaryReader R(Stream s) => new BinaryReader(s, Encoding.UTF8, true);

        public static void WriteInteger(this Stream s, int value) => W(s).Write(value);
        public static void WriteString(this Stream s, string value) => W(s).Write(value ?? "");
        public static void WriteBoolean(this Stream s, bool value) => W(s).Write(value);
        public static void WriteChar(this Stream s, char value) => W(s).Write(value);
        public static void WriteDecimal(this Stream s, decimal value) => W(s).Write(value);
        public static void WriteDateTime(this Stream s, DateTime value) => W(s).Write(value.Ticks);
        public static void WriteGuid(this Stream s, Guid value) => s.WriteBytes(value.ToByteArray());
        public static void WriteBytes(this Stream s, byte[] value) => s.Write(value, 0, value.Length);

        public static int ReadInteger(this Stream s) => R(s).ReadInt32();
        public static string ReadString(this Stream s) => R(s).ReadString();
        public static DateTime ReadDateTime(this Stream s) => new DateTime(R(s).ReadInt64());
        public static Guid ReadGuid(this Stream s) => new Guid(s.ReadBytes(16));

        /// <summary>Reads exactly count bytes; EndOfStreamException if the stream ends first.</summary>
        public static byte[] ReadBytes(this Stream s, int count)
        {
            var buffer = new byte[count];
            for (int done = 0, n; done < count; done += n)
                if ((n = s.Read(buffer, done, count - done)) <= 0) throw new EndOfStreamException();
            return buffer;
        }

        public static Guid ReadGuid(this BinaryReader r) => new Guid(Exact(r.ReadBytes(16), 16));
        public static DateTime ReadDateTime(this BinaryReader r) => new DateTime(r.ReadInt64());

        /// <summary>The bytes of a binary column (SqlDataReader has only the 5-argument GetBytes).</summary>
        public static byte[] GetBytes(this IDataRecord r, int ordinal) => (byte[])r.GetValue(ordinal);

        static byte[] Exact(byte[] b, int n) => b.Length == n ? b : throw new EndOfStreamException();
    }
}
