// Stand-in for Microsoft SQL Server (reached through TDS, handed to MariaDB): one client connection.
// PRELOGIN and LOGIN7, then SQL batches, RPC requests (stored procedures, sp_executesql),
// transaction manager requests and attention, each run on this connection's own MariaDB session. See Program.cs for the conventions the MariaDB side follows.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MySqlConnector;

namespace SqlServerStandIn
{
    /// <summary>
    /// One client connection, answered by MariaDB in place of SQL Server. After PRELOGIN and
    /// LOGIN7, a reader thread queues each request and raises the attention flag at once. This
    /// thread then handles the requests in order on the connection's own MariaDB session. Each
    /// statement's DONE token is held in pending until the next token shows whether DONE_MORE
    /// belongs on it.
    /// </summary>
    sealed class Session
    {
        static int lastSpid = 50;
        readonly TcpClient client;
        readonly Stream net;
        readonly TdsWriter w;
        readonly int spid = Interlocked.Increment(ref lastSpid);
        MySqlConnection my;
        string curDb = "master", user = "";
        bool fmtOnly, browse, inTran;
        long txNum;
        byte[] txDesc = new byte[8];
        readonly BlockingCollection<TdsMessage> inbox = new();
        volatile bool attention;
        MySqlCommand running;
        readonly object runLock = new();
        (byte tok, int status, int cmd, long count)? pending;
        static readonly byte[] None = Array.Empty<byte>();

        public Session(TcpClient c) { client = c; net = c.GetStream(); w = new TdsWriter(net); }

        public void Run()
        {
            try
            {
                var m = ReadMessage();
                if (m != null && m.Type == 0x12) { Prelogin(); m = ReadMessage(); }
                if (m == null || m.Type != 0x10 || !Login(m)) return;
                new Thread(ReadLoop) { IsBackground = true }.Start();
                foreach (var req in inbox.GetConsumingEnumerable()) Handle(req);
            }
            catch (Exception e) when (e is IOException || e is SocketException || e is ObjectDisposedException) { }
            catch (Exception e) { Program.Log($"[{spid}] connection ended: {e}"); }
            finally
            {
                try { my?.Dispose(); } catch (Exception) { }
                client.Dispose();
            }
        }

        // Reads requests as they come, so that an attention can cancel the running command.
        void ReadLoop()
        {
            try
            {
                for (TdsMessage m; (m = ReadMessage()) != null;)
                {
                    if (m.Type == 6)
                    {
                        attention = true;
                        Program.Log($"[{spid}] attention");
                        lock (runLock) { try { running?.Cancel(); } catch (Exception e) { Program.Log($"[{spid}] cancel: {e.Message}"); } }
                    }
                    inbox.Add(m);
                }
            }
            catch (Exception) { }
            inbox.CompleteAdding();
        }

        TdsMessage ReadMessage()
        {
            var hdr = new byte[8];
            var body = new MemoryStream();
            TdsMessage m = null;
            do
            {
                if (!ReadExact(hdr)) return null;
                var part = new byte[(hdr[2] << 8 | hdr[3]) - 8];
                if (!ReadExact(part)) return null;
                m ??= new TdsMessage { Type = hdr[0], Status = hdr[1] };
                body.Write(part);
            } while ((hdr[1] & 1) == 0);
            m.Data = body.ToArray();
            return m;
        }

        bool ReadExact(byte[] b)
        {
            for (int o = 0, n; o < b.Length; o += n)
                if ((n = net.Read(b, o, b.Length - o)) <= 0) return false;
            return true;
        }

        void Prelogin()
        {
            // VERSION 15.0.2000, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS off
            var opts = new (byte id, byte[] val)[] { (0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, BitConverter.GetBytes(spid)), (4, new byte[] { 0 }) };
            var p = new MemoryStream();
            int off = opts.Length * 5 + 1;
            foreach (var (id, val) in opts) { p.WriteByte(id); p.WriteByte((byte)(off >> 8)); p.WriteByte((byte)off); p.WriteByte(0); p.WriteByte((byte)val.Length); off += val.Length; }
            p.WriteByte(0xFF);
            foreach (var (_, val) in opts) p.Write(val);
            w.RawMessage(p.ToArray());
        }

