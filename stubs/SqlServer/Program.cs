// Stand-in for SQL Server: a small TDS listener on 127.0.0.1 (port 1433 unless given) that
// answers Mono's System.Data.SqlClient. It accepts any login without encryption, hands each
// SQL batch to an in-memory SQLite database (Mono.Data.Sqlite) built from the given .sql file,
// and sends back the columns and rows, or an ERROR token carrying SQLite's message.
// Usage: mono SqlServerStub.exe feeds.sql [port]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStub
{
    class Program
    {
        static SqliteConnection db;

        // Latin1_General_CI_AS
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        static void Main(string[] args)
        {
            int port = args.Length > 1 ? int.Parse(args[1]) : 1433;

            db = new SqliteConnection("Data Source=:memory:");
            db.Open();
            using (var cmd = db.CreateCommand())
            {
                cmd.CommandText = File.ReadAllText(args[0]);
                cmd.ExecuteNonQuery();
            }

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        static void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                try
                {
                    byte type;
                    byte[] message;
                    while (ReadMessage(stream, out type, out message))
                    {
                        switch (type)
                        {
                            case 0x12: WriteMessage(stream, PreLoginReply()); break;
                            // Unlike SQL Server, which checks the login's user and password, this
                            // stub accepts every login and never reads the password.
                            case 0x10: WriteMessage(stream, LoginReply(message)); break;
                            case 0x01: WriteMessage(stream, RunBatch(message)); break;
                            case 0x06: WriteMessage(stream, Done(0x0020, 0, 0)); break;
                            // RPC requests, which SqlClient sends for commands with parameters and
                            // which SQL Server runs, land here and get an error.
                            default:
                                WriteMessage(stream, Error("Request type " + type + " is not supported by the SQL Server stand-in."));
                                break;
                        }
                    }
                }
                catch (IOException)
                {
                }
            }
        }

        // One TDS message: packets until the one whose status has the end-of-message bit.
        static bool ReadMessage(Stream stream, out byte type, out byte[] message)
        {
            var body = new MemoryStream();
            type = 0;
            message = null;
            while (true)
            {
                byte[] header = ReadExactly(stream, 8);
                if (header == null)
                    return false;
                type = header[0];
                int length = (header[2] << 8) | header[3];
                byte[] payload = ReadExactly(stream, length - 8);
                if (payload == null)
                    return false;
                body.Write(payload, 0, payload.Length);
                if ((header[1] & 0x01) != 0)
                    break;
            }
            message = body.ToArray();
            return true;
        }

        static byte[] ReadExactly(Stream stream, int count)
        {
            var buffer = new byte[count];
            int done = 0;
            while (done < count)
            {
                int n = stream.Read(buffer, done, count - done);
                if (n <= 0)
                    return null;
                done += n;
            }
            return buffer;
        }

        // Sends a reply (type 0x04, tabular result) in packets of at most 4096 bytes.
        static void WriteMessage(Stream stream, byte[] message)
        {
            const int maxData = 4096 - 8;
            int offset = 0;
            byte packetId = 1;
            do
            {
                int size = Math.Min(maxData, message.Length - offset);
                bool last = offset + size >= message.Length;
                var packet = new byte[size + 8];
                packet[0] = 0x04;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((size + 8) >> 8);
                packet[3] = (byte)(size + 8);
                packet[6] = packetId++;
                Buffer.BlockCopy(message, offset, packet, 8, size);
                stream.Write(packet, 0, packet.Length);
                offset += size;
            } while (offset < message.Length);
            stream.Flush();
        }

        // Pre-login answer: version, encryption not supported, instance ok, no thread id, no MARS.
        static byte[] PreLoginReply()
        {
            byte[] data = { 0x0F, 0x00, 0x07, 0xD0, 0x00, 0x00, 0x02, 0x00, 0x00 };
            int start = 4 * 5 + 1;
            var m = new MemoryStream();
            WriteOption(m, 0x00, start, 6);
            WriteOption(m, 0x01, start + 6, 1);
            WriteOption(m, 0x02, start + 7, 1);
            WriteOption(m, 0x04, start + 8, 1);
            m.WriteByte(0xFF);
            m.Write(data, 0, data.Length);
            return m.ToArray();
        }

        static void WriteOption(MemoryStream m, byte token, int offset, int length)
        {
            m.WriteByte(token);
            m.WriteByte((byte)(offset >> 8));
            m.WriteByte((byte)offset);
            m.WriteByte((byte)(length >> 8));
            m.WriteByte((byte)length);
        }

        // Any user is accepted: database and collation changes, LOGINACK for TDS 7.4, DONE.
        static byte[] LoginReply(byte[] login)
        {
            int dbOffset = BitConverter.ToUInt16(login, 68);
            int dbChars = BitConverter.ToUInt16(login, 70);
            // The name is only echoed back in the database change. SQL Server refuses a login to a
            // database that does not exist, but here every name maps to the one SQLite database.
            string database = dbChars > 0 ? Encoding.Unicode.GetString(login, dbOffset, dbChars * 2) : "master";

            var w = new BinaryWriter(new MemoryStream(), Encoding.Unicode);

            var env = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            env.Write((byte)1);
            BVarChar(env, database);
            BVarChar(env, "master");
            Token(w, 0xE3, env);

            env = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            env.Write((byte)7);
            env.Write((byte)Collation.Length);
            env.Write(Collation);
            env.Write((byte)0);
            Token(w, 0xE3, env);

            var ack = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            ack.Write((byte)1);
            ack.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            BVarChar(ack, "SQLite stand-in");
            ack.Write(new byte[] { 15, 0, 0x07, 0xD0 });
            Token(w, 0xAD, ack);

            w.Write(Done(0x0000, 0, 0));
            return ((MemoryStream)w.BaseStream).ToArray();
        }

        // SQL batch: ALL_HEADERS, then the text in UTF-16.
        static byte[] RunBatch(byte[] message)
        {
            int headers = BitConverter.ToInt32(message, 0);
            string sql = Encoding.Unicode.GetString(message, headers, message.Length - headers);

            var w = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            try
            {
                lock (db)
                {
                    using (var cmd = db.CreateCommand())
                    {
                        cmd.CommandText = sql;
                        using (SqliteDataReader reader = cmd.ExecuteReader())
                        {
                            do
                            {
                                if (reader.FieldCount > 0)
                                    WriteResult(w, reader);
                            } while (reader.NextResult());
                            w.Write(Done(0x0010, 0xC1, Math.Max(reader.RecordsAffected, 0)));
                        }
                    }
                }
            }
            catch (SqliteException e)
            {
                return Error(e.Message);
            }
            return ((MemoryStream)w.BaseStream).ToArray();
        }

        // COLMETADATA, ROWs and DONE for one result; integers as int (bigint when too large),
        // reals as float, everything else as nvarchar.
        static void WriteResult(BinaryWriter w, SqliteDataReader reader)
        {
            int n = reader.FieldCount;
            var rows = new List<object[]>();
            while (reader.Read())
            {
                var row = new object[n];
                reader.GetValues(row);
                rows.Add(row);
            }

            // Column types are guessed from the returned values. SQL Server instead reports each
            // column's declared type even when no rows come back. A column that is empty or all
            // null becomes nvarchar, and a mix of numbers and text becomes nvarchar.
            var kinds = new char[n];   // 'i' int, 'l' bigint, 'f' float, 's' nvarchar
            for (int c = 0; c < n; c++)
            {
                char kind = '?';
                foreach (object[] row in rows)
                {
                    object v = row[c];
                    if (v == null || v is DBNull)
                        continue;
                    char k = (v is long || v is int || v is short || v is byte)
                        ? (Convert.ToInt64(v) >= int.MinValue && Convert.ToInt64(v) <= int.MaxValue ? 'i' : 'l')
                        : (v is double || v is float) ? 'f' : 's';
                    if (kind == '?' || kind == k) kind = k;
                    else if ((kind == 'i' && k == 'l') || (kind == 'l' && k == 'i')) kind = 'l';
                    else kind = 's';
                }
                kinds[c] = kind == '?' ? 's' : kind;
            }

            w.Write((byte)0x81);
            w.Write((ushort)n);
            for (int c = 0; c < n; c++)
            {
                w.Write((uint)0);        // user type
                w.Write((ushort)0x0001); // nullable
                switch (kinds[c])
                {
                    case 'i': w.Write((byte)0x26); w.Write((byte)4); break;
                    case 'l': w.Write((byte)0x26); w.Write((byte)8); break;
                    case 'f': w.Write((byte)0x6D); w.Write((byte)8); break;
                    default: w.Write((byte)0xE7); w.Write((ushort)8000); w.Write(Collation); break;
                }
                BVarChar(w, reader.GetName(c));
            }

            foreach (object[] row in rows)
            {
                w.Write((byte)0xD1);
                for (int c = 0; c < n; c++)
                {
                    object v = row[c];
                    bool isNull = v == null || v is DBNull;
                    switch (kinds[c])
                    {
                        case 'i':
                            if (isNull) w.Write((byte)0);
                            else { w.Write((byte)4); w.Write(Convert.ToInt32(v)); }
                            break;
                        case 'l':
                            if (isNull) w.Write((byte)0);
                            else { w.Write((byte)8); w.Write(Convert.ToInt64(v)); }
                            break;
                        case 'f':
                            if (isNull) w.Write((byte)0);
                            else { w.Write((byte)8); w.Write(Convert.ToDouble(v)); }
                            break;
                        default:
                            if (isNull) { w.Write((ushort)0xFFFF); break; }
                            string s = Convert.ToString(v, CultureInfo.InvariantCulture);
                            // Text longer than 4000 characters is cut. SQL Server returns
                            // nvarchar(max) values whole.
                            if (s.Length > 4000) s = s.Substring(0, 4000);
                            w.Write((ushort)(s.Length * 2));
                            w.Write(Encoding.Unicode.GetBytes(s));
                            break;
                    }
                }
            }
            w.Write(Done(0x0011, 0xC1, rows.Count));
        }

        // ERROR token (class 16) followed by DONE with the error bit.
        static byte[] Error(string text)
        {
            var w = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            var e = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            // Every error carries number 50000, state 1 and class 16, whereas SQL Server sends the
            // number and severity of the actual error.
            e.Write(50000);
            e.Write((byte)1);
            e.Write((byte)16);
            e.Write((ushort)text.Length);
            e.Write(Encoding.Unicode.GetBytes(text));
            BVarChar(e, "SQLite stand-in");
            BVarChar(e, "");
            e.Write(1);
            Token(w, 0xAA, e);
            w.Write(Done(0x0002, 0, 0));
            return ((MemoryStream)w.BaseStream).ToArray();
        }

        static byte[] Done(ushort status, ushort command, long rows)
        {
            var w = new BinaryWriter(new MemoryStream());
            w.Write((byte)0xFD);
            w.Write(status);
            w.Write(command);
            w.Write(rows);
            return ((MemoryStream)w.BaseStream).ToArray();
        }

        // A token with a 2-byte length before its data.
        static void Token(BinaryWriter w, byte token, BinaryWriter data)
        {
            byte[] bytes = ((MemoryStream)data.BaseStream).ToArray();
            w.Write(token);
            w.Write((ushort)bytes.Length);
            w.Write(bytes);
        }

        static void BVarChar(BinaryWriter w, string s)
        {
            w.Write((byte)s.Length);
            w.Write(Encoding.Unicode.GetBytes(s));
        }
    }
}
