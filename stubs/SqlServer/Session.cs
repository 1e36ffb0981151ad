// Stands in for SQL Server: one client connection. Logs the client in to one PostgreSQL database per SQL Server
// database, runs its SQL batches and sp_executesql calls there and answers with TDS tokens and SQL Server's
// error numbers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStandIn
{
    class SqlServerError : Exception
    {
        public readonly int Number;
        public readonly int Number2;
        public readonly string Message2;
        public SqlServerError(int number, string message, int number2 = 0, string message2 = null) : base(message)
        {
            Number = number; Number2 = number2; Message2 = message2;
        }
    }

    class Session
    {
        readonly TcpClient client;
        readonly string pgBase;
        TdsStream tds;
        string loginDatabase = "master", database = "master", user = "";
        NpgsqlConnection pg;
        bool noCount, fmtOnly, browse;
        readonly HashSet<string> nameless = new HashSet<string>();
        readonly Dictionary<uint, Dictionary<int, BaseColumn>> declared = new Dictionary<uint, Dictionary<int, BaseColumn>>();

        public Session(TcpClient c, string pgConnection) { client = c; pgBase = pgConnection; }

        public void Run()
        {
            try
            {
                tds = new TdsStream(client.GetStream());
                while (true)
                {
                    byte[] payload;
                    bool reset;
                    int type = tds.Read(out payload, out reset);
                    if (type < 0) break;
                    if (reset) Reset();
                    switch (type)
                    {
                        case 0x12: tds.Send(0x04, PreLogin()); break;
                        case 0x10: if (!Login(payload)) return; break;
                        case 0x01: Batch(payload); break;
                        case 0x03: Rpc(payload); break;
                        case 0x06:
                            {
                                var t = new Tokens();
                                t.Done(0xFD, Tokens.DoneAttn, 0, 0);
                                tds.Send(0x04, t.ToArray());
                                break;
                            }
                        default:
                            {
                                var t = new Tokens();
                                t.Error(40000, 1, 16, "Request type 0x" + type.ToString("X2") + " is not supported here.");
                                t.Done(0xFD, Tokens.DoneError, 0, 0);
                                tds.Send(0x04, t.ToArray());
                                break;
                            }
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally
            {
                if (pg != null) pg.Dispose();
                client.Close();
            }
        }

        static byte[] PreLogin()
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, MARS; then the terminator and the data.
            byte[] version = { 10, 50, 0x06, 0x40, 0, 0 };
            var options = new List<KeyValuePair<byte, byte[]>>
            {
                new KeyValuePair<byte, byte[]>(0, version),
                new KeyValuePair<byte, byte[]>(1, new byte[] { 2 }),
                new KeyValuePair<byte, byte[]>(2, new byte[] { 0 }),
                new KeyValuePair<byte, byte[]>(4, new byte[] { 0 }),
            };
            var head = new MemoryStream();
            var data = new MemoryStream();
            int offset = options.Count * 5 + 1;
            foreach (var o in options)
            {
                head.WriteByte(o.Key);
                head.WriteByte((byte)((offset + data.Length) >> 8)); head.WriteByte((byte)(offset + data.Length));
                head.WriteByte((byte)(o.Value.Length >> 8)); head.WriteByte((byte)o.Value.Length);
                data.Write(o.Value, 0, o.Value.Length);
            }
            head.WriteByte(0xFF);
            data.WriteTo(head);
            return head.ToArray();
        }

        static string LoginString(byte[] p, int at)
        {
            int offset = BitConverter.ToUInt16(p, at), length = BitConverter.ToUInt16(p, at + 2);
            return Encoding.Unicode.GetString(p, offset, length * 2);
        }

        bool Login(byte[] p)
        {
            int packetSize = BitConverter.ToInt32(p, 8);
            user = LoginString(p, 40);
            string db = LoginString(p, 68);
            if (db.Length > 0) loginDatabase = db;
            if (Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TRACE") != null)
                Console.Error.WriteLine("login: user '" + user + "', database '" + loginDatabase + "', packet size " + packetSize);
            var t = new Tokens();
            try
            {
                Connect(loginDatabase);
            }
            catch (SqlServerError)
            {
                t.Error(4060, 1, 11, "Cannot open database \"" + loginDatabase + "\" requested by the login. The login failed.");
                t.Error(18456, 1, 14, "Login failed for user '" + user + "'.");
                t.Done(0xFD, Tokens.DoneError, 0, 0);
                tds.Send(0x04, t.ToArray());
                return false;
            }
            t.EnvChange(1, database, "master");
            t.CollationChange();
            t.LoginAck();
            if (packetSize >= 512 && packetSize <= 32767)
            {
                t.EnvChange(4, packetSize.ToString(), "4096");
            }
            t.Done(0xFD, 0, 0, 0);
            tds.Send(0x04, t.ToArray());
            if (packetSize >= 512 && packetSize <= 32767) tds.PacketSize = packetSize;
            return true;
        }

        void Reset()
        {
            noCount = fmtOnly = browse = false;
            if (!string.Equals(database, loginDatabase, StringComparison.OrdinalIgnoreCase) || pg == null || pg.State != System.Data.ConnectionState.Open)
            {
                try { Connect(loginDatabase); } catch (SqlServerError) { }
            }
        }

        // ---- PostgreSQL side -------------------------------------------------------------------

        static string PgName(string db)
        {
            return db.Equals("master", StringComparison.OrdinalIgnoreCase) ? "postgres" : db.ToLowerInvariant();
        }

        string ConnectionString(string db, bool pooling)
        {
            var b = new NpgsqlConnectionStringBuilder(pgBase) { Database = PgName(db), Pooling = pooling, Options = "-c datestyle=ISO,MDY", CommandTimeout = 0 };
            return b.ConnectionString;
        }

        NpgsqlConnection Maintenance()
        {
            var c = new NpgsqlConnection(ConnectionString("master", true));
            c.Open();
            return c;
        }

        /// <summary>The data files recorded for a database, or null when PostgreSQL has no such database.</summary>
        string[] DatabaseFiles(NpgsqlConnection m, string db)
        {
            using (var cmd = new NpgsqlCommand("SELECT coalesce(shobj_description(oid, 'pg_database'), '') FROM pg_database WHERE datname = @n", m))
            {
                cmd.Parameters.AddWithValue("n", PgName(db));
                object o = cmd.ExecuteScalar();
                if (o == null) return null;
                return ((string)o).Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            }
        }

        void Connect(string db)
        {
            if (!db.Equals("master", StringComparison.OrdinalIgnoreCase))
            {
                using (var m = Maintenance())
                {
                    string[] files = DatabaseFiles(m, db);
                    // As in SQL Server, a database whose primary data file is gone cannot be opened.
                    if (files == null || (files.Length > 0 && !File.Exists(files[0])))
                        throw new SqlServerError(911, "Database '" + db + "' does not exist. Make sure that the name is entered correctly.");
                }
            }
            // One PostgreSQL connection for the life of the session, as SQL Server has one for each login.
            var c = new NpgsqlConnection(ConnectionString(db, false));
            c.Open();
            if (pg != null) pg.Dispose();
            pg = c;
            database = db;
            declared.Clear();
        }

        // ---- Requests --------------------------------------------------------------------------

        void Batch(byte[] p)
        {
            int headers = BitConverter.ToInt32(p, 0);
            string sql = Encoding.Unicode.GetString(p, headers, p.Length - headers);
            var t = new Tokens();
            Execute(sql, new List<NpgsqlParameter>(), t, false);
            t.Done(0xFD, 0, 0, 0);
            tds.Send(0x04, t.ToArray());
        }

        void Rpc(byte[] p)
        {
            int headers = BitConverter.ToInt32(p, 0);
            var r = new RpcReader(p, headers);
            var t = new Tokens();
            ushort nameLength = r.ReadUShort();
            string proc = nameLength == 0xFFFF ? (r.ReadUShort() == 10 ? "sp_executesql" : "?") : r.ReadChars(nameLength);
            r.ReadUShort();
            var values = new List<KeyValuePair<string, object>>();
            var types = new List<string>();
            while (r.More && r.PeekByte() != 0x80 && r.PeekByte() != 0xFF && r.PeekByte() != 0xFE)
            {
                string name = r.ReadChars(r.ReadByte());
                r.ReadByte();
                string type;
                object v = r.ReadValue(out type);
                values.Add(new KeyValuePair<string, object>(name, v));
                types.Add(type);
            }
            bool ok = true;
            if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0)
            {
                t.Error(2812, 62, 16, "Could not find stored procedure '" + proc + "'.");
                ok = false;
            }
            else
            {
                var parameters = new List<NpgsqlParameter>();
                for (int i = 2; i < values.Count; i++)
                    parameters.Add(Parameter(values[i].Key, values[i].Value, types[i]));
                // As in SQL Server, SET options changed inside sp_executesql last only until it returns.
                bool savedNoCount = noCount, savedFmtOnly = fmtOnly, savedBrowse = browse;
                ok = Execute(Convert.ToString(values[0].Value), parameters, t, true);
                noCount = savedNoCount; fmtOnly = savedFmtOnly; browse = savedBrowse;
                t.ReturnStatus(ok ? 0 : 1);
            }
            t.Done(0xFE, (ushort)(ok ? 0 : Tokens.DoneError), 0, 0);
            tds.Send(0x04, t.ToArray());
        }

        static NpgsqlParameter Parameter(string name, object value, string type)
        {
            var p = new NpgsqlParameter { ParameterName = name, Value = value };
            switch (type)
            {
                case "int": case "smallint": case "tinyint": p.NpgsqlDbType = NpgsqlDbType.Integer; break;
                case "bigint": p.NpgsqlDbType = NpgsqlDbType.Bigint; break;
                case "bit": p.NpgsqlDbType = NpgsqlDbType.Boolean; break;
                case "float": case "real": p.NpgsqlDbType = NpgsqlDbType.Double; break;
                case "decimal": p.NpgsqlDbType = NpgsqlDbType.Numeric; break;
                case "datetime": p.NpgsqlDbType = NpgsqlDbType.Timestamp; break;
                // Text goes untyped, so PostgreSQL converts it to the column's type as SQL Server does.
                default: p.NpgsqlDbType = NpgsqlDbType.Unknown; break;
            }
            return p;
        }

        /// <summary>Runs every statement of the batch; false when one failed (its error is in t).</summary>
        bool Execute(string sql, List<NpgsqlParameter> parameters, Tokens t, bool rpc)
        {
            bool retried = false;
            if (Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TRACE") != null) Console.Error.WriteLine((rpc ? "rpc: " : "batch: ") + sql);
            List<Tok> toks = Lexer.Lex(sql);
            var spelling = new Dictionary<string, string>();
            nameless.Clear();
            var aliases = new HashSet<string>();
            var sig = Lexer.Sig(toks);
            for (int i = 0; i < sig.Count; i++)
            {
                Tok k = sig[i];
                if (!k.IsIdent) continue;
                string lower = k.V.ToLowerInvariant();
                if (!spelling.ContainsKey(lower)) spelling[lower] = k.V;
                if (i > 0 && sig[i - 1].Is("AS")) aliases.Add(lower);
                // A function call without an alias gives SQL Server's nameless column.
                else if (k.K == T.Word && i + 1 < sig.Count && sig[i + 1].IsSym("(")) nameless.Add(lower);
            }
            nameless.ExceptWith(aliases);
            List<List<Tok>> statements = Lexer.Split(toks);
            for (int n = 0; n < statements.Count; n++)
            {
                try
                {
                    Statement(statements[n], parameters, t, rpc, spelling);
                }
                catch (SqlServerError e)
                {
                    t.Error(e.Number, 1, 16, e.Message);
                    if (e.Number2 != 0) t.Error(e.Number2, 1, 16, e.Message2);
                    Console.Error.WriteLine("error " + e.Number + ": " + e.Message + "\n  in: " + sql);
                    return false;
                }
                catch (NpgsqlException e) when (Broken(e) && n == 0 && !retried)
                {
                    // The PostgreSQL connection of this pooled session was ended (its database was dropped and
                    // made again): a new one takes over before anything of the batch ran.
                    retried = true;
                    try { Connect(database); } catch (SqlServerError) { }
                    n--;
                }
                catch (PostgresException e)
                {
                    int number;
                    string message = Errors.Map(e, spelling, out number);
                    t.Error(number, 1, 16, message);
                    Console.Error.WriteLine("error " + number + ": " + message + " (" + e.SqlState + " " + e.MessageText + ")\n  in: " + sql);
                    return false;
                }
                catch (NpgsqlException e)
                {
                    t.Error(50000, 1, 16, e.Message);
                    Console.Error.WriteLine(e);
                    try { if (Broken(e)) Connect(database); } catch (Exception) { }
                    return false;
                }
            }
            return true;
        }

        bool Broken(NpgsqlException e)
        {
            var p = e as PostgresException;
            return (p != null && p.SqlState.StartsWith("57P")) || (p == null && pg.FullState != System.Data.ConnectionState.Open);
        }

        void Done(Tokens t, bool rpc, ushort cmd, long count, bool counted)
        {
            ushort status = (ushort)(Tokens.DoneMore | (counted && !noCount ? Tokens.DoneCount : 0));
            t.Done(rpc ? (byte)0xFF : (byte)0xFD, status, cmd, counted ? count : 0);
        }

        void Statement(List<Tok> statement, List<NpgsqlParameter> parameters, Tokens t, bool rpc, Dictionary<string, string> spelling)
        {
            List<Tok> sig = Lexer.Sig(statement);
            string first = sig[0].K == T.Word ? sig[0].V.ToUpperInvariant() : "";
            string second = sig.Count > 1 && sig[1].K == T.Word ? sig[1].V.ToUpperInvariant() : "";
            if (first == "SET")
            {
                bool on = sig.Count > 2 && sig[sig.Count - 1].Is("ON");
                if (second == "NOCOUNT") noCount = on;
                else if (second == "FMTONLY") fmtOnly = on;
                else if (second == "NO_BROWSETABLE") browse = on;
                // IDENTITY_INSERT: identity columns take explicit values here anyway (see Insert); other SET
                // options keep PostgreSQL's behaviour.
                Done(t, rpc, 0, 0, false);
                return;
            }
            if (first == "USE")
            {
                if (!fmtOnly)
                {
                    string old = database;
                    Connect(sig[1].V);
                    t.EnvChange(1, database, old);
                }
                Done(t, rpc, 0, 0, false);
                return;
            }
            if (first == "CREATE" && second == "DATABASE") { if (!fmtOnly) CreateDatabase(sig); Done(t, rpc, 0, 0, false); return; }
            if (first == "DROP" && second == "DATABASE") { if (!fmtOnly) DropDatabase(sig); Done(t, rpc, 0, 0, false); return; }
            if (first == "ALTER" && second == "DATABASE") { Done(t, rpc, 0, 0, false); return; }
            if (first == "CREATE" && second == "TABLE") { if (!fmtOnly) NonQuery(CreateTable(sig), null); Done(t, rpc, 0, 0, false); return; }
            if (first == "ALTER" && second == "TABLE") { if (!fmtOnly) NonQuery(AlterTable(sig), null); Done(t, rpc, 0, 0, false); return; }
            if (first == "INSERT") { Insert(sig, statement, parameters, t, rpc); return; }
            ushort cmd = first == "SELECT" ? Tokens.CmdSelect : first == "UPDATE" ? Tokens.CmdUpdate : first == "DELETE" ? Tokens.CmdDelete : (ushort)0;
            if (fmtOnly && cmd != Tokens.CmdSelect) { Done(t, rpc, 0, 0, false); return; }
            Run(Translate.Tokens(statement), parameters, t, rpc, cmd, spelling);
        }

        int NonQuery(string sql, List<NpgsqlParameter> parameters)
        {
            using (var cmd = new NpgsqlCommand(sql, pg))
            {
                if (parameters != null) foreach (var p in parameters) cmd.Parameters.Add(p.Clone());
                return cmd.ExecuteNonQuery();
            }
        }

        void Run(string sql, List<NpgsqlParameter> parameters, Tokens t, bool rpc, ushort cmdKind, Dictionary<string, string> spelling)
        {
            using (var cmd = new NpgsqlCommand(sql, pg))
            {
                foreach (var p in parameters)
                    if (sql.IndexOf(p.ParameterName, StringComparison.OrdinalIgnoreCase) >= 0) cmd.Parameters.Add(p.Clone());
                var results = new List<KeyValuePair<List<Column>, List<object[]>>>();
                var oids = new List<List<KeyValuePair<uint, int>>>();
                int affected;
                using (NpgsqlDataReader reader = cmd.ExecuteReader())
                {
                    do
                    {
                        if (reader.FieldCount == 0) continue;
                        var schema = reader.GetColumnSchema();
                        var cols = new List<Column>();
                        var where = new List<KeyValuePair<uint, int>>();
                        foreach (var s in schema)
                        {
                            cols.Add(Describe(s));
                            where.Add(new KeyValuePair<uint, int>(s.TableOID, s.ColumnAttributeNumber ?? 0));
                        }
                        var rows = new List<object[]>();
                        while (!fmtOnly && reader.Read())
                        {
                            var row = new object[reader.FieldCount];
                            reader.GetValues(row);
                            rows.Add(row);
                        }
                        results.Add(new KeyValuePair<List<Column>, List<object[]>>(cols, rows));
                        oids.Add(where);
                    } while (reader.NextResult());
                    affected = reader.RecordsAffected;
                }
                if (results.Count == 0)
                {
                    Done(t, rpc, cmdKind, affected, cmdKind != 0);
                    return;
                }
                for (int r = 0; r < results.Count; r++)
                {
                    List<Column> cols = results[r].Key;
                    List<object[]> rows = results[r].Value;
                    var tableNames = new List<string>();
                    for (int i = 0; i < cols.Count; i++)
                    {
                        uint oid = oids[r][i].Key;
                        int att = oids[r][i].Value;
                        Column c = cols[i];
                        string baseName = c.Name;
                        if (oid != 0 && att > 0)
                        {
                            Dictionary<int, BaseColumn> names = Declared(oid);
                            if (!names.ContainsKey(att)) { declared.Remove(oid); names = Declared(oid); }
                            BaseColumn b = names[att];
                            baseName = b.Name;
                            c.Nullable = b.Nullable;
                            c.Identity = b.Identity;
                            c.Key = b.Key;
                            string table = names[0].Name;
                            int idx = tableNames.IndexOf(table);
                            if (idx < 0) { tableNames.Add(table); idx = tableNames.Count - 1; }
                            c.TableNum = idx + 1;
                            c.Updatable = !c.Identity;
                        }
                        if (c.Name == "?column?") c.Name = "";
                        else if (oid != 0 && att > 0 && baseName.Equals(c.Name, StringComparison.OrdinalIgnoreCase)) c.Name = baseName;
                        else
                        {
                            string s;
                            if (oid == 0 && nameless.Contains(c.Name)) c.Name = "";
                            else if (spelling.TryGetValue(c.Name, out s)) c.Name = s;
                            if (oid != 0 && att > 0) c.BaseName = baseName;
                        }
                        Fit(c, rows, i);
                    }
                    t.ColMetadata(cols);
                    if (browse && tableNames.Count > 0)
                    {
                        t.TabName(tableNames);
                        t.ColInfo(cols);
                    }
                    foreach (object[] row in rows) t.Row(cols, row);
                    Done(t, rpc, Tokens.CmdSelect, rows.Count, true);
                }
            }
        }

        static Column Describe(Npgsql.Schema.NpgsqlDbColumn s)
        {
            var c = new Column
            {
                Name = s.ColumnName,
            };
            switch (s.DataTypeName)
            {
                case "integer": c.Kind = Kind.Int; break;
                case "bigint": c.Kind = Kind.BigInt; break;
                case "smallint": c.Kind = Kind.SmallInt; break;
                case "boolean": c.Kind = Kind.Bit; break;
                case "double precision": c.Kind = Kind.Float; break;
                case "real": c.Kind = Kind.Real; break;
                case "numeric":
                    c.Kind = Kind.Decimal;
                    c.Precision = s.NumericPrecision ?? 0;
                    c.Scale = s.NumericScale ?? 0;
                    break;
                case "timestamp without time zone": case "timestamp with time zone": case "date": c.Kind = Kind.DateTime; break;
                default:
                    int size = s.ColumnSize ?? -1;
                    if (size > 0 && size <= 4000) { c.Kind = Kind.NVarChar; c.MaxChars = size; }
                    else c.Kind = Kind.NVarCharMax;
                    break;
            }
            return c;
        }

        /// <summary>Types that PostgreSQL leaves open get SQL Server's: COUNT(*) is an int, a bare numeric gets its scale.</summary>
        static void Fit(Column c, List<object[]> rows, int i)
        {
            if (c.Kind == Kind.BigInt && c.TableNum == 0 && rows.All(r => r[i] is DBNull || Math.Abs(Convert.ToInt64(r[i])) <= int.MaxValue))
                c.Kind = Kind.Int;
            if (c.Kind == Kind.Decimal && c.Precision == 0)
            {
                c.Precision = 38;
                c.Scale = rows.Where(r => !(r[i] is DBNull)).Select(r => (decimal.GetBits((decimal)r[i])[3] >> 16) & 0xFF).DefaultIfEmpty(0).Max();
            }
        }

        class BaseColumn { public string Name; public bool Nullable, Identity, Key; }

        /// <summary>A table's declared spelling (key 0) and its columns by attribute number: declared spelling (from
        /// the comments), nullability, identity and primary key.</summary>
        Dictionary<int, BaseColumn> Declared(uint oid)
        {
            Dictionary<int, BaseColumn> names;
            if (declared.TryGetValue(oid, out names)) return names;
            names = new Dictionary<int, BaseColumn>();
            using (var cmd = new NpgsqlCommand("SELECT 0, coalesce(obj_description(c.oid, 'pg_class'), c.relname), true, false, false FROM pg_class c WHERE c.oid = @o " +
                "UNION ALL SELECT a.attnum, coalesce(col_description(a.attrelid, a.attnum), a.attname), NOT a.attnotnull, " +
                "coalesce(pg_get_expr(d.adbin, d.adrelid) LIKE 'nextval(%', false), " +
                "EXISTS (SELECT 1 FROM pg_index i WHERE i.indrelid = a.attrelid AND i.indisprimary AND a.attnum = ANY (i.indkey)) " +
                "FROM pg_attribute a LEFT JOIN pg_attrdef d ON d.adrelid = a.attrelid AND d.adnum = a.attnum WHERE a.attrelid = @o AND a.attnum > 0", pg))
            {
                cmd.Parameters.AddWithValue("o", NpgsqlDbType.Oid, oid);
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                        names[r.GetInt32(0)] = new BaseColumn { Name = r.GetString(1), Nullable = r.GetBoolean(2), Identity = r.GetBoolean(3), Key = r.GetBoolean(4) };
            }
            declared[oid] = names;
            return names;
        }

        // ---- Statements that need more than a token rewrite -----------------------------------

        static string TableOf(List<Tok> sig, ref int i)
        {
            // [schema .] name
            string name = sig[i].V;
            while (i + 2 < sig.Count && sig[i + 1].IsSym(".") && sig[i + 2].IsIdent) { i += 2; name = sig[i].V; }
            i++;
            return name;
        }

        string CreateTable(List<Tok> sig)
        {
            int i = 2;
            string table = TableOf(sig, ref i);
            int close = Translate.Close(sig, i);
            var sb = new StringBuilder();
            var defs = new List<string>();
            var comments = new StringBuilder("COMMENT ON TABLE " + Translate.Quote(table) + " IS " + Translate.Literal(table) + ";");
            var owned = new StringBuilder();
            foreach (List<Tok> def in Translate.SplitCommas(sig.GetRange(i + 1, close - i - 1)))
            {
                if (def[0].Is("CONSTRAINT") || def[0].Is("PRIMARY") || def[0].Is("UNIQUE") || def[0].Is("FOREIGN") || def[0].Is("CHECK"))
                {
                    defs.Add(Translate.Constraint(def));
                    continue;
                }
                defs.Add(ColumnDef(def, table, sb, comments, owned));
            }
            sb.Append("CREATE TABLE " + Translate.Quote(table) + " (" + string.Join(", ", defs) + ");");
            return sb.ToString() + owned + comments;
        }

        static string ColumnDef(List<Tok> def, string table, StringBuilder before, StringBuilder comments, StringBuilder owned)
        {
            string name, start, increment;
            bool identity;
            string text = Translate.ColumnDef(def, table, out name, out identity, out start, out increment);
            if (identity)
            {
                string seq = Translate.Quote(table + "_" + name + "_seq");
                before.Append("CREATE SEQUENCE IF NOT EXISTS " + seq + " START " + start + " INCREMENT " + increment + " MINVALUE " + (start.StartsWith("-") ? start : "1") + ";");
                owned.Append("ALTER SEQUENCE " + seq + " OWNED BY " + Translate.Quote(table) + "." + Translate.Quote(name) + ";");
            }
            comments.Append("COMMENT ON COLUMN " + Translate.Quote(table) + "." + Translate.Quote(name) + " IS " + Translate.Literal(name) + ";");
            return text;
        }

        string AlterTable(List<Tok> sig)
        {
            int i = 2;
            string table = TableOf(sig, ref i);
            var rest = sig.GetRange(i, sig.Count - i);
            if (rest.Count > 1 && (rest[0].Is("WITH")) && (rest[1].Is("CHECK") || rest[1].Is("NOCHECK"))) rest = rest.Skip(2).ToList();
            if (rest.Count > 0 && rest[0].Is("ADD") && !(rest.Count > 1 && (rest[1].Is("CONSTRAINT") || rest[1].Is("PRIMARY") || rest[1].Is("FOREIGN") || rest[1].Is("UNIQUE"))))
            {
                var before = new StringBuilder();
                var comments = new StringBuilder();
                var owned = new StringBuilder();
                var adds = Translate.SplitCommas(rest.Skip(1).ToList()).Select(d => "ADD COLUMN " + ColumnDef(d, table, before, comments, owned)).ToList();
                return before + "ALTER TABLE " + Translate.Quote(table) + " " + string.Join(", ", adds) + ";" + owned + comments;
            }
            if (rest.Count > 0 && rest[0].Is("ADD"))
                return "ALTER TABLE " + Translate.Quote(table) + " ADD " + Translate.Constraint(rest.Skip(1).ToList());
            return "ALTER TABLE " + Translate.Quote(table) + " " + Translate.Tokens(rest.SelectMany(x => new[] { x, new Tok { K = T.Space, Raw = " " } }).ToList());
        }

        /// <summary>Columns of a table in order, with the identity column marked; 208 when there is no such table.</summary>
        List<KeyValuePair<string, bool>> TableColumns(string table)
        {
            var list = new List<KeyValuePair<string, bool>>();
            using (var cmd = new NpgsqlCommand("SELECT a.attname, coalesce(pg_get_expr(d.adbin, d.adrelid) LIKE 'nextval(%', false) FROM pg_attribute a " +
                "LEFT JOIN pg_attrdef d ON d.adrelid = a.attrelid AND d.adnum = a.attnum " +
                "WHERE a.attrelid = to_regclass(@t) AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum", pg))
            {
                cmd.Parameters.AddWithValue("t", Translate.Quote(table));
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) list.Add(new KeyValuePair<string, bool>(r.GetString(0), r.GetBoolean(1)));
            }
            if (list.Count == 0) throw new SqlServerError(208, "Invalid object name '" + table + "'.");
            return list;
        }

        void Insert(List<Tok> sig, List<Tok> statement, List<NpgsqlParameter> parameters, Tokens t, bool rpc)
        {
            int i = 1;
            if (sig[i].Is("INTO")) i++;
            string table = TableOf(sig, ref i);
            List<KeyValuePair<string, bool>> columns = TableColumns(table);
            string identity = columns.Where(c => c.Value).Select(c => c.Key).FirstOrDefault();
            string sql;
            bool explicitIdentity = false;
            if (i < sig.Count && sig[i].IsSym("("))
            {
                int close = Translate.Close(sig, i);
                explicitIdentity = identity != null && sig.GetRange(i + 1, close - i - 1).Any(x => x.IsIdent && x.V.Equals(identity, StringComparison.OrdinalIgnoreCase));
                sql = Translate.Tokens(statement);
            }
            else
            {
                // As in SQL Server, an INSERT without a column list fills the columns in order, skipping the identity.
                int at = statement.IndexOf(sig[i]);
                string list = string.Join(", ", columns.Where(c => !c.Value).Select(c => Translate.Quote(c.Key)));
                sql = "INSERT INTO " + Translate.Quote(table) + " (" + list + ") " + Translate.Tokens(statement.GetRange(at, statement.Count - at));
            }
            if (fmtOnly) { Done(t, rpc, 0, 0, false); return; }
            var used = parameters.Where(p => sql.IndexOf(p.ParameterName, StringComparison.OrdinalIgnoreCase) >= 0).ToList();
            int rows = NonQuery(sql, used);
            if (explicitIdentity)
            {
                // The identity continues after the largest value given, as SQL Server's does.
                string seq = null;
                using (var cmd = new NpgsqlCommand("SELECT pg_get_serial_sequence(@t, @c)", pg))
                {
                    cmd.Parameters.AddWithValue("t", Translate.Quote(table));
                    cmd.Parameters.AddWithValue("c", identity);
                    seq = cmd.ExecuteScalar() as string;
                }
                if (seq != null)
                    NonQuery("SELECT setval('" + seq.Replace("'", "''") + "', m) FROM (SELECT max(" + Translate.Quote(identity) + ")::bigint AS m FROM " + Translate.Quote(table) +
                        ") x WHERE m IS NOT NULL AND m > (SELECT CASE WHEN is_called THEN last_value ELSE last_value - 1 END FROM " + seq + ")", null);
            }
            Done(t, rpc, Tokens.CmdInsert, rows, true);
        }

        static string MapPath(string path)
        {
            if (path.Length > 1 && path[1] == ':' && char.IsLetter(path[0])) path = path.Substring(2);
            return path.Replace('\\', '/');
        }

        void CreateDatabase(List<Tok> sig)
        {
            string db = sig[2].V;
            var files = new List<KeyValuePair<string, string>>();
            for (int i = 3; i + 2 < sig.Count; i++)
                if (sig[i].Is("FILENAME") && sig[i + 1].IsSym("=") && sig[i + 2].K == T.Str)
                    files.Add(new KeyValuePair<string, string>(sig[i + 2].V, MapPath(sig[i + 2].V)));
            using (var m = Maintenance())
            {
                if (DatabaseFiles(m, db) != null)
                    throw new SqlServerError(1801, "Database '" + db + "' already exists. Choose a different database name.");
                foreach (var f in files)
                {
                    string dir = Path.GetDirectoryName(f.Value);
                    if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
                        throw new SqlServerError(5123, "CREATE FILE encountered operating system error 3(The system cannot find the path specified.) while attempting to open or create the physical file '" + f.Key + "'.",
                            1802, "CREATE DATABASE failed. Some file names listed could not be created. Check related errors.");
                    if (File.Exists(f.Value))
                        throw new SqlServerError(5170, "Cannot create file '" + f.Key + "' because it already exists. Change the file path or the file name, and retry the operation.",
                            1802, "CREATE DATABASE failed. Some file names listed could not be created. Check related errors.");
                }
                using (var cmd = new NpgsqlCommand("CREATE DATABASE " + Translate.Quote(PgName(db)) + " TEMPLATE template0 ENCODING 'UTF8'", m)) cmd.ExecuteNonQuery();
                foreach (var f in files) File.WriteAllBytes(f.Value, new byte[0]);
                string list = string.Join("\n", files.Select(f => Path.GetFullPath(f.Value)));
                using (var cmd = new NpgsqlCommand("COMMENT ON DATABASE " + Translate.Quote(PgName(db)) + " IS " + Translate.Literal(list), m)) cmd.ExecuteNonQuery();
            }
        }

        void DropDatabase(List<Tok> sig)
        {
            string db = sig[2].V;
            using (var m = Maintenance())
            {
                string[] files = DatabaseFiles(m, db);
                if (files == null)
                    throw new SqlServerError(3701, "Cannot drop the database '" + db + "', because it does not exist or you do not have permission.");
                using (var cmd = new NpgsqlCommand("DROP DATABASE " + Translate.Quote(PgName(db)) + " WITH (FORCE)", m)) cmd.ExecuteNonQuery();
                foreach (string f in files) if (File.Exists(f)) File.Delete(f);
            }
        }
    }
}