        bool Login(TdsMessage m)
        {
            var d = m.Data;
            uint ver = BitConverter.ToUInt32(d, 4);
            int packet = BitConverter.ToInt32(d, 8);
            bool integrated = (d[25] & 0x80) != 0;
            string F(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
            // Any login name and password are accepted without a check, and integrated security
            // gets no SSPI challenge in return. SQL Server verifies the login. Here, error 18456
            // follows only when the login's database cannot be opened.
            user = integrated ? "(integrated)" : F(40);
            string db = F(68);
            Program.Log($"[{spid}] login user '{user}' database '{db}' app '{F(48)}' sspi bytes {BitConverter.ToUInt16(d, 80)}");
            try { Open(db); }
            catch (MySqlException e)
            {
                if (e.ErrorCode == MySqlErrorCode.UnknownDatabase) Error(4060, 11, 1, $"Cannot open database \"{db}\" requested by the login. The login failed.");
                else Error(50000, 16, 1, e.Message);
                Error(18456, 14, 1, $"Login failed for user '{user}'.");
                Pend(Tok.Done, Tok.DoneError, 0, 0);
                FlushPending(true);
                w.EndMessage();
                return false;
            }
            curDb = db.Length > 0 ? db : "master";
            EnvChange(1, curDb, "master");
            Info(5701, 2, $"Changed database context to '{curDb}'.");
            EnvChangeBytes(7, Tok.Collation, None);
            EnvChange(2, "us_english", "");
            Info(5703, 1, "Changed language setting to us_english.");
            uint v = ver >= 0x74000004 ? 0x74000004u : ver >= 0x730B0003 ? 0x730B0003u : 0x72090002u;
            w.Byte(Tok.LoginAck);
            int s = w.BeginLen();
            w.Byte(1); w.Byte((int)(v >> 24)); w.Byte((int)(v >> 16)); w.Byte((int)(v >> 8)); w.Byte((int)v);
            w.BVarChar("Microsoft SQL Server"); w.Byte(15); w.Byte(0); w.Byte(0x07); w.Byte(0xD0);
            w.EndLen(s);
            packet = Math.Clamp(packet == 0 ? 4096 : packet, 512, 32767);
            EnvChange(4, packet.ToString(), "4096");
            Pend(Tok.Done, 0, 0, 0);
            FlushPending(true);
            w.EndMessage();
            w.PacketSize = packet;
            return true;
        }

        void Open(string db)
        {
            var csb = new MySqlConnectionStringBuilder(Program.MariaDb)
            {
                AllowUserVariables = true, ConvertZeroDateTime = true,
                UseAffectedRows = false, DefaultCommandTimeout = 0, CharacterSet = "utf8mb4",
                NoBackslashEscapes = true,
            };
            if (db.Length > 0 && !db.Equals("master", StringComparison.OrdinalIgnoreCase)) csb.Database = db;
            my?.Dispose();
            my = new MySqlConnection(csb.ConnectionString);
            my.Open();
            Sql($"SET SESSION sql_mode = '{Program.SqlMode}'; SET SESSION TRANSACTION ISOLATION LEVEL READ COMMITTED");
        }

        void Handle(TdsMessage m)
        {
            try
            {
                if (m.Type != 6 && my.State != System.Data.ConnectionState.Open) { Open(curDb); inTran = false; }
                if ((m.Status & 0x08) != 0) Reset((m.Status & 0x10) != 0);
                switch (m.Type)
                {
                    case 1: var r = new TdsReader(m.Data); r.SkipAllHeaders(); RunBatch(r.Unicode(r.Remaining), null, Tok.Done); break;
                    case 3: Rpc(m.Data); break;
                    case 14: Tm(m.Data); break;
                    case 6: attention = false; pending = null; Pend(Tok.Done, Tok.DoneAttn, 0, 0); break;
                    // A bulk load (SqlBulkCopy) falls here and gets error 50000, where SQL Server
                    // would accept it. So does every other request type.
                    default: Error(50000, 16, 1, $"TDS request type {m.Type} is not supported by the SQL Server stand-in."); Pend(Tok.Done, Tok.DoneError, 0, 0); break;
                }
            }
            catch (Exception e) when (!(e is IOException))
            {
                Program.Log($"[{spid}] {e}");
                if (!attention) { if (e is MySqlException me) SqlError(me); else Error(50000, 16, 1, e.Message); }
                Pend(Tok.Done, Tok.DoneError, 0, 0);
            }
            if (attention && m.Type != 6) pending = null; // the attention's own DONE closes this request
            FlushPending(true);
            w.EndMessage();
        }

        // Pooled connections: the client sets RESETCONNECTION on the first request after reuse.
        void Reset(bool keepTran)
        {
            // SQL Server's connection reset also drops temporary tables and restores SET options
            // and the login's database. Here only the open transaction and the FMTONLY and
            // NO_BROWSETABLE flags are reset. MariaDB's user variables, temporary tables and
            // current database carry on into the next pooled use.
            if (inTran && !keepTran) { Sql("ROLLBACK"); inTran = false; }
            fmtOnly = browse = false;
            EnvChangeBytes(18, None, None);
        }

        // ---- statements -------------------------------------------------------------------------

        bool RunBatch(string text, List<RpcParam> prms, byte done)
        {
            var stmts = TSql.Split(text);
            if (stmts.Count == 0) Pend(done, 0, 0, 0);
            foreach (var st in stmts)
            {
                if (attention) return false;
                try { if (!RunStatement(st, prms, done)) return false; }
                catch (MySqlException e)
                {
                    if (attention) return false;
                    SqlError(e);
                    Pend(done, Tok.DoneError, 0, 0);
                    return false;
                }
            }
            return true;
        }

        // The SET options SqlClient sends around a CommandBehavior.SchemaOnly/KeyInfo command, and PRINT
        // (an info message; 014's InfoMessage test sends it); every other statement goes to MariaDB.
        bool RunStatement(Statement st, List<RpcParam> prms, byte done)
        {
            // Every SET statement stops here, and MariaDB never sees it. Only FMTONLY and
            // NO_BROWSETABLE take effect. So SET NOCOUNT ON still leaves row counts in each DONE,
            // and SET @variable assigns nothing, unlike on SQL Server.
            if (st.Kw(0) == "SET")
            {
                bool on = st.Kw(2) == "ON";
                if (st.Kw(1) == "FMTONLY") fmtOnly = on;
                else if (st.Kw(1) == "NO_BROWSETABLE") browse = on;
            }
            else if (st.Kw(0) == "PRINT")
                Info(0, 1, st.Toks[1].Text.Trim('\'').Replace("''", "'"));
            else
                return Exec(TSql.Translate(st, fmtOnly), prms, done, st.Kw(0));
            Pend(done, 0, 0, 0);
            return true;
        }

        bool Exec(string sql, IEnumerable<RpcParam> prms, byte done, string k0)
        {
            Program.Log($"[{spid}] {sql}");
            using var cmd = new MySqlCommand(sql, my) { CommandTimeout = 0 };
            if (prms != null)
                foreach (var p in prms) if (p.Name.Length > 0) cmd.Parameters.AddWithValue(p.Name, p.Value ?? DBNull.Value);
            bool results = false;
            int affected;
            lock (runLock) running = cmd;
            try
            {
                using var rdr = cmd.ExecuteReader();
                do
                {
                    if (rdr.FieldCount > 0) { results = true; SendRows(rdr, done); }
                } while (!attention && rdr.NextResult());
                rdr.Close();
                affected = rdr.RecordsAffected;
            }
            finally { lock (runLock) running = null; }
            if (attention) return false;
            bool dml = k0 is "INSERT" or "UPDATE" or "DELETE" || k0 == "CALL" && (affected > 0 || !results);
            if (!results || dml)
                Pend(done, dml ? Tok.DoneCount : 0, k0 switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 }, Math.Max(affected, 0));
            return true;
        }

