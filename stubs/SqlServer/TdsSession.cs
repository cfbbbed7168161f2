// Stands in for SQL Server: one client connection speaking TDS 7.2 (prelogin without encryption, login7, SQL batch,
// RPC with named parameters, result sets, DONE / DONEPROC / RETURNSTATUS, ERROR), each call handed on to MariaDB
// through MySqlConnector: a batch or sp_executesql as rewritten SQL text, any other RPC as CALL of the procedure of
// the same name, parameters matched by name.
using System.Globalization;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace SqlServer
{
    /// <summary>
    /// Serves one client connection on its own thread. Run reads each whole client message and
    /// dispatches it by TDS message type. The reply tokens go into a fresh buffer through the
    /// shared writer w, and Send then splits that buffer into packets. Batches and RPCs all run on
    /// the single MariaDB connection opened at login, so a request that arrives before a successful
    /// login has no connection to use.
    /// </summary>
    public class TdsSession
    {
        const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20, CmdSelect = 0xC1;
        // Chinese_PRC_CI_AS, so the client sends varchar values in code page 936
        static readonly byte[] Collation = { 0x04, 0x08, 0xD0, 0x00, 0x00 };
        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);
        readonly TcpClient client;
        readonly Stream net;
        readonly string mariaDb;
        MySqlConnection db;
        int packetSize = 4096;
        BinaryWriter w;
        // each procedure's parameter names in order, read from information_schema once per connection
        readonly Dictionary<string, List<string>> parameterNames = new Dictionary<string, List<string>>();

        public TdsSession(TcpClient client, string mariaDb)
        {
            this.client = client;
            net = client.GetStream();
            this.mariaDb = mariaDb;
        }

        public void Run()
        {
            try
            {
                byte type;
                byte[] data;
                while ((data = Receive(out type)) != null)
                {
                    var buf = new MemoryStream();
                    w = new BinaryWriter(buf);
                    try
                    {
                        if (type == 0x12) PreLogin();
                        else if (type == 0x10) Login(data);
                        else if (type == 0x01) Execute(Encoding.Unicode.GetString(data, BitConverter.ToInt32(data, 0), data.Length - BitConverter.ToInt32(data, 0)), new List<KeyValuePair<string, object>>(), false);
                        else if (type == 0x03) Rpc(data);
                        else if (type == 0x06) DoneToken(Done, DoneAttn, 0, 0);
                        else throw new NotSupportedException("TDS message type " + type);
                    }
                    catch (Exception e) when (e is not IOException)
                    {
                        Error(50000, e.Message);
                        DoneToken(Done, DoneError, 0, 0);
                    }
                    Send(buf.ToArray());
                }
            }
            catch (Exception) { }
            finally
            {
                db?.Dispose();
                client.Close();
            }
        }

        byte[] Receive(out byte type)
        {
            var msg = new MemoryStream();
            var h = new byte[8];
            type = 0;
            while (true)
            {
                if (!ReadFull(h)) return null;
                type = h[0];
                var body = new byte[(h[2] << 8 | h[3]) - 8];
                if (!ReadFull(body)) return null;
                msg.Write(body);
                if ((h[1] & 1) != 0) return msg.ToArray();
            }
        }

        bool ReadFull(byte[] b)
        {
            for (int off = 0, n; off < b.Length; off += n)
                if ((n = net.Read(b, off, b.Length - off)) <= 0) return false;
            return true;
        }

        // a tabular response, cut into packets of the agreed size
        void Send(byte[] data)
        {
            int off = 0;
            byte id = 1;
            do
            {
                int n = Math.Min(packetSize - 8, data.Length - off);
                net.Write(new byte[] { 0x04, (byte)(off + n >= data.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 });
                net.Write(data, off, n);
                off += n;
            } while (off < data.Length);
            net.Flush();
        }

        void PreLogin()
        {
            // VERSION, ENCRYPTION = 2 (not supported), INSTOPT, MARS off; offsets and lengths big-endian
            byte[][] options = { new byte[] { 0, 9, 0, 0, 0, 0, 0 }, new byte[] { 1, 2 }, new byte[] { 2, 0 }, new byte[] { 4, 0 } };
            int off = options.Length * 5 + 1;
            foreach (var o in options)
            {
                w.Write(new byte[] { o[0], (byte)(off >> 8), (byte)off, 0, (byte)(o.Length - 1) });
                off += o.Length - 1;
            }
            w.Write((byte)0xFF);
            foreach (var o in options) w.Write(o, 1, o.Length - 1);
        }

        void Login(byte[] d)
        {
            // Unlike SQL Server, the login checks no user name or password. Only the packet size
            // and the database name are read, and every client uses the MariaDB account from the
            // settings.
            int size = BitConverter.ToInt32(d, 8);
            string database = Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, 68), BitConverter.ToUInt16(d, 70) * 2);
            try
            {
                var b = new MySqlConnectionStringBuilder(mariaDb) { Database = database, GuidFormat = MySqlGuidFormat.None };
                db = new MySqlConnection(b.ConnectionString);
                db.Open();
            }
            catch (Exception e)
            {
                Error(4060, "Cannot open database \"" + database + "\" requested by the login. " + e.Message, 11);
                DoneToken(Done, DoneError, 0, 0);
                return;
            }
            Token(0xE3, t => { t.Write((byte)1); BVarChar(t, database); BVarChar(t, "master"); });
            Token(0xE3, t => { t.Write((byte)7); t.Write((byte)5); t.Write(Collation); t.Write((byte)0); });
            packetSize = size >= 512 && size <= 32767 ? size : 4096;
            Token(0xE3, t => { t.Write((byte)4); BVarChar(t, packetSize.ToString()); BVarChar(t, "4096"); });
            Token(0xAD, t => { t.Write((byte)1); t.Write(new byte[] { 0x72, 0x09, 0x00, 0x02 }); BVarChar(t, "Microsoft SQL Server"); t.Write(new byte[] { 9, 0, 0, 0 }); });
            DoneToken(Done, 0, 0, 0);
        }

        void Rpc(byte[] d)
        {
            var r = new BinaryReader(new MemoryStream(d));
            r.BaseStream.Position = r.ReadInt32();
            int n = r.ReadUInt16();
            // A procedure sent by numeric id is recognised only for id 10, sp_executesql. Any
            // other id becomes the name sp_procid and is then CALLed like an ordinary procedure,
            // whereas SQL Server also accepts its other built-in procedure ids.
            string name = n == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "sp_procid") : Chars(r, n);
            r.ReadUInt16();
            var ps = new List<KeyValuePair<string, object>>();
            while (r.BaseStream.Position < d.Length)
            {
                string p = Chars(r, r.ReadByte()).TrimStart('@');
                r.ReadByte();
                ps.Add(new KeyValuePair<string, object>(p, ReadValue(r)));
            }
            if (name.ToLower() == "sp_executesql")
                Execute((string)ps[0].Value, ps.Skip(2).ToList(), true);
            else
                Call(name.Replace("[", "").Replace("]", "").Replace("dbo.", ""), ps);
        }

        // a procedure: CALL name(...) with its MariaDB parameters in order, each valued from the sent parameter of that name
        void Call(string name, List<KeyValuePair<string, object>> ps)
        {
            Run(() =>
            {
                if (!parameterNames.TryGetValue(name, out var names))
                {
                    names = new List<string>();
                    using (var q = new MySqlCommand("select parameter_name from information_schema.parameters where specific_schema=database() and specific_name=@n and routine_type='PROCEDURE' order by ordinal_position", db))
                    {
                        q.Parameters.AddWithValue("@n", name);
                        using (var rd = q.ExecuteReader())
                            while (rd.Read()) names.Add(rd.GetString(0));
                    }
                    parameterNames[name] = names;
                }
                var cmd = new MySqlCommand("CALL `" + name + "`(" + string.Join(",", names.Select((_, i) => "@p" + i)) + ")", db);
                for (int i = 0; i < names.Count; i++)
                    cmd.Parameters.AddWithValue("@p" + i, ps.FirstOrDefault(p => string.Equals(p.Key, names[i], StringComparison.OrdinalIgnoreCase)).Value ?? DBNull.Value);
                return cmd;
            }, true, 0xC5);
        }

        // SQL text (a batch, or sp_executesql's statement with its parameters)
        void Execute(string sql, List<KeyValuePair<string, object>> ps, bool inProc)
        {
            string text = TSql.Rewrite(sql);
            string verb = Regex.Match(text, @"^\s*(\w+)").Groups[1].Value.ToLower();
            ushort cmdType = verb == "insert" ? (ushort)0xC3 : verb == "update" ? (ushort)0xC5 : verb == "delete" ? (ushort)0xC4 : (ushort)0;
            Run(() =>
            {
                var cmd = new MySqlCommand(text, db);
                foreach (var p in ps) cmd.Parameters.AddWithValue("@" + p.Key, p.Value);
                return cmd;
            }, inProc, cmdType);
        }

        // result sets, then the row count of a DML statement or of a procedure (MariaDB sums its statements'), RETURNSTATUS 0 for an RPC
        void Run(Func<MySqlCommand> make, bool inProc, ushort cmdType)
        {
            try
            {
                int affected;
                using (var cmd = make())
                {
                    cmd.CommandTimeout = 0;
                    using (var rd = cmd.ExecuteReader())
                    {
                        do
                            if (rd.FieldCount > 0) DoneToken(inProc ? DoneInProc : Done, DoneMore | DoneCount, CmdSelect, ResultSet(rd));
                        while (rd.NextResult());
                        affected = rd.RecordsAffected;
                    }
                }
                if (cmdType != 0) DoneToken(inProc ? DoneInProc : Done, (ushort)(DoneCount | (inProc ? DoneMore : 0)), cmdType, Math.Max(affected, 0));
                if (inProc)
                {
                    // The return status is always 0, not the value the procedure returned as SQL
                    // Server would send.
                    w.Write((byte)0x79);
                    w.Write(0);
                    DoneToken(DoneProc, 0, 0, 0);
                }
                else if (cmdType == 0) DoneToken(Done, 0, 0, 0);
            }
            catch (Exception e)
            {
                // MariaDB's own error number is passed on unchanged, so a client sees MariaDB
                // numbers where SQL Server would report its own.
                Error(e is MySqlException m ? m.Number : 50000, e.Message);
                DoneToken(inProc ? DoneProc : Done, DoneError, 0, 0);
            }
        }

        long ResultSet(MySqlDataReader rd)
        {
            var schema = rd.GetColumnSchema();
            var cols = new (byte type, byte size, byte scale)[rd.FieldCount];
            w.Write((byte)0x81);
            w.Write((ushort)cols.Length);
            for (int i = 0; i < cols.Length; i++)
            {
                Type t = rd.GetFieldType(i);
                cols[i] = t == typeof(bool) || schema[i].DataTypeName == "BIT" && schema[i].ColumnSize == 1 ? ((byte)0x68, (byte)1, (byte)0)
                    : t == typeof(byte) || t == typeof(sbyte) ? ((byte)0x26, (byte)1, (byte)0)
                    : t == typeof(short) ? ((byte)0x26, (byte)2, (byte)0)
                    : t == typeof(int) || t == typeof(ushort) ? ((byte)0x26, (byte)4, (byte)0)
                    : t == typeof(long) || t == typeof(uint) || t == typeof(ulong) ? ((byte)0x26, (byte)8, (byte)0)
                    : t == typeof(float) ? ((byte)0x6D, (byte)4, (byte)0)
                    : t == typeof(double) ? ((byte)0x6D, (byte)8, (byte)0)
                    : t == typeof(decimal) ? ((byte)0x6A, (byte)17, (byte)(schema[i].NumericScale ?? 0))
                    : t == typeof(DateTime) ? ((byte)0x6F, (byte)8, (byte)0)
                    : t == typeof(byte[]) ? ((byte)0xA5, (byte)0, (byte)0)
                    : ((byte)0xE7, (byte)0, (byte)0);
                w.Write(0u);
                w.Write((ushort)1);
                w.Write(cols[i].type);
                // Every column not mapped above, strings included, is described as nvarchar(max)
                // whatever its declared type and length, byte arrays as varbinary(max), and
                // decimals always with precision 38.
                if (cols[i].type == 0xE7 || cols[i].type == 0xA5) w.Write((ushort)0xFFFF);
                else w.Write(cols[i].size);
                if (cols[i].type == 0x6A) w.Write(new byte[] { 38, cols[i].scale });
                if (cols[i].type == 0xE7) w.Write(Collation);
                BVarChar(w, rd.GetName(i));
            }
            long rows = 0;
            for (; rd.Read(); rows++)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < cols.Length; i++) WriteValue(cols[i], rd.GetValue(i));
            }
            return rows;
        }

        void WriteValue((byte type, byte size, byte scale) c, object v)
        {
            bool isNull = v == null || v is DBNull;
            if (c.type == 0xE7 || c.type == 0xA5)
            {
                if (isNull) { w.Write(ulong.MaxValue); return; }
                byte[] b = c.type == 0xA5 ? (byte[])v : Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
                w.Write((ulong)b.Length);
                if (b.Length > 0) { w.Write(b.Length); w.Write(b); }
                w.Write(0);
                return;
            }
            if (isNull) { w.Write((byte)0); return; }
            w.Write(c.size);
            if (c.type == 0x68) w.Write(Convert.ToBoolean(v));
            else if (c.type == 0x26) w.Write(BitConverter.GetBytes(v is ulong u ? (long)u : Convert.ToInt64(v)), 0, c.size);
            else if (c.type == 0x6D && c.size == 4) w.Write(Convert.ToSingle(v));
            else if (c.type == 0x6D) w.Write(Convert.ToDouble(v));
            else if (c.type == 0x6F)
            {
                var dt = (DateTime)v;
                long ticks = (long)Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                w.Write((dt.Date - Base1900).Days + (int)(ticks / 25920000));
                w.Write((uint)(ticks % 25920000));
            }
            else
            {
                decimal d = (decimal)v;
                byte[] m = BigInteger.Parse(Math.Abs(d).ToString("F" + c.scale, CultureInfo.InvariantCulture).Replace(".", "")).ToByteArray(true);
                w.Write((byte)(d < 0 ? 0 : 1));
                w.Write(m);
                w.Write(new byte[16 - m.Length]);
            }
        }

        // one RPC parameter: TYPE_INFO then its value, as the CLR value MySqlConnector is given
        static object ReadValue(BinaryReader r)
        {
            byte t = r.ReadByte();
            switch (t)
            {
                case 0x30: return r.ReadByte();
                case 0x32: return r.ReadByte() != 0;
                case 0x34: return r.ReadInt16();
                case 0x38: return r.ReadInt32();
                case 0x7F: return r.ReadInt64();
                case 0x3B: return r.ReadSingle();
                case 0x3E: return r.ReadDouble();
                case 0x3D: return Base1900.AddDays(r.ReadInt32()).AddTicks((long)Math.Round(r.ReadUInt32() * (double)TimeSpan.TicksPerSecond / 300));
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                    {
                        r.ReadByte();
                        byte[] b = r.ReadBytes(r.ReadByte());
                        if (b.Length == 0) return DBNull.Value;
                        if (t == 0x68) return b[0] != 0;
                        if (t == 0x6D) return b.Length == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
                        if (t == 0x6F && b.Length == 8) return Base1900.AddDays(BitConverter.ToInt32(b)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * (double)TimeSpan.TicksPerSecond / 300));
                        if (t == 0x6F) return Base1900.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                        return b.Length == 1 ? b[0] : b.Length == 2 ? BitConverter.ToInt16(b) : b.Length == 4 ? BitConverter.ToInt32(b) : (object)BitConverter.ToInt64(b);
                    }
                case 0x6A: case 0x6C:
                    {
                        r.ReadBytes(2);
                        byte scale = r.ReadByte();
                        byte[] b = r.ReadBytes(r.ReadByte());
                        if (b.Length == 0) return DBNull.Value;
                        decimal v = (decimal)new BigInteger(b.AsSpan(1), true) / (decimal)BigInteger.Pow(10, scale);
                        return b[0] == 1 ? v : -v;
                    }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                    {
                        int max = r.ReadUInt16();
                        if (t != 0xA5 && t != 0xAD) r.ReadBytes(5);
                        byte[] b;
                        if (max == 0xFFFF)
                        {
                            if (r.ReadUInt64() == ulong.MaxValue) return DBNull.Value;
                            var ms = new MemoryStream();
                            for (int n; (n = r.ReadInt32()) > 0;) ms.Write(r.ReadBytes(n));
                            b = ms.ToArray();
                        }
                        else
                        {
                            int n = r.ReadUInt16();
                            if (n == 0xFFFF) return DBNull.Value;
                            b = r.ReadBytes(n);
                        }
                        return Decode(t, b);
                    }
                case 0x23: case 0x63: case 0x22:
                    {
                        r.ReadInt32();
                        if (t != 0x22) r.ReadBytes(5);
                        int n = r.ReadInt32();
                        return n == -1 ? DBNull.Value : Decode(t, r.ReadBytes(n));
                    }
                default: throw new NotSupportedException("parameter type 0x" + t.ToString("X2"));
            }
        }

        static object Decode(byte t, byte[] b)
        {
            if (t == 0xE7 || t == 0xEF || t == 0x63) return Encoding.Unicode.GetString(b);
            if (t == 0xA7 || t == 0xAF || t == 0x23) return Encoding.GetEncoding(936).GetString(b);
            return b;
        }

        static string Chars(BinaryReader r, int n) => Encoding.Unicode.GetString(r.ReadBytes(n * 2));

        void Token(byte token, Action<BinaryWriter> body)
        {
            var ms = new MemoryStream();
            body(new BinaryWriter(ms));
            w.Write(token);
            w.Write((ushort)ms.Length);
            w.Write(ms.ToArray());
        }

        void Error(int number, string message, byte severity = 16)
        {
            if (message.Length > 4000) message = message.Substring(0, 4000);
            Token(0xAA, t =>
            {
                t.Write(number);
                t.Write((byte)1);
                t.Write(severity);
                t.Write((ushort)message.Length);
                t.Write(Encoding.Unicode.GetBytes(message));
                // The server name is fixed, the procedure name is empty and the line field is
                // always 1.
                BVarChar(t, "127.0.0.1");
                BVarChar(t, "");
                t.Write(1);
            });
        }

        void DoneToken(byte token, ushort status, ushort cmd, long count)
        {
            w.Write(token);
            w.Write(status);
            w.Write(cmd);
            w.Write(count);
        }

        static void BVarChar(BinaryWriter t, string s)
        {
            if (s.Length > 255) s = s.Substring(0, 255);
            t.Write((byte)s.Length);
            t.Write(Encoding.Unicode.GetBytes(s));
        }
    }
}
