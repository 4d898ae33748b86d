// Stand-in for Microsoft SQL Server: one client connection. Answers PRELOGIN (no encryption) and
// LOGIN7, then SQL batches, RPC calls (sp_executesql and procedures by name) and the transaction
// manager requests of SqlTransaction.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    class Session
    {
        static long transactions;
        readonly TcpClient client;
        readonly string folder;
        Database db;
        int packetSize = 4096;
        byte[] transaction = new byte[8];

        public Session(TcpClient client, string folder) { this.client = client; this.folder = folder; }

        public void Run()
        {
            using (client)
            using (var s = client.GetStream())
            {
                try
                {
                    for (TdsMessage m; (m = TdsMessage.Read(s)) != null;)
                    {
                        var w = new TdsWriter();
                        if (m.Reset) db?.Rollback();
                        switch (m.Type)
                        {
                            case 0x12: PreLogin(w); break;
                            case 0x10: Login(m.Data, w); break;
                            case 0x01: Batch(m.Data, w); break;
                            case 0x03: Rpc(m.Data, w); break;
                            case 0x0E: Transaction(m.Data, w); break;
                            case 0x06: w.Done(Tds.Done, Tds.Attention, 0, 0); break;
                            default:
                                w.Error(new SqlError(4002, "The stand-in does not take TDS packets of type " + m.Type + ".", 20));
                                w.Done(Tds.Done, Tds.Error, 0, 0);
                                break;
                        }
                        w.Send(s, m.Type == 0x10 ? 4096 : packetSize);
                    }
                }
                catch (Exception e) when (!(e is IOException))
                {
                    Console.Error.WriteLine("connection dropped: " + e);
                }
                catch (IOException) { }
                finally { db?.Dispose(); }
            }
        }

        static void PreLogin(TdsWriter w)
        {
            // VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID (empty), MARS (off)
            byte[][] options = { new byte[] { 11, 0, 0x08, 0x34, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            int offset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                w.Bytes(new[] { (byte)i, (byte)(offset >> 8), (byte)offset, (byte)0, (byte)options[i].Length });
                offset += options[i].Length;
            }
            w.Byte(0xFF);
            foreach (var o in options) w.Bytes(o);
        }

        void Login(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data, 8);
            int requested = r.Int();
            r.Pos = 68;
            int at = r.UShort(), length = r.UShort();
            string name = new TdsReader(data, at).Unicode(length);
            if (name == "") name = "master";
            try
            {
                db = new Database(folder, name);
            }
            catch (Exception e)
            {
                w.Error(new SqlError(4060, $"Cannot open database \"{name}\" requested by the login. The login failed. {e.Message}", 11));
                w.Done(Tds.Done, Tds.Error, 0, 0);
                return;
            }
            w.EnvChange(1, db.Name, "master");
            w.EnvChange(7, Tds.Collation, new byte[0]);
            w.LoginAck();
            packetSize = Math.Max(512, Math.Min(requested, 32767));
            w.EnvChange(4, packetSize.ToString(), "4096");
            w.Done(Tds.Done, 0, 0, 0);
        }

        void Batch(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            string text = r.Unicode((data.Length - r.Pos) / 2);
            bool ok = db.Run(text, new Dictionary<string, object>(), w, false);
            w.Done(Tds.Done, ok ? (ushort)0 : Tds.Error, 0, 0);
        }

        void Rpc(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int nameLength = r.UShort();
            string proc = nameLength == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "") : r.Unicode(nameLength);
            r.UShort(); // option flags
            bool ok = true;
            try
            {
                var ps = new List<KeyValuePair<string, object>>();
                while (!r.End) ps.Add(r.Parameter());
                if (proc == "sp_executesql")
                {
                    ok = db.Run((string)ps[0].Value, Named(ps.Skip(2)), w, true);
                    if (ok) w.ReturnStatus(0);
                }
                else
                    db.CallProcedure(proc, Named(ps.Where(p => p.Key != "")), ps.Where(p => p.Key == "").Select(p => p.Value).ToList(), w);
            }
            catch (ProcedureFailed) { ok = false; }
            catch (SqlError e) { w.Error(e); ok = false; }
            w.Done(Tds.DoneProc, ok ? (ushort)0 : Tds.Error, 0, 0);
        }

        /// <summary>Parameter values by name, in lower case without the @.</summary>
        static Dictionary<string, object> Named(IEnumerable<KeyValuePair<string, object>> ps)
        {
            var result = new Dictionary<string, object>();
            foreach (var p in ps)
            {
                string name = p.Key.TrimStart('@').ToLowerInvariant();
                if (result.ContainsKey(name))
                    throw new SqlError(134, $"The variable name '{p.Key}' has already been declared. Variable names must be unique within a query batch or stored procedure.", 15);
                result[name] = p.Value;
            }
            return result;
        }

        void Transaction(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            try
            {
                switch (r.UShort())
                {
                    case 5: // begin
                        db.Begin();
                        transaction = BitConverter.GetBytes(Interlocked.Increment(ref transactions));
                        w.EnvChange(8, transaction, new byte[0]);
                        break;
                    case 7: db.Commit(); w.EnvChange(9, new byte[0], transaction); break;
                    case 8: db.Rollback(); w.EnvChange(10, new byte[0], transaction); break;
                    default: throw new SqlError(3933, "The stand-in takes only begin, commit and rollback of a transaction.");
                }
                w.Done(Tds.Done, 0, 0, 0);
            }
            catch (Exception e) when (e is SqlError || e is SqliteException)
            {
                w.Error(e as SqlError ?? new SqlError(3902, e.Message));
                w.Done(Tds.Done, Tds.Error, 0, 0);
            }
        }
    }
}