        void SendRows(MySqlDataReader rdr, byte done)
        {
            var cols = rdr.GetColumnSchema();
            int n = cols.Count;
            var types = new ColType[n];
            var tables = new List<string>();
            int TableNo(DbColumn c) => string.IsNullOrEmpty(c.BaseTableName) ? 0 : tables.FindIndex(t => t.Equals(c.BaseTableName, StringComparison.OrdinalIgnoreCase)) + 1;
            Pre();
            w.Byte(Tok.ColMetadata);
            w.UShort(n);
            foreach (var c in cols)
            {
                bool expr = string.IsNullOrEmpty(c.BaseTableName);
                if (!expr && TableNo(c) == 0) tables.Add(c.BaseTableName);
                var t = types[c.ColumnOrdinal ?? 0] = MapType((MySqlDbColumn)c, expr);
                t.Fixed = c.AllowDBNull == false && t.Kind is Kind.Int or Kind.Bit or Kind.Float or Kind.DateTime;
                bool ident = c.IsAutoIncrement == true;
                w.Int(0);
                w.UShort((c.AllowDBNull != false ? 1 : 0) | (!expr && !ident ? 8 : 0) | (ident ? 0x10 : 0) | (browse && c.IsKey == true ? 0x4000 : 0));
                t.WriteInfo(w);
                w.BVarChar(c.ColumnName);
            }
            if (browse) // SET NO_BROWSETABLE ON (CommandBehavior.KeyInfo): base tables, base columns, keys
            {
                int s;
                if (tables.Count > 0)
                {
                    w.Byte(Tok.TabName);
                    s = w.BeginLen();
                    foreach (var t in tables) { w.Byte(1); w.USVarChar(t); }
                    w.EndLen(s);
                }
                w.Byte(Tok.ColInfo);
                s = w.BeginLen();
                for (int i = 0; i < n; i++)
                {
                    var c = cols[i];
                    int tn = TableNo(c);
                    bool diff = tn > 0 && !string.IsNullOrEmpty(c.BaseColumnName) && c.BaseColumnName != c.ColumnName;
                    w.Byte(i + 1); w.Byte(tn);
                    w.Byte((tn == 0 ? 0x04 : 0) | (c.IsKey == true ? 0x08 : 0) | (diff ? 0x20 : 0));
                    if (diff) w.BVarChar(c.BaseColumnName);
                }
                w.EndLen(s);
            }
            long rows = 0;
            while (!attention && rdr.Read())
            {
                int mark = w.Length;
                try
                {
                    w.Byte(Tok.Row);
                    for (int i = 0; i < n; i++) types[i].WriteValue(w, rdr.IsDBNull(i) ? null : rdr.GetValue(i));
                }
                catch (Exception) { w.Truncate(mark); throw; }
                rows++;
                w.FlushIfLarge();
            }
            Pend(done, Tok.DoneCount, 0xC1, rows);
        }

