// Stands in for SQL Server, which can't be had here. It speaks just enough TDS on 127.0.0.1 for
// Mono's SqlClient: pre-login (no encryption), login, SQL batches and sp_executesql RPC calls. The
// SQL runs as given in an SQLite database through Mono.Data.Sqlite, parameters bound by name, and
// every answer is built from what SQLite returns.
// Usage: mono SqlServer.exe DATABASE PORT
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Mono.Data.Sqlite;

namespace Album_Fotos.SqlServer
{
    static class Program
    {
        static void Main(string[] args)
        {
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[1]));
            listener.Start();
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client, args[0]).Run()) { IsBackground = true }.Start();
            }
        }
    }

    class Session
    {
        const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        static readonly DateTime Base = new DateTime(1900, 1, 1);
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        readonly TcpClient client;
        readonly Stream stream;
        readonly SqliteConnection db;

        public Session(TcpClient client, string database)
        {
            this.client = client;
            stream = client.GetStream();
            db = new SqliteConnection("Data Source=" + database);
        }

        public void Run()
        {
            using (client)
            using (db)
            {
                db.Open();
                byte type;
                byte[] message;
                while ((message = Receive(out type)) != null)
                {
                    var r = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
                    var w = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
                    switch (type)
                    {
                        case 0x12: PreLogin(w); break;
                        case 0x10: Login(w); break;
                        case 0x01:
                            SkipHeaders(r);
                            Execute(w, new string(r.ReadChars((message.Length - (int)r.BaseStream.Position) / 2)), new List<SqliteParameter>(), false);
                            break;
                        case 0x03: Rpc(r, w); break;
                        case 0x06: WriteDone(w, Done, DoneAttention, 0, 0); break;
                        default: return;
                    }
                    Send(((MemoryStream)w.BaseStream).ToArray());
                }
            }
        }

        // A message is one or more packets: an 8-byte header (type, status, big-endian length),
        // the last with status bit 1.
        byte[] Receive(out byte type)
        {
            var message = new MemoryStream();
            var header = new byte[8];
            type = 0;
            do
            {
                if (!ReadFull(header)) return null;
                type = header[0];
                var body = new byte[(header[2] << 8 | header[3]) - 8];
                if (!ReadFull(body)) return null;
                message.Write(body, 0, body.Length);
            } while ((header[1] & 1) == 0);
            return message.ToArray();
        }

        bool ReadFull(byte[] buffer)
        {
            for (int read = 0, n; read < buffer.Length; read += n)
                if ((n = stream.Read(buffer, read, buffer.Length - read)) == 0) return false;
            return true;
        }

        void Send(byte[] message)
        {
            const int size = 4096 - 8;
            byte id = 1;
            for (int at = 0; at == 0 || at < message.Length; at += size)
            {
                int n = Math.Min(size, message.Length - at);
                stream.Write(new byte[] { 0x04, (byte)(at + n == message.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 }, 0, 8);
                stream.Write(message, at, n);
            }
        }

        static void PreLogin(BinaryWriter w)
        {
            // Options VERSION (6 bytes at 11) and ENCRYPTION (1 byte at 17: not supported).
            w.Write(new byte[] { 0x00, 0, 11, 0, 6, 0x01, 0, 17, 0, 1, 0xFF, 11, 0, 0, 0, 0, 0, 2 });
        }

        /// <summary>
        /// Any login is accepted: the login message is never read, so user, password and database
        /// are ignored, whereas SQL Server checks the credentials and can refuse the login with an
        /// error.
        /// </summary>
        static void Login(BinaryWriter w)
        {
            WriteToken(w, 0xE3, t => { t.Write((byte)7); t.Write((byte)Collation.Length); t.Write(Collation); t.Write((byte)0); });
            WriteToken(w, 0xAD, t =>
            {
                t.Write((byte)1);
                t.Write(new byte[] { 0x74, 0, 0, 4 });
                WriteBVarChar(t, "SQLite");
                t.Write(new byte[] { 11, 0, 0, 0 });
            });
            WriteDone(w, Done, 0, 0, 0);
        }

        static void SkipHeaders(BinaryReader r)
        {
            r.BaseStream.Position = r.ReadInt32();
        }

        // sp_executesql: the statement, the parameters' declaration, then the parameters.
        void Rpc(BinaryReader r, BinaryWriter w)
        {
            SkipHeaders(r);
            ushort nameLength = r.ReadUInt16();
            // The procedure name or id is read and dropped, so every RPC is run as sp_executesql;
            // SQL Server runs the procedure it names. The first value is the statement and the
            // second the declaration, which is skipped; the rest are bound by name.
            if (nameLength == 0xFFFF) r.ReadUInt16(); else r.ReadChars(nameLength);
            r.ReadUInt16();
            var values = new List<SqliteParameter>();
            while (r.BaseStream.Position < r.BaseStream.Length)
            {
                string name = new string(r.ReadChars(r.ReadByte()));
                r.ReadByte();
                values.Add(new SqliteParameter(name, ReadValue(r)));
            }
            Execute(w, (string)values[0].Value, values.GetRange(2, values.Count - 2), true);
        }

        static object ReadValue(BinaryReader r)
        {
            byte type = r.ReadByte();
            switch (type)
            {
                case 0x26: // INTN
                case 0x6F: // DATETIMN
                    r.ReadByte();
                    byte length = r.ReadByte();
                    if (length == 0) return DBNull.Value;
                    if (type == 0x6F) return Base.AddDays(r.ReadInt32()).AddMilliseconds(r.ReadUInt32() / 0.3);
                    return length == 8 ? r.ReadInt64() : length == 4 ? r.ReadInt32() : length == 2 ? r.ReadInt16() : (long)r.ReadByte();
                case 0xE7: // NVARCHAR
                case 0xA5: // VARBINARY
                    ushort max = r.ReadUInt16();
                    if (type == 0xE7) r.ReadBytes(Collation.Length);
                    byte[] bytes = max == 0xFFFF ? ReadPlp(r) : ReadBytes(r, r.ReadUInt16(), 0xFFFF);
                    return bytes == null ? DBNull.Value : type == 0xE7 ? Encoding.Unicode.GetString(bytes) : (object)bytes;
                case 0x22: // IMAGE
                    r.ReadInt32();
                    return (object)ReadBytes(r, r.ReadInt32(), -1) ?? DBNull.Value;
                default:
                    throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
            }
        }

        static byte[] ReadBytes(BinaryReader r, int length, int nullLength)
        {
            return length == nullLength ? null : r.ReadBytes(length);
        }

        // Partially length-prefixed: a total length (all ones for NULL), then chunks up to a zero one.
        static byte[] ReadPlp(BinaryReader r)
        {
            if (r.ReadUInt64() == ulong.MaxValue) return null;
            var bytes = new MemoryStream();
            for (int n; (n = r.ReadInt32()) > 0; ) bytes.Write(r.ReadBytes(n), 0, n);
            return bytes.ToArray();
        }

        void Execute(BinaryWriter w, string sql, List<SqliteParameter> parameters, bool rpc)
        {
            try
            {
                using (var command = new SqliteCommand(sql, db))
                {
                    command.Parameters.AddRange(parameters.ToArray());
                    using (var reader = command.ExecuteReader())
                    {
                        do
                        {
                            if (reader.FieldCount == 0) continue;
                            WriteResult(w, reader);
                        } while (reader.NextResult());
                        int count = reader.RecordsAffected;
                        WriteDone(w, rpc ? DoneProc : Done, count < 0 ? (ushort)0 : DoneCount, 0, Math.Max(count, 0));
                    }
                }
            }
            catch (Exception e)
            {
                WriteToken(w, 0xAA, t =>
                {
                    t.Write(50000);
                    t.Write((byte)1);
                    t.Write((byte)16);
                    t.Write((ushort)e.Message.Length);
                    t.Write(e.Message.ToCharArray());
                    WriteBVarChar(t, "");
                    WriteBVarChar(t, "");
                    t.Write(1);
                });
                WriteDone(w, rpc ? DoneProc : Done, DoneError, 0, 0);
            }
        }

        // Columns go out as bigint, datetime, varbinary(max) or nvarchar(max), by SQLite's type.
        static void WriteResult(BinaryWriter w, SqliteDataReader reader)
        {
            var types = new Type[reader.FieldCount];
            w.Write((byte)0x81);
            w.Write((ushort)types.Length);
            for (int i = 0; i < types.Length; i++)
            {
                types[i] = reader.GetFieldType(i);
                w.Write(0);
                w.Write((ushort)1);
                if (types[i] == typeof(long) || types[i] == typeof(int)) w.Write(new byte[] { 0x26, 8 });
                else if (types[i] == typeof(DateTime)) w.Write(new byte[] { 0x6F, 8 });
                else if (types[i] == typeof(byte[])) w.Write(new byte[] { 0xA5, 0xFF, 0xFF });
                else { w.Write(new byte[] { 0xE7, 0xFF, 0xFF }); w.Write(Collation); }
                WriteBVarChar(w, reader.GetName(i));
            }
            int rows = 0;
            for (; reader.Read(); rows++)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < types.Length; i++)
                {
                    object value = reader.GetValue(i);
                    bool isNull = value is DBNull;
                    if (types[i] == typeof(long) || types[i] == typeof(int))
                    {
                        w.Write((byte)(isNull ? 0 : 8));
                        if (!isNull) w.Write(Convert.ToInt64(value));
                    }
                    else if (types[i] == typeof(DateTime))
                    {
                        w.Write((byte)(isNull ? 0 : 8));
                        if (isNull) continue;
                        var time = (DateTime)value;
                        w.Write((time.Date - Base).Days);
                        w.Write((uint)Math.Round(time.TimeOfDay.TotalMilliseconds * 0.3));
                    }
                    else if (isNull) w.Write(ulong.MaxValue);
                    else
                    {
                        byte[] bytes = value as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(value));
                        w.Write((ulong)bytes.Length);
                        if (bytes.Length > 0) { w.Write(bytes.Length); w.Write(bytes); }
                        w.Write(0);
                    }
                }
            }
            WriteDone(w, DoneInProc, DoneMore | DoneCount, 0xC1, rows);
        }

        static void WriteDone(BinaryWriter w, byte token, ushort status, ushort command, long count)
        {
            w.Write(token);
            w.Write(status);
            w.Write(command);
            w.Write(count);
        }

        static void WriteToken(BinaryWriter w, byte token, Action<BinaryWriter> body)
        {
            var t = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            body(t);
            byte[] bytes = ((MemoryStream)t.BaseStream).ToArray();
            w.Write(token);
            w.Write((ushort)bytes.Length);
            w.Write(bytes);
        }

        static void WriteBVarChar(BinaryWriter w, string text)
        {
            w.Write((byte)text.Length);
            w.Write(text.ToCharArray());
        }
    }
}
