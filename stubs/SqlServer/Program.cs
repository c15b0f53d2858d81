// Stands in for Microsoft SQL Server, the server of the host's VPMSER database: listens on
// 127.0.0.1:<port> and speaks the part of TDS 7.4 that System.Data.SqlClient uses (pre-login
// without encryption, login, SQL batches, RPC for sp_executesql and stored procedures, transaction
// manager requests). Every statement runs for real on MariaDB through MySqlConnector; the login's
// user and password are the MariaDB account's.
// Usage: SqlServerStandIn.exe <port> [mariadb host] [mariadb port]
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MySqlConnector;

namespace SqlServerStandIn
{
    static class Program
    {
        static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string host = args.Length > 1 ? args[1] : "127.0.0.1";
            uint dbPort = args.Length > 2 ? uint.Parse(args[2]) : 3306;
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            for (;;)
            {
                var client = listener.AcceptTcpClient();
                new Thread(new Session(client, host, dbPort).Run) { IsBackground = true }.Start();
            }
        }
    }

    sealed class Param
    {
        public string Name;
        public byte Status;
        public TdsType Type;
        public object Value;
        public bool Output => (Status & 1) != 0;
    }

    // The token stream of one reply.
    sealed class TdsWriter : BinaryWriter
    {
        public TdsWriter() : base(new MemoryStream(), Encoding.Unicode) { }
        public byte[] Bytes => ((MemoryStream)BaseStream).ToArray();
        public void BVar(string s) { s = s ?? ""; Write((byte)s.Length); Write(Encoding.Unicode.GetBytes(s)); }
        public void UsVar(string s) { Write((ushort)s.Length); Write(Encoding.Unicode.GetBytes(s)); }
        public void Done(byte token, int status, long count) { Write(token); Write((ushort)status); Write((ushort)0); Write(count); }
        public void Token(byte token, Action<TdsWriter> body)
        {
            var t = new TdsWriter();
            body(t);
            var b = t.Bytes;
            Write(token); Write((ushort)b.Length); Write(b);
        }
        // INFO (0xAB) or ERROR (0xAA); an error of class 11 or more reaches the caller as SqlException.
        public void Message(byte token, int number, byte cls, string text, string proc) => Token(token, t =>
        {
            t.Write(number); t.Write((byte)1); t.Write(cls); t.UsVar(text); t.BVar("127.0.0.1"); t.BVar(proc); t.Write(1);
        });
        public void EnvChange(byte type, string nv, string ov) => Token(0xE3, t => { t.Write(type); t.BVar(nv); t.BVar(ov); });
        public void EnvChange(byte type, byte[] nv, byte[] ov) => Token(0xE3, t =>
        {
            t.Write(type); t.Write((byte)nv.Length); t.Write(nv); t.Write((byte)ov.Length); t.Write(ov);
        });
    }

    sealed class Session
    {
        const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        const int More = 0x01, Error = 0x02, Count = 0x10;
        static long lastDescriptor;

        readonly TcpClient client;
        readonly string dbHost;
        readonly uint dbPort;
        Stream net;
        MySqlConnection db;
        MySqlTransaction tx;
        string txName;
        byte[] txDescriptor;
        readonly Dictionary<string, string> tables = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, List<string[]>> procs = new Dictionary<string, List<string[]>>(StringComparer.OrdinalIgnoreCase);

        public Session(TcpClient client, string dbHost, uint dbPort) { this.client = client; this.dbHost = dbHost; this.dbPort = dbPort; }

        public void Run()
        {
            try
            {
                net = client.GetStream();
                for (;;)
                {
                    var msg = Receive(out byte type, out byte status);
                    if (msg == null) break;
                    // Only an open transaction is undone on reset here; SQL Server's reset also
                    // drops temporary objects and restores the session's settings.
                    if ((status & 0x08) != 0) EndTransaction(false);   // connection reset: an open transaction is rolled back
                    switch (type)
                    {
                        case 0x12: Send(PreLogin()); break;
                        case 0x10: if (!Login(msg)) return; break;
                        case 0x01: Batch(msg); break;
                        case 0x03: Rpc(msg); break;
                        case 0x0E: TransactionRequest(msg); break;
                        // An attention has nothing to cancel here, since each request finishes
                        // before the next packet is read, so the reply is just the DONE with the
                        // attention bit that SQL Server sends after cancelling.
                        case 0x06: { var w = new TdsWriter(); w.Done(Done, 0x20, 0); Send(w.Bytes); } break;
                    }
                }
            }
            catch (Exception e) { Console.Error.WriteLine("session ended: " + e.Message); }
            finally
            {
                try { tx?.Dispose(); db?.Dispose(); } catch { }
                client.Close();
            }
        }

        byte[] Receive(out byte type, out byte status)
        {
            var ms = new MemoryStream();
            type = status = 0;
            for (bool first = true; ; first = false)
            {
                var h = ReadExact(8);
                if (h == null) return null;
                if (first) { type = h[0]; status = h[1]; }
                var body = ReadExact((h[2] << 8 | h[3]) - 8);
                if (body == null) return null;
                ms.Write(body, 0, body.Length);
                if ((h[1] & 1) != 0) return ms.ToArray();
            }
        }

        byte[] ReadExact(int n)
        {
            var b = new byte[n];
            for (int got = 0, r; got < n; got += r)
                if ((r = net.Read(b, got, n - got)) <= 0) return null;
            return b;
        }

        // Splits a reply into packets of type 4 (tabular result) no longer than 4096 bytes.
        void Send(byte[] data)
        {
            byte id = 1;
            int off = 0;
            do
            {
                int n = Math.Min(4096 - 8, data.Length - off);
                bool last = off + n >= data.Length;
                net.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 }, 0, 8);
                net.Write(data, off, n);
                off += n;
            } while (off < data.Length);
            net.Flush();
        }

        // VERSION, ENCRYPTION (not supported: nothing is encrypted), INSTOPT, THREADID, MARS (off).
        static byte[] PreLogin()
        {
            var opts = new[] { new byte[] { 0x0F, 0x00, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var ms = new MemoryStream();
            int off = opts.Length * 5 + 1;
            for (int i = 0; i < opts.Length; i++)
            {
                ms.Write(new[] { (byte)i, (byte)(off >> 8), (byte)off, (byte)0, (byte)opts[i].Length }, 0, 5);
                off += opts[i].Length;
            }
            ms.WriteByte(0xFF);
            foreach (var o in opts) ms.Write(o, 0, o.Length);
            return ms.ToArray();
        }

        bool Login(byte[] m)
        {
            string Field(int at, bool password = false)
            {
                int ib = BitConverter.ToUInt16(m, at), n = BitConverter.ToUInt16(m, at + 2) * 2;
                var b = new byte[n];
                for (int i = 0; i < n; i++)
                {
                    int x = password ? m[ib + i] ^ 0xA5 : m[ib + i];
                    b[i] = (byte)(password ? (x << 4 | x >> 4) : x);
                }
                return Encoding.Unicode.GetString(b);
            }
            string user = Field(40), database = Field(68);
            // An empty database name goes to VPMSER here, where SQL Server uses the login's
            // default database.
            if (database == "") database = "VPMSER";
            var w = new TdsWriter();
            try
            {
                db = new MySqlConnection(new MySqlConnectionStringBuilder
                {
                    Server = dbHost, Port = dbPort, UserID = user, Password = Field(44, true), Database = database,
                    TreatTinyAsBoolean = true, AllowUserVariables = true, NoBackslashEscapes = true, SslMode = MySqlSslMode.None, AllowPublicKeyRetrieval = true
                }.ConnectionString);
                db.Open();
                using (var cmd = new MySqlCommand("SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES')", db))
                    cmd.ExecuteNonQuery();   // a backslash in a literal is a plain character, as in T-SQL
                using (var cmd = new MySqlCommand("SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE()", db))
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) tables[r.GetString(0)] = r.GetString(0);
            }
            catch (Exception e)
            {
                // The reason MariaDB gave is added to the message here; SQL Server tells the
                // client only that the login failed.
                w.Message(0xAA, 18456, 14, "Login failed for user '" + user + "'. " + e.Message, "");
                w.Done(Done, Error, 0);
                Send(w.Bytes);
                return false;
            }
            w.EnvChange(1, database, "master");
            w.Message(0xAB, 5701, 0, "Changed database context to '" + database + "'.", "");
            w.EnvChange(2, "us_english", "");
            w.EnvChange(7, TdsType.DefaultCollation, new byte[0]);
            w.Token(0xAD, t =>
            {
                t.Write((byte)1); t.Write(new byte[] { 0x74, 0, 0, 4 });
                t.BVar("Microsoft SQL Server"); t.Write(new byte[] { 15, 0, 0x07, 0xD0 });
            });
            // 4096 is reported and used by Send whatever packet size the login asked for, where
            // SQL Server agrees to the requested size.
            w.EnvChange(4, "4096", "4096");
            w.Done(Done, 0, 0);
            Send(w.Bytes);
            return true;
        }

        static string Str(BinaryReader r, int chars) => Encoding.Unicode.GetString(r.ReadBytes(chars * 2));

        static BinaryReader AfterHeaders(byte[] m)
        {
            var r = new BinaryReader(new MemoryStream(m), Encoding.Unicode);
            r.BaseStream.Position = BitConverter.ToInt32(m, 0);
            return r;
        }

        void Batch(byte[] m)
        {
            int at = BitConverter.ToInt32(m, 0);
            var w = new TdsWriter();
            Execute(w, Encoding.Unicode.GetString(m, at, m.Length - at), new List<Param>(), Done);
            Send(w.Bytes);
        }

        void Rpc(byte[] m)
        {
            var r = AfterHeaders(m);
            int n = r.ReadUInt16();
            // Only procedure number 10 is known by number here; any other number gives an empty
            // name, which then fails as a stored procedure that cannot be found.
            string name = n == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "") : Str(r, n);
            r.ReadUInt16();
            var ps = new List<Param>();
            while (r.BaseStream.Position < m.Length && m[r.BaseStream.Position] != 0x80 && m[r.BaseStream.Position] != 0xFF)
            {
                var p = new Param { Name = Str(r, r.ReadByte()), Status = r.ReadByte(), Type = TdsType.Read(r) };
                p.Value = p.Type.ReadValue(r);
                ps.Add(p);
            }
            var w = new TdsWriter();
            // The second sp_executesql argument, which declares the parameters, is skipped, so
            // their types come only from the values sent, unlike SQL Server, which converts the
            // values to the declared types.
            bool ok = name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)
                ? Execute(w, Convert.ToString(ps[0].Value), ps.Skip(2).ToList(), DoneInProc)
                : Call(w, Dialect.ProcName(name), ps);
            if (ok)
            {
                // The return status is always 0 here; SQL Server sends the value the procedure
                // returned.
                w.Write((byte)0x79); w.Write(0);
                for (int i = 0; i < ps.Count; i++)
                {
                    var p = ps[i];
                    if (!p.Output) continue;
                    w.Write((byte)0xAC); w.Write((ushort)i); w.BVar(p.Name); w.Write((byte)1); w.Write(0u); w.Write((ushort)1);
                    p.Type.Write(w);
                    p.Type.WriteValue(w, p.Value);
                }
            }
            w.Done(DoneProc, ok ? 0 : Error, 0);
            Send(w.Bytes);
        }

        // Runs a statement text with its parameters, by name, on MariaDB.
        bool Execute(TdsWriter w, string sql, List<Param> ps, byte done)
        {
            try
            {
                var used = new HashSet<string>();
                using (var cmd = new MySqlCommand(Dialect.Translate(sql, tables, used), db, tx))
                {
                    foreach (var p in ps) cmd.Parameters.AddWithValue("@" + Dialect.ParamName(p.Name), p.Value);
                    foreach (var u in used.Where(u => !cmd.Parameters.Contains("@" + u)))
                        throw new ApplicationException("Must declare the scalar variable \"@" + u + "\".") { Data = { ["number"] = 137 } };
                    Results(w, cmd, done);
                }
                return true;
            }
            catch (Exception e) { Fail(w, e, done, ""); return false; }
        }

        // Calls a MariaDB procedure: each of its parameters p_Name takes the caller's @Name.
        bool Call(TdsWriter w, string name, List<Param> ps)
        {
            try
            {
                if (!procs.TryGetValue(name, out var args))
                {
                    args = new List<string[]>();
                    using (var q = new MySqlCommand("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS " +
                        "WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @n AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", db, tx))
                    {
                        q.Parameters.AddWithValue("@n", name);
                        using (var r = q.ExecuteReader()) while (r.Read()) args.Add(new[] { r.GetString(0), r.GetString(1) });
                    }
                    using (var q = new MySqlCommand("SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @n", db, tx))
                    {
                        q.Parameters.AddWithValue("@n", name);
                        if (Convert.ToInt32(q.ExecuteScalar()) == 0)
                            throw new ApplicationException("Could not find stored procedure '" + name + "'.", null) { Data = { ["number"] = 2812 } };
                    }
                    procs[name] = args;
                }
                var sql = new StringBuilder("CALL `" + name + "`(");
                var outs = new List<KeyValuePair<Param, string>>();
                using (var cmd = new MySqlCommand { Connection = db, Transaction = tx })
                {
                    for (int i = 0; i < args.Count; i++)
                    {
                        string bare = args[i][0].StartsWith("p_") ? args[i][0].Substring(2) : args[i][0];
                        // Parameters are matched only by name here, and each one must be passed;
                        // SQL Server also takes them by position and lets a caller leave out one
                        // that has a default.
                        var p = ps.FirstOrDefault(x => Dialect.ParamName(x.Name) == bare.ToLowerInvariant());
                        if (p == null) throw new ApplicationException("Procedure or function '" + name + "' expects parameter '@" + bare + "', which was not supplied.") { Data = { ["number"] = 201 } };
                        if (i > 0) sql.Append(", ");
                        if (args[i][1] == "IN") { sql.Append("@a" + i); cmd.Parameters.AddWithValue("@a" + i, p.Value); continue; }
                        sql.Append("@_o" + i);
                        cmd.CommandText = "SET @_o" + i + " = @a" + i;
                        cmd.Parameters.AddWithValue("@a" + i, p.Value);
                        cmd.ExecuteNonQuery();
                        outs.Add(new KeyValuePair<Param, string>(p, "@_o" + i));
                    }
                    cmd.CommandText = sql.Append(")").ToString();
                    Results(w, cmd, DoneInProc);
                    if (outs.Count > 0)
                    {
                        cmd.CommandText = "SELECT " + string.Join(", ", outs.Select(o => o.Value));
                        using (var r = cmd.ExecuteReader())
                        {
                            r.Read();
                            for (int i = 0; i < outs.Count; i++) outs[i].Key.Value = r.GetValue(i);
                        }
                    }
                }
                return true;
            }
            catch (Exception e) { Fail(w, e, DoneInProc, name); return false; }
        }

        // Sends each result set (column metadata, rows, a DONE with its row count), then the rows affected.
        static void Results(TdsWriter w, MySqlCommand cmd, byte done)
        {
            using (var r = cmd.ExecuteReader())
            {
                do
                {
                    if (r.FieldCount == 0) continue;
                    var rows = new List<object[]>();
                    while (r.Read()) { var a = new object[r.FieldCount]; r.GetValues(a); rows.Add(a); }
                    w.Write((byte)0x81); w.Write((ushort)r.FieldCount);
                    var types = new TdsType[r.FieldCount];
                    for (int i = 0; i < types.Length; i++)
                    {
                        // Column types come from the .NET type MariaDB reports and the longest
                        // value present, so the metadata can change with the rows; SQL Server
                        // sends each column's declared type.
                        int max = rows.Select(x => x[i] is DBNull ? 0 : TdsType.TextBytes(x[i]).Length).DefaultIfEmpty(0).Max();
                        types[i] = TdsType.For(r.GetFieldType(i), max);
                        w.Write(0u); w.Write((ushort)1); types[i].Write(w); w.BVar(r.GetName(i));
                    }
                    foreach (var row in rows)
                    {
                        w.Write((byte)0xD1);
                        for (int i = 0; i < types.Length; i++) types[i].WriteValue(w, row[i]);
                    }
                    w.Done(done, Count | More, rows.Count);
                } while (r.NextResult());
                r.Close();
                w.Done(done, (r.RecordsAffected >= 0 ? Count : 0) | (done == Done ? 0 : More), Math.Max(0, r.RecordsAffected));
            }
        }

        static void Fail(TdsWriter w, Exception e, byte done, string proc)
        {
            // MariaDB errors reach the client as 50000 plus MariaDB's own number, always at class
            // 16, not as the numbers and classes SQL Server gives for the same fault.
            int number = e.Data["number"] is int n ? n : e is MySqlException me ? 50000 + me.Number : 50000;
            w.Message(0xAA, number, 16, e.Message, proc);
            if (done != DoneInProc) w.Done(done, Error, 0);
        }

        // Begin (5), commit (7), rollback (8) of a local transaction; the descriptor travels in ENVCHANGE.
        void TransactionRequest(byte[] m)
        {
            var r = AfterHeaders(m);
            int kind = r.ReadUInt16();
            var w = new TdsWriter();
            try
            {
                if (kind == 5)
                {
                    r.ReadByte();
                    string name = TmName(r, m.Length);
                    if (tx != null) throw new ApplicationException("A transaction is already open on this connection.");
                    tx = db.BeginTransaction();
                    txName = name;
                    txDescriptor = BitConverter.GetBytes(Interlocked.Increment(ref lastDescriptor));
                    w.EnvChange(8, txDescriptor, new byte[0]);
                }
                else if (kind == 7 || kind == 8)
                {
                    string name = TmName(r, m.Length);
                    if (tx == null)
                        throw new ApplicationException(kind == 7 ? "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION."
                            : "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.") { Data = { ["number"] = kind == 7 ? 3902 : 3903 } };
                    if (kind == 8 && name != "" && !name.Equals(txName, StringComparison.OrdinalIgnoreCase))
                        throw new ApplicationException("Cannot roll back " + name + ". No transaction or savepoint of that name was found.") { Data = { ["number"] = 6401 } };
                    var old = txDescriptor;
                    EndTransaction(kind == 7);
                    w.EnvChange((byte)(kind == 7 ? 9 : 10), new byte[0], old);
                }
                else throw new ApplicationException("Transaction manager request " + kind + " is not supported.");
                w.Done(Done, 0, 0);
            }
            catch (Exception e) { Fail(w, e, Done, ""); }
            Send(w.Bytes);
        }

        // SqlClient gives a transaction name's length in bytes, where MS-TDS gives it in characters.
        static string TmName(BinaryReader r, long end)
        {
            int n = r.ReadByte();
            return Encoding.Unicode.GetString(r.ReadBytes(end - r.BaseStream.Position < 2 * n ? n : 2 * n));
        }

        void EndTransaction(bool commit)
        {
            if (tx == null) return;
            try { if (commit) tx.Commit(); else tx.Rollback(); }
            finally { tx.Dispose(); tx = null; txName = null; txDescriptor = null; }
        }
    }
}