        // MariaDB column -> SQL Server type. Integer and scale-0 decimal expressions (COUNT(*), SUM of ints,
        // LAST_INSERT_ID()) go out as int, as SQL Server types them.
        static ColType MapType(MySqlDbColumn c, bool expr)
        {
            long size = c.ColumnSize ?? -1;
            switch (c.ProviderType)
            {
                case MySqlDbType.Bool: return new ColType(Kind.Bit);
                case MySqlDbType.Bit: return size == 1 ? new ColType(Kind.Bit) : new ColType(Kind.Int, 8);
                case MySqlDbType.Byte: case MySqlDbType.UByte: return new ColType(Kind.Int, 1);
                case MySqlDbType.Int16: return new ColType(Kind.Int, 2);
                case MySqlDbType.UInt16: case MySqlDbType.Int24: case MySqlDbType.UInt24: case MySqlDbType.Int32: case MySqlDbType.Year: return new ColType(Kind.Int, 4);
                case MySqlDbType.UInt32: case MySqlDbType.Int64: case MySqlDbType.UInt64: return new ColType(Kind.Int, expr ? 4 : 8);
                case MySqlDbType.Decimal: case MySqlDbType.NewDecimal:
                    int scale = c.NumericScale ?? 0, prec = Math.Clamp(c.NumericPrecision ?? 18, 1, 38);
                    return expr && scale == 0 ? new ColType(Kind.Int, 4) : new ColType(Kind.Dec, prec: (byte)prec, scale: (byte)Math.Min(scale, prec));
                case MySqlDbType.Float: return new ColType(Kind.Float, 4);
                case MySqlDbType.Double: return new ColType(Kind.Float, 8);
                case MySqlDbType.Date: case MySqlDbType.Newdate: case MySqlDbType.DateTime: case MySqlDbType.Timestamp: return new ColType(Kind.DateTime);
                case MySqlDbType.TinyBlob: case MySqlDbType.MediumBlob: case MySqlDbType.LongBlob: case MySqlDbType.Blob:
                case MySqlDbType.Binary: case MySqlDbType.VarBinary: case MySqlDbType.Geometry: return ColType.VarBinary(size);
                case MySqlDbType.Null: return new ColType(Kind.Int, 4);
                default: return ColType.NVarChar(size);
            }
        }

