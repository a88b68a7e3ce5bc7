// Stand-in for Microsoft SQL Server: a small TDS 7.4 server for Mono's System.Data.SqlClient on
// 127.0.0.1 (port 1433 unless --port=N). It speaks pre-login (no encryption), login, SQL batches,
// RPC calls to stored procedures with parameters, result sets and errors. Each database is an
// in-memory SQLite database (Mono.Data.Sqlite); the T-SQL scripts named on the command line
// (CREATE DATABASE, USE, CREATE TABLE, INSERT, CREATE PROCEDURE; batches split by GO) run at start.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    class SqlError : Exception
    {
        public readonly int Number;
        public SqlError(int number, string message) : base(message) { Number = number; }
    }

    class Database
    {
        public readonly SqliteConnection Conn = new SqliteConnection("Data Source=:memory:");
        public readonly Dictionary<string, KeyValuePair<string[], string>> Procs =
            new Dictionary<string, KeyValuePair<string[], string>>(StringComparer.OrdinalIgnoreCase);
        public Database() { Conn.Open(); }
    }

    static class Program
    {
        public static readonly Dictionary<string, Database> Dbs =
            new Dictionary<string, Database>(StringComparer.OrdinalIgnoreCase) { { "master", new Database() } };

        static int Main(string[] args)
        {
            int port = 1433;
            var runner = new Session(null);
            foreach (string a in args)
            {
                if (a.StartsWith("--port=")) { port = int.Parse(a.Substring(7)); continue; }
                foreach (string batch in Regex.Split(File.ReadAllText(a), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    if (batch.Trim().Length > 0)
                        try { runner.Batch(batch); }
                        catch (Exception e) { Console.Error.WriteLine(a + ": " + e.Message); return 1; }
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true)
            {
                TcpClient c = listener.AcceptTcpClient();
                new Thread(() => new Session(c).Run()) { IsBackground = true }.Start();
            }
        }
    }

    class Session
    {
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly object Gate = new object();
        readonly TcpClient client;
        readonly MemoryStream buf = new MemoryStream();
        readonly BinaryWriter w;
        string db = "master";

        public Session(TcpClient c) { client = c; w = new BinaryWriter(buf, Encoding.Unicode); }

        public void Run()
        {
            try
            {
                using (client)
                {
                    NetworkStream net = client.GetStream();
                    byte type;
                    byte[] msg;
                    while ((msg = Read(net, out type)) != null)
                    {
                        buf.SetLength(0);
                        bool open = true;
                        try
                        {
                            if (type == 0x12) PreLogin();
                            else if (type == 0x10) open = Login(msg);
                            else if (type == 0x01) Batch(Encoding.Unicode.GetString(msg, Headers(msg), msg.Length - Headers(msg)));
                            else if (type == 0x03) Rpc(msg);
                            else if (type == 0x06) Done(0xFD, 0x20, 0);
                            else throw new SqlError(40000, "Packet type " + type + " is not supported.");
                        }
                        catch (Exception e)
                        {
                            SqlError se = e as SqlError;
                            Error(se != null ? se.Number : 50000, 16, e.Message);
                            Done(0xFD, 0x02, 0);
                        }
                        Send(net);
                        if (!open) return;
                    }
                }
            }
            catch (IOException) { }
        }

        static byte[] Read(NetworkStream net, out byte type)
        {
            var msg = new MemoryStream();
            byte[] h = new byte[8];
            type = 0;
            do
            {
                if (!Fill(net, h)) return null;
                type = h[0];
                byte[] body = new byte[(h[2] << 8 | h[3]) - 8];
                if (!Fill(net, body)) return null;
                msg.Write(body, 0, body.Length);
            } while ((h[1] & 1) == 0);
            return msg.ToArray();
        }

        static bool Fill(NetworkStream net, byte[] b)
        {
            for (int n = 0, r; n < b.Length; n += r)
                if ((r = net.Read(b, n, b.Length - n)) == 0) return false;
            return true;
        }

        void Send(NetworkStream net)
        {
            byte[] all = buf.ToArray();
            int off = 0, id = 1;
            do
            {
                int n = Math.Min(4088, all.Length - off);
                bool last = off + n == all.Length;
                net.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, (byte)id++, 0 }, 0, 8);
                net.Write(all, off, n);
                off += n;
            } while (off < all.Length);
        }

        // ---- tokens ----
        void BVarchar(BinaryWriter o, string s) { o.Write((byte)s.Length); o.Write(Encoding.Unicode.GetBytes(s)); }

        void Token(byte token, Action<BinaryWriter> body)
        {
            var m = new MemoryStream();
            body(new BinaryWriter(m));
            w.Write(token); w.Write((ushort)m.Length); w.Write(m.ToArray());
        }

        void Done(byte token, ushort status, long count) { w.Write(token); w.Write(status); w.Write((ushort)0); w.Write(count); }

        void Error(int number, byte cls, string text)
        {
            Token(0xAA, o =>
            {
                o.Write(number); o.Write((byte)1); o.Write(cls);
                o.Write((ushort)text.Length); o.Write(Encoding.Unicode.GetBytes(text));
                BVarchar(o, "localhost"); BVarchar(o, ""); o.Write(1);
            });
        }

        void EnvChange(byte type, string now, string old)
        {
            Token(0xE3, o => { o.Write(type); BVarchar(o, now); BVarchar(o, old); });
        }

        // ---- pre-login and login ----
        void PreLogin()
        {
            // VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS; then the terminator.
            byte[][] opts = { new byte[] { 11, 0, 0x0B, 0xB8, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
            int off = opts.Length * 5 + 1;
            for (int i = 0; i < opts.Length; off += opts[i].Length, i++)
                w.Write(new byte[] { (byte)(i == 3 ? 4 : i), (byte)(off >> 8), (byte)off, 0, (byte)opts[i].Length });
            w.Write((byte)0xFF);
            foreach (byte[] o in opts) w.Write(o);
        }

        bool Login(byte[] msg)
        {
            string name = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), BitConverter.ToUInt16(msg, 70) * 2);
            // An empty database name in the login falls back to master, where SQL Server uses the
            // login's default database; the user name and password are never read or checked here.
            if (name.Length == 0) name = "master";
            if (!Program.Dbs.ContainsKey(name))
            {
                Error(4060, 11, "Cannot open database \"" + name + "\" requested by the login. The login failed.");
                Done(0xFD, 0x02, 0);
                return false;
            }
            EnvChange(1, db = name, "master");
            Token(0xE3, o => { o.Write((byte)7); o.Write((byte)5); o.Write(Collation); o.Write((byte)0); });
            Token(0xAD, o =>
            {
                o.Write((byte)1); o.Write(new byte[] { 0x74, 0, 0, 4 });
                BVarchar(o, "SQL Server stand-in"); o.Write(new byte[] { 11, 0, 0x0B, 0xB8 });
            });
            Done(0xFD, 0, 0);
            return true;
        }

        static int Headers(byte[] msg) { return BitConverter.ToInt32(msg, 0); }

        // ---- SQL batches ----
        public void Batch(string sql)
        {
            Match m;
            sql = Regex.Replace(sql, @"'(?:[^']|'')*'|--[^\r\n]*", x => x.Value[0] == '\'' ? x.Value : "");
            lock (Gate)
            {
                if ((m = Regex.Match(sql, @"^\s*CREATE\s+DATABASE\s+\[?(\w+)\]?\s*;?\s*$", I)).Success)
                {
                    string name = m.Groups[1].Value;
                    if (Program.Dbs.ContainsKey(name)) throw new SqlError(1801, "Database '" + name + "' already exists. Choose a different database name.");
                    Program.Dbs[name] = new Database();
                    Done(0xFD, 0, 0);
                }
                else if ((m = Regex.Match(sql, @"^\s*USE\s+\[?(\w+)\]?\s*;?\s*$", I)).Success)
                {
                    string name = m.Groups[1].Value;
                    if (!Program.Dbs.ContainsKey(name)) throw new SqlError(911, "Database '" + name + "' does not exist. Make sure that the name is entered correctly.");
                    string old = db;
                    EnvChange(1, db = name, old);
                    Done(0xFD, 0, 0);
                }
                else if ((m = Regex.Match(sql, @"^\s*CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?(.*?)\bAS\b(.*)$", I)).Success)
                {
                    Database d = Program.Dbs[db];
                    string name = m.Groups[1].Value;
                    if (d.Procs.ContainsKey(name)) throw new SqlError(2714, "There is already an object named '" + name + "' in the database.");
                    string[] ps = Regex.Matches(m.Groups[2].Value, @"@\w+").Cast<Match>().Select(x => x.Value).ToArray();
                    d.Procs[name] = new KeyValuePair<string[], string>(ps, m.Groups[3].Value);
                    Done(0xFD, 0, 0);
                }
                else
                {
                    long n = Execute(sql, null, 0xFD);
                    Done(0xFD, (ushort)(n >= 0 ? 0x10 : 0), Math.Max(n, 0));
                }
            }
        }

        // ---- RPC: stored procedures with parameters ----
        void Rpc(byte[] msg)
        {
            int p = Headers(msg);
            int len = BitConverter.ToUInt16(msg, p); p += 2;
            // A procedure named by its id is refused with error 2812, whereas SQL Server accepts
            // the ids of its built-in procedures such as sp_executesql.
            if (len == 0xFFFF) throw new SqlError(2812, "Procedure id " + BitConverter.ToUInt16(msg, p) + " is not supported.");
            string name = Regex.Replace(Encoding.Unicode.GetString(msg, p, len * 2), @"^(\[?dbo\]?\.)|[\[\]]", "", RegexOptions.IgnoreCase);
            p += len * 2 + 2;
            var args = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            while (p < msg.Length)
            {
                int n = msg[p++];
                string pn = Encoding.Unicode.GetString(msg, p, n * 2);
                p += n * 2 + 1;
                args[pn] = Value(msg, ref p);
            }
            lock (Gate)
            {
                KeyValuePair<string[], string> proc;
                if (!Program.Dbs[db].Procs.TryGetValue(name, out proc))
                    throw new SqlError(2812, "Could not find stored procedure '" + name + "'.");
                foreach (string a in args.Keys)
                    if (!proc.Key.Contains(a, StringComparer.OrdinalIgnoreCase))
                        throw new SqlError(8145, a + " is not a parameter for procedure " + name + ".");
                foreach (string a in proc.Key)
                    if (!args.ContainsKey(a))
                        throw new SqlError(201, "Procedure or function '" + name + "' expects parameter '" + a + "', which was not supplied.");
                long count = Execute(proc.Value, args, 0xFF);
                // The return status is always 0, unlike SQL Server, which sends the value given by
                // the procedure's RETURN statement.
                w.Write((byte)0x79); w.Write(0);
                Done(0xFE, (ushort)(count >= 0 ? 0x10 : 0), Math.Max(count, 0));
            }
        }

        static object Value(byte[] b, ref int p)
        {
            byte t = b[p++];
            switch (t)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                    {
                        p++;
                        int len = b[p++];
                        int at = p;
                        p += len;
                        if (len == 0) return DBNull.Value;
                        if (t == 0x68) return b[at] != 0;
                        if (t == 0x6D) return len == 4 ? (double)BitConverter.ToSingle(b, at) : BitConverter.ToDouble(b, at);
                        if (t == 0x6F)
                            return len == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, at)).AddMinutes(BitConverter.ToUInt16(b, at + 2))
                                : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, at)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, at + 4) / 0.3));
                        return len == 1 ? b[at] : len == 2 ? BitConverter.ToInt16(b, at) : len == 4 ? BitConverter.ToInt32(b, at) : (object)BitConverter.ToInt64(b, at);
                    }
                case 0xE7: case 0xA7: case 0xEF: case 0xAF:
                    {
                        int max = BitConverter.ToUInt16(b, p);
                        p += 7;
                        var s = new MemoryStream();
                        if (max == 0xFFFF)
                        {
                            if (BitConverter.ToInt64(b, p) == -1) { p += 8; return DBNull.Value; }
                            for (p += 8; ;)
                            {
                                int n = BitConverter.ToInt32(b, p); p += 4;
                                if (n == 0) break;
                                s.Write(b, p, n); p += n;
                            }
                        }
                        else
                        {
                            int n = BitConverter.ToUInt16(b, p); p += 2;
                            if (n == 0xFFFF) return DBNull.Value;
                            s.Write(b, p, n); p += n;
                        }
                        return (t == 0xE7 || t == 0xEF ? Encoding.Unicode : Encoding.GetEncoding(1252)).GetString(s.ToArray());
                    }
                default:
                    // Only integer, bit, float, datetime and character parameters are read;
                    // binary, decimal, uniqueidentifier and the other types that SQL Server takes
                    // are refused here.
                    throw new SqlError(8016, "The parameter type 0x" + t.ToString("X2") + " is not supported.");
            }
        }

        // ---- execution on SQLite ----
        static string Translate(string sql)
        {
            sql = Regex.Replace(sql, @"(\[dbo\]|\bdbo)\.", "", RegexOptions.IgnoreCase);
            // The seed and increment of IDENTITY are dropped, unlike SQL Server, which starts at
            // the seed and steps by the increment.
            sql = Regex.Replace(sql, @"\bINT\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"(?<![\w'])N'", "'");
            return string.Join(";", sql.Split(';').Select(s =>
            {
                Match m = Regex.Match(s, @"^(\s*SELECT\s+)TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?)\s*$", I);
                return m.Success ? m.Groups[1].Value + m.Groups[3].Value + " LIMIT " + m.Groups[2].Value : s;
            }));
        }

        // Runs the statements, writes each result set closed by a done token; returns the rows changed (-1: none).
        long Execute(string sql, Dictionary<string, object> args, byte done)
        {
            using (var cmd = new SqliteCommand(Translate(sql), Program.Dbs[db].Conn))
            {
                if (args != null)
                    foreach (var a in args) cmd.Parameters.Add(new SqliteParameter(a.Key, a.Value));
                try
                {
                    using (SqliteDataReader r = cmd.ExecuteReader())
                    {
                        do
                        {
                            if (r.FieldCount > 0) Result(r, done);
                        } while (r.NextResult());
                        return r.RecordsAffected;
                    }
                }
                catch (SqliteException e)
                {
                    // Every SQLite failure comes back as error 102 with the last line of SQLite's
                    // message, whatever the cause; SQL Server uses 102 only for incorrect syntax.
                    throw new SqlError(102, e.Message.Split('\n').Last().Trim());
                }
            }
        }

        void Result(SqliteDataReader r, byte done)
        {
            var rows = new List<object[]>();
            while (r.Read())
            {
                var v = new object[r.FieldCount];
                r.GetValues(v);
                rows.Add(v);
            }
            // Column types: the declared SQL type, else the first value's type.
            var kinds = new char[r.FieldCount];
            for (int i = 0; i < kinds.Length; i++)
            {
                string d = r.GetDataTypeName(i).ToUpperInvariant();
                object first = rows.Select(x => x[i]).FirstOrDefault(x => !(x is DBNull));
                kinds[i] = d.Contains("CHAR") || d.Contains("TEXT") ? 's' : d.Contains("BIGINT") ? 'l' : d.Contains("INT") ? 'i'
                    : d.Contains("DATE") || d.Contains("TIME") ? 'd' : d.Contains("FLOAT") || d.Contains("REAL") || d.Contains("DOUBLE") ? 'f'
                    : d.Contains("BIT") ? 'b' : first is long ? 'l' : first is double ? 'f' : first is DateTime ? 'd' : 's';
            }
            w.Write((byte)0x81); w.Write((ushort)kinds.Length);
            for (int i = 0; i < kinds.Length; i++)
            {
                w.Write(0); w.Write((ushort)1);
                switch (kinds[i])
                {
                    // Every text column is described as nvarchar(4000) with one fixed collation,
                    // whatever length it was declared with, where SQL Server sends each column's
                    // declared type and length.
                    case 's': w.Write((byte)0xE7); w.Write((ushort)8000); w.Write(Collation); break;
                    case 'i': w.Write(new byte[] { 0x26, 4 }); break;
                    case 'l': w.Write(new byte[] { 0x26, 8 }); break;
                    case 'd': w.Write(new byte[] { 0x6F, 8 }); break;
                    case 'f': w.Write(new byte[] { 0x6D, 8 }); break;
                    case 'b': w.Write(new byte[] { 0x68, 1 }); break;
                }
                BVarchar(w, r.GetName(i));
            }
            foreach (object[] row in rows)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < kinds.Length; i++)
                {
                    object v = row[i];
                    bool nil = v is DBNull;
                    switch (kinds[i])
                    {
                        case 's':
                            if (nil) { w.Write((ushort)0xFFFF); break; }
                            byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                            w.Write((ushort)s.Length); w.Write(s); break;
                        case 'i': w.Write((byte)(nil ? 0 : 4)); if (!nil) w.Write(Convert.ToInt32(v)); break;
                        case 'l': w.Write((byte)(nil ? 0 : 8)); if (!nil) w.Write(Convert.ToInt64(v)); break;
                        case 'f': w.Write((byte)(nil ? 0 : 8)); if (!nil) w.Write(Convert.ToDouble(v)); break;
                        case 'b': w.Write((byte)(nil ? 0 : 1)); if (!nil) w.Write(Convert.ToBoolean(v)); break;
                        case 'd':
                            w.Write((byte)(nil ? 0 : 8));
                            if (nil) break;
                            DateTime t = Convert.ToDateTime(v);
                            w.Write((t.Date - new DateTime(1900, 1, 1)).Days);
                            w.Write((uint)Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3));
                            break;
                    }
                }
            }
            Done(done, 0x11, rows.Count);
        }
    }
}