        // ---- RPC ----------------------------------------------------------------------------------

        void Rpc(byte[] data)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            while (r.Remaining > 0 && !attention)
            {
                int nl = r.UShort(), procId = 0;
                string name = "";
                if (nl == 0xFFFF) procId = r.UShort(); else name = r.Unicode(nl * 2);
                r.UShort(); // option flags
                var prms = new List<RpcParam>();
                while (r.Remaining > 0 && r.Peek() != 0x80 && r.Peek() < 0xFE) prms.Add(RpcParam.Read(r));
                bool more = r.Remaining > 0;
                if (more) r.Byte();
                int status;
                // Only ProcID 10 (sp_executesql) is recognised by number. Any other numbered
                // system procedure leaves name empty, so CallProc fails it with error 2812, where
                // SQL Server would run it.
                try { status = (procId == 10 ? ExecuteSql(prms) : CallProc(name, prms)) ? 0 : Tok.DoneError; }
                catch (MySqlException e) { if (!attention) SqlError(e, name); status = Tok.DoneError; }
                if (attention) return;
                Pre();
                w.Byte(Tok.DoneProc); w.UShort(status | (more ? Tok.DoneMore : 0)); w.UShort(0xE0); w.Long(0);
            }
        }

        // sp_executesql @stmt, @params, values...: the values are bound as MySqlConnector @name parameters.
        bool ExecuteSql(List<RpcParam> prms)
        {
            var saved = (fmtOnly, browse); // SET options inside sp_executesql end with it
            // The @params declaration in prms[1] is skipped. Values are bound as they arrived, and
            // the declared parameter types are never applied as SQL Server would apply them.
            bool ok = RunBatch(prms[0].Value as string ?? "", prms.Skip(2).ToList(), Tok.DoneInProc);
            (fmtOnly, browse) = saved;
            return ok;
        }

        object[] SelectVars(List<string> vars)
        {
            var vals = new object[vars.Count];
            if (vars.Count == 0) return vals;
            using var cmd = new MySqlCommand("SELECT " + string.Join(", ", vars), my);
            using var rdr = cmd.ExecuteReader();
            if (rdr.Read()) for (int i = 0; i < vars.Count; i++) vals[i] = rdr.IsDBNull(i) ? null : rdr.GetValue(i);
            return vals;
        }

        // A stored procedure by name -> CALL name(...) with the client's parameters matched by name.
        bool CallProc(string proc, List<RpcParam> prms)
        {
            var plist = new List<(string name, string mode)>();
            string routine = null;
            using (var q = new MySqlCommand("SELECT r.ROUTINE_NAME, p.PARAMETER_NAME, p.PARAMETER_MODE FROM information_schema.ROUTINES r " +
                "LEFT JOIN information_schema.PARAMETERS p ON p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA AND p.SPECIFIC_NAME = r.ROUTINE_NAME AND p.ROUTINE_TYPE = 'PROCEDURE' " +
                "WHERE r.ROUTINE_SCHEMA = DATABASE() AND r.ROUTINE_NAME = @__name AND r.ROUTINE_TYPE = 'PROCEDURE' ORDER BY p.ORDINAL_POSITION", my))
            {
                q.Parameters.AddWithValue("@__name", proc);
                using var rdr = q.ExecuteReader();
                while (rdr.Read())
                {
                    routine = rdr.GetString(0);
                    if (!rdr.IsDBNull(1)) plist.Add((rdr.GetString(1), rdr.GetString(2)));
                }
            }
            if (routine == null) { Error(2812, 16, 62, $"Could not find stored procedure '{proc}'."); return false; }

            var used = new HashSet<RpcParam>();
            var args = new List<string>();
            var binds = new List<RpcParam>();
            var sets = new List<string>();
            var outVars = new List<(RpcParam p, string var)>();
            string rv = null;
            for (int k = 0; k < plist.Count; k++)
            {
                var (pn, mode) = plist[k];
                if (mode != "IN" && pn.Equals("RETURN_VALUE", StringComparison.OrdinalIgnoreCase)) { rv = "@__rv"; args.Add(rv); sets.Add(rv + " = NULL"); continue; }
                var cp = prms.FirstOrDefault(p => !used.Contains(p) && (p.Bare.Equals(pn, StringComparison.OrdinalIgnoreCase) || ("p_" + p.Bare).Equals(pn, StringComparison.OrdinalIgnoreCase)));
                string pv = "@__p" + k;
                if (cp != null) { used.Add(cp); binds.Add(new RpcParam { Name = pv, Value = cp.Value }); }
                if (mode == "IN") { args.Add(cp != null ? pv : "NULL"); continue; }
                string v = "@__o" + k;
                args.Add(v);
                sets.Add($"{v} = {(cp != null && mode == "INOUT" ? pv : "NULL")}");
                if (cp != null) outVars.Add((cp, v));
            }
            var extra = prms.FirstOrDefault(p => !used.Contains(p));
            if (extra != null) { Error(8145, 16, 1, $"{extra.Name} is not a parameter for procedure {proc}.", proc); return false; }

            if (sets.Count > 0) { Exec("SET " + string.Join(", ", sets), binds, Tok.DoneInProc, "SET"); pending = null; }
            try { Exec($"CALL `{routine}`({string.Join(", ", args)})", binds, Tok.DoneInProc, "CALL"); }
            catch (MySqlException e) { if (!attention) SqlError(e, routine); return false; }
            if (attention) return false;
            var vars = outVars.Select(o => o.var).ToList();
            if (rv != null) vars.Add(rv);
            var vals = SelectVars(vars);
            Pre();
            w.Byte(Tok.ReturnStatus);
            w.Int(rv != null && vals[^1] != null ? Convert.ToInt32(vals[^1]) : 0);
            foreach (var p in prms.Where(p => p.Output))
            {
                int i = outVars.FindIndex(o => o.p == p);
                ReturnValue(prms.IndexOf(p), p, i >= 0 ? vals[i] : p.Value);
            }
            return true;
        }

        void ReturnValue(int ordinal, RpcParam p, object value)
        {
            Pre();
            var t = p.OutType();
            w.Byte(Tok.ReturnValue); w.UShort(ordinal); w.BVarChar(p.Name); w.Byte(1); w.Int(0); w.UShort(1);
            t.WriteInfo(w);
            t.WriteValue(w, value);
        }

        // ---- transactions ---------------------------------------------------------------------------

        void Tm(byte[] data)
        {
            var r = new TdsReader(data);
            r.SkipAllHeaders();
            int type = r.UShort();
            try
            {
                switch (type)
                {
                    case 5: Begin(r.Byte()); break;
                    case 7: Commit(); break;
                    case 8: Rollback(); break;
                    // Any transaction manager request other than begin, commit and rollback ends
                    // here with error 50000. SQL Server accepts such requests, for example a
                    // savepoint or a distributed transaction.
                    default:
                        Error(50000, 16, 1, "Distributed transactions are not supported by the SQL Server stand-in.");
                        Pend(Tok.Done, Tok.DoneError, 0, 0);
                        return;
                }
                Pend(Tok.Done, 0, 0, 0);
            }
            catch (MySqlException e) { SqlError(e); Pend(Tok.Done, Tok.DoneError, 0, 0); }
        }

        // SqlConnection.BeginTransaction asks for ReadCommitted (2), the session's level; a
        // System.Transactions transaction (the COM+ stand-in's) for Serializable (4).
        void Begin(int iso)
        {
            // Only Serializable changes the level, and MariaDB's SET TRANSACTION without SESSION
            // lasts for the next transaction only. Any other requested level, such as
            // RepeatableRead, runs at the session's READ COMMITTED instead of the level asked for.
            if (iso == 4) Sql("SET TRANSACTION ISOLATION LEVEL SERIALIZABLE");
            Sql("START TRANSACTION");
            inTran = true;
            txDesc = BitConverter.GetBytes(((long)spid << 32) + ++txNum);
            EnvChangeBytes(8, txDesc, None);
        }

        void Commit()
        {
            // With no transaction open, COMMIT still goes to MariaDB and the request ends in a
            // plain DONE with no error. SQL Server would report that the COMMIT has no matching
            // BEGIN TRANSACTION.
            Sql("COMMIT");
            if (!inTran) return;
            inTran = false;
            EnvChangeBytes(9, None, txDesc);
        }

        void Rollback()
        {
            Sql("ROLLBACK");
            if (!inTran) return;
            inTran = false;
            EnvChangeBytes(10, None, txDesc);
        }

        void Sql(string sql)
        {
            Program.Log($"[{spid}] {sql}");
            using var cmd = new MySqlCommand(sql, my);
            cmd.ExecuteNonQuery();
        }

        // ---- tokens -----------------------------------------------------------------------------

        // Each statement's DONE is held back until it is known whether more tokens follow (DONE_MORE).
        void Pend(byte tok, int status, int cmd, long count) { Pre(); pending = (tok, status, cmd, count); }
        void Pre() => FlushPending(false);
        void FlushPending(bool final)
        {
            if (pending is not { } p) return;
            pending = null;
            w.Byte(p.tok); w.UShort(p.status | (final ? 0 : Tok.DoneMore)); w.UShort(p.cmd); w.Long(p.count);
        }

        void Message(byte tok, int number, int cls, int state, string text, string proc)
        {
            Pre();
            w.Byte(tok);
            int s = w.BeginLen();
            // The message's line number is always 1, whatever statement raised it. The text is
            // MariaDB's own message rather than SQL Server's wording.
            w.Int(number); w.Byte(state); w.Byte(cls); w.USVarChar(text); w.BVarChar(Program.ServerName); w.BVarChar(proc); w.Int(1);
            w.EndLen(s);
        }

        void Error(int number, int cls, int state, string text, string proc = "")
        {
            Program.Log($"[{spid}] error {number}: {text}");
            Message(Tok.Error, number, cls, state, text, proc);
        }

        void Info(int number, int state, string text) => Message(Tok.Info, number, 0, state, text, "");

        // MariaDB error -> SQL Server error number where the code checks it; SIGNAL ... SET MYSQL_ERRNO
        // = 50000 or more passes that number through.
        void SqlError(MySqlException e, string proc = "")
        {
            var (num, cls) = e.Number switch
            {
                1062 => (2627, 14), 1451 or 1452 or 1216 or 1217 => (547, 16), 1146 => (208, 16), 1054 => (207, 16), 1064 => (102, 15),
                1048 or 1364 => (515, 16), 1406 => (8152, 16), 1366 or 1292 => (245, 16), 1305 => (2812, 16), 1049 => (911, 16),
                1213 => (1205, 13), 1205 => (1222, 16), >= 50000 => (e.Number, 16), _ => (50000, 16),
            };
            Error(num, cls, 1, e.Message, proc);
        }

        void EnvChange(int type, string nv, string ov)
        {
            Pre();
            w.Byte(Tok.EnvChange);
            int s = w.BeginLen();
            w.Byte(type); w.BVarChar(nv); w.BVarChar(ov);
            w.EndLen(s);
        }

        void EnvChangeBytes(int type, byte[] nv, byte[] ov)
        {
            Pre();
            w.Byte(Tok.EnvChange);
            int s = w.BeginLen();
            w.Byte(type); w.BVarByte(nv); w.BVarByte(ov);
            w.EndLen(s);
        }
    }
}
