// Stands in for Microsoft SQL Server: one client connection, speaking just enough TDS 7.4
// (MS-TDS) for System.Data.SqlClient, with every statement handed to SQLite.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public class TdsSession
    {
        // packet types
        private const byte SqlBatch = 0x01, Rpc = 0x03, TabularResult = 0x04, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;
        // tokens
        private const byte ColMetadata = 0x81, Row = 0xD1, Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF,
            ReturnStatus = 0x79, Error = 0xAA, LoginAck = 0xAD, EnvChange = 0xE3;
        // DONE status
        private const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        // column types
        private const byte IntN = 0x26, BitN = 0x68, FloatN = 0x6D, DateTimeN = 0x6F, NVarChar = 0xE7,
            NChar = 0xEF, BigVarChar = 0xA7, BigChar = 0xAF, NText = 0x63, AnsiText = 0x23;
        /// <summary>
        /// The packet size stays at 4096 bytes whatever size the client's LOGIN7 asks for, and the
        /// login ENVCHANGE reports that size, where SQL Server can take up the requested size.
        /// </summary>
        private const int PacketSize = 4096;
        // SQL_Latin1_General_CP1_CI_AS
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        private static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

        private readonly TcpClient _client;
        private readonly NetworkStream _stream;
        private readonly SqliteConnection _db;

        public TdsSession(TcpClient client, string connectionString)
        {
            _client = client;
            _stream = client.GetStream();
            _db = new SqliteConnection(connectionString);
        }

        public void Run()
        {
            try
            {
                _db.Open();
                byte type;
                byte[] message;
                while ((message = ReadMessage(out type)) != null)
                {
                    switch (type)
                    {
                        case PreLogin: Send(PreLoginResponse()); break;
                        // LOGIN7 is answered with success without reading its user name, password
                        // or database, where SQL Server checks the login and switches to the
                        // database it names; this session always reports master.
                        case Login7: Send(LoginResponse()); break;
                        case SqlBatch:
                            int text = SkipHeaders(message);
                            Send(Execute(Encoding.Unicode.GetString(message, text, message.Length - text), null, false));
                            break;
                        case Rpc: Send(ExecuteRpc(message)); break;
                        // Each request runs to completion before the next message is read, so an
                        // attention only gets a DONE with the attention flag and nothing is
                        // cancelled, unlike SQL Server, which stops the running request.
                        case Attention: Send(new TokenWriter().Done(Done, DoneAttention, 0).ToArray()); break;
                    }
                }
            }
            catch (IOException)
            {
            }
            finally
            {
                _db.Dispose();
                _client.Close();
            }
        }

        #region Packets

        private byte[] ReadMessage(out byte type)
        {
            MemoryStream message = new MemoryStream();
            byte[] header = new byte[8];
            type = 0;
            while (true)
            {
                if (!ReadFully(header))
                    return null;
                type = header[0];
                byte[] body = new byte[((header[2] << 8) | header[3]) - 8];
                if (!ReadFully(body))
                    return null;
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0)
                    return message.ToArray();
            }
        }

        private bool ReadFully(byte[] buffer)
        {
            int read = 0;
            while (read < buffer.Length)
            {
                int n = _stream.Read(buffer, read, buffer.Length - read);
                if (n == 0)
                    return false;
                read += n;
            }
            return true;
        }

        private void Send(byte[] payload)
        {
            int offset = 0;
            byte packetId = 1;
            do
            {
                int length = Math.Min(PacketSize - 8, payload.Length - offset);
                bool last = offset + length == payload.Length;
                byte[] packet = new byte[length + 8];
                packet[0] = TabularResult;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((length + 8) >> 8);
                packet[3] = (byte)(length + 8);
                // Bytes 4 and 5 of the header stay zero, where SQL Server puts the session's SPID
                // in its replies.
                packet[6] = packetId++;
                Buffer.BlockCopy(payload, offset, packet, 8, length);
                _stream.Write(packet, 0, packet.Length);
                offset += length;
            }
            while (offset < payload.Length);
        }

        /// <summary>The offset past ALL_HEADERS, whose first DWORD is its own total length.</summary>
        private static int SkipHeaders(byte[] message)
        {
            return BitConverter.ToInt32(message, 0);
        }

        #endregion

        #region Login

        /// <summary>
        /// The client's PRELOGIN options are never read: every client gets these same options back.
        /// </summary>
        private static byte[] PreLoginResponse()
        {
            // options: VERSION, ENCRYPTION (not supported, so no TLS), INSTOPT, THREADID, MARS
            byte[][] data = {
                new byte[] { 0x0F, 0x00, 0x07, 0xD0, 0x00, 0x00 },
                new byte[] { 0x02 },
                new byte[] { 0x00 },
                new byte[0],
                new byte[] { 0x00 }
            };
            MemoryStream response = new MemoryStream();
            int offset = data.Length * 5 + 1;
            for (int i = 0; i < data.Length; i++)
            {
                response.Write(new byte[] { (byte)i, (byte)(offset >> 8), (byte)offset, 0, (byte)data[i].Length }, 0, 5);
                offset += data[i].Length;
            }
            response.WriteByte(0xFF);
            foreach (byte[] option in data)
                response.Write(option, 0, option.Length);
            return response.ToArray();
        }

        private static byte[] LoginResponse()
        {
            TokenWriter w = new TokenWriter();
            w.EnvChangeText(1, "master", "master");
            w.Token(EnvChange, b => { b.Byte(7); b.Byte((byte)Collation.Length); b.Bytes(Collation); b.Byte(0); });
            w.EnvChangeText(2, "us_english", "");
            w.Token(LoginAck, b =>
            {
                b.Byte(1);
                b.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
                b.BVarChar("Microsoft SQL Server");
                b.Bytes(new byte[] { 0x0F, 0x00, 0x07, 0xD0 });
            });
            w.EnvChangeText(4, PacketSize.ToString(CultureInfo.InvariantCulture), PacketSize.ToString(CultureInfo.InvariantCulture));
            return w.Done(Done, 0, 0).ToArray();
        }

        #endregion

        #region Requests

        /// <summary>An RPC request: sp_executesql with its statement, declarations and parameters.</summary>
        private byte[] ExecuteRpc(byte[] message)
        {
            TdsReader r = new TdsReader(message, SkipHeaders(message));
            ushort nameLength = r.UShort();
            string procedure = nameLength == 0xFFFF ? "#" + r.UShort() : r.Text(nameLength);
            r.UShort();
            List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
            while (!r.AtEnd)
            {
                string name = r.Text(r.Byte());
                r.Byte();
                parameters.Add(new KeyValuePair<string, object>(name, r.Value()));
            }
            // Only sp_executesql, sent by name or as procedure ID 10, is run; any other procedure
            // gets a not-found error, where SQL Server would run it.
            if (procedure != "#10" && !procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                return new TokenWriter().Error("Could not find stored procedure '" + procedure + "'.").Done(DoneProc, DoneError, 0).ToArray();
            return Execute((string)parameters[0].Value, parameters.GetRange(2, Math.Max(0, parameters.Count - 2)), true);
        }

        /// <summary>
        /// Runs the SQL on SQLite: each result set as COLMETADATA, ROW and DONE, a statement without
        /// results as DONE with its row count, a failure as ERROR.
        /// </summary>
        private byte[] Execute(string sql, List<KeyValuePair<string, object>> parameters, bool rpc)
        {
            TokenWriter w = new TokenWriter();
            byte done = rpc ? DoneInProc : Done;
            try
            {
                using (SqliteCommand command = _db.CreateCommand())
                {
                    // The text goes to SQLite as it stands, so syntax only T-SQL knows fails here
                    // with a SQLite error instead of running as it would on SQL Server.
                    command.CommandText = sql;
                    if (parameters != null)
                        foreach (KeyValuePair<string, object> p in parameters)
                            command.Parameters.AddWithValue(p.Key, p.Value);
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        bool results = false;
                        do
                        {
                            if (reader.FieldCount > 0)
                            {
                                WriteResultSet(w, reader, done);
                                results = true;
                            }
                        }
                        while (reader.NextResult());
                        if (!results)
                            w.Done(done, (ushort)(DoneCount | (rpc ? DoneMore : 0)), Math.Max(0, reader.RecordsAffected));
                        else if (!rpc)
                            w.Done(Done, 0, 0);
                    }
                }
                if (rpc)
                {
                    w.Token(ReturnStatus, b => b.Int(0), false);
                    w.Done(DoneProc, 0, 0);
                }
                return w.ToArray();
            }
            catch (Exception e) when (e is SqliteException || e is NotSupportedException || e is InvalidOperationException)
            {
                // Every failure gives error number 50000, state 1 and class 16 with SQLite's
                // message, where SQL Server gives each error its own number and severity.
                TokenWriter error = new TokenWriter().Error(e.Message);
                return error.Done(rpc ? DoneProc : Done, DoneError, 0).ToArray();
            }
        }

        private static void WriteResultSet(TokenWriter w, SqliteDataReader reader, byte done)
        {
            List<object[]> rows = new List<object[]>();
            while (reader.Read())
            {
                object[] values = new object[reader.FieldCount];
                reader.GetValues(values);
                rows.Add(values);
            }
            byte[] types = new byte[reader.FieldCount];
            for (int i = 0; i < types.Length; i++)
            {
                types[i] = ColumnType(reader.GetDataTypeName(i));
                if (types[i] == 0)
                {
                    object sample = rows.Find(v => !(v[i] is DBNull))?[i];
                    types[i] = sample is long ? (byte)0x7F : sample is double ? FloatN : NVarChar;
                }
            }
            w.Token(ColMetadata, b =>
            {
                b.UShort((ushort)types.Length);
                for (int i = 0; i < types.Length; i++)
                {
                    // Every column is reported nullable whatever its declaration says, unlike SQL
                    // Server, whose metadata follows the column definition.
                    b.Int(0);
                    b.UShort(0x0005);
                    b.TypeInfo(types[i]);
                    b.BVarChar(reader.GetName(i));
                }
            }, false);
            foreach (object[] values in rows)
            {
                w.Token(Row, b =>
                {
                    for (int i = 0; i < types.Length; i++)
                        b.ColumnValue(types[i], values[i]);
                }, false);
            }
            w.Done(done, DoneCount | DoneMore, rows.Count);
        }

        /// <summary>The TDS type of a declared SQLite column type; 0 when it follows the values.</summary>
        private static byte ColumnType(string declared)
        {
            string name = declared.Split('(')[0].Trim().ToLowerInvariant();
            switch (name)
            {
                case "int": case "integer": case "smallint": case "tinyint": return IntN;
                case "bigint": return 0x7F;
                case "bit": return BitN;
                case "float": case "real": case "double": return FloatN;
                case "datetime": case "datetime2": case "date": case "smalldatetime": return DateTimeN;
                // All character types, varchar and char among them, are reported as nvarchar, so
                // the client sees Unicode columns where SQL Server would report the declared type.
                case "nvarchar": case "varchar": case "nchar": case "char": case "text": case "ntext": return NVarChar;
                default: return 0;
            }
        }

        #endregion

        /// <summary>Reads the little-endian fields of a request.</summary>
        private class TdsReader
        {
            private readonly byte[] _data;
            private int _pos;

            public TdsReader(byte[] data, int pos)
            {
                _data = data;
                _pos = pos;
            }

            public bool AtEnd { get { return _pos >= _data.Length; } }
            public byte Byte() { return _data[_pos++]; }
            public ushort UShort() { _pos += 2; return BitConverter.ToUInt16(_data, _pos - 2); }
            public int Int() { _pos += 4; return BitConverter.ToInt32(_data, _pos - 4); }
            public byte[] Bytes(int n) { byte[] b = new byte[n]; Buffer.BlockCopy(_data, _pos, b, 0, n); _pos += n; return b; }
            public string Text(int chars) { _pos += chars * 2; return Encoding.Unicode.GetString(_data, _pos - chars * 2, chars * 2); }

            /// <summary>A parameter's TYPE_INFO and value, as the .NET value SQLite binds.</summary>
            public object Value()
            {
                byte type = Byte();
                switch (type)
                {
                    case IntN:
                    case BitN:
                    case FloatN:
                    case DateTimeN:
                    {
                        Byte();
                        int length = Byte();
                        if (length == 0)
                            return DBNull.Value;
                        byte[] v = Bytes(length);
                        if (type == FloatN)
                            return length == 4 ? BitConverter.ToSingle(v, 0) : BitConverter.ToDouble(v, 0);
                        if (type == DateTimeN)
                            return length == 4
                                ? SqlEpoch.AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                                : SqlEpoch.AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) / 0.3));
                        long n = 0;
                        for (int i = length - 1; i >= 0; i--)
                            n = (n << 8) | v[i];
                        return length == 1 ? n : length == 2 ? (short)n : length == 4 ? (int)n : n;
                    }
                    case NVarChar:
                    case NChar:
                    case BigVarChar:
                    case BigChar:
                    {
                        ushort max = UShort();
                        Bytes(5);
                        Encoding encoding = type == NVarChar || type == NChar ? Encoding.Unicode : Encoding.Latin1;
                        if (max == 0xFFFF)
                            return PartiallyLengthPrefixed(encoding);
                        ushort length = UShort();
                        return length == 0xFFFF ? DBNull.Value : (object)encoding.GetString(Bytes(length));
                    }
                    case NText:
                    case AnsiText:
                    {
                        Int();
                        Bytes(5);
                        int length = Int();
                        return length == -1 ? DBNull.Value : (object)(type == NText ? Encoding.Unicode : Encoding.Latin1).GetString(Bytes(length));
                    }
                    default:
                        // Parameters of other types, such as decimal, varbinary or
                        // uniqueidentifier, are refused here, though SQL Server accepts them.
                        throw new NotSupportedException("Parameter type 0x" + type.ToString("X2") + " is not supported by the SQL Server stand-in.");
                }
            }

            private object PartiallyLengthPrefixed(Encoding encoding)
            {
                ulong total = BitConverter.ToUInt64(Bytes(8), 0);
                if (total == ulong.MaxValue)
                    return DBNull.Value;
                MemoryStream value = new MemoryStream();
                int chunk;
                while ((chunk = Int()) != 0)
                    value.Write(Bytes(chunk), 0, chunk);
                return encoding.GetString(value.ToArray());
            }
        }

        /// <summary>Builds the little-endian tokens of a response.</summary>
        private class TokenWriter
        {
            private readonly MemoryStream _out = new MemoryStream();

            public byte[] ToArray() { return _out.ToArray(); }
            public void Byte(byte b) { _out.WriteByte(b); }
            public void Bytes(byte[] b) { _out.Write(b, 0, b.Length); }
            public void UShort(ushort v) { Bytes(BitConverter.GetBytes(v)); }
            public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
            public void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

            /// <summary>A token; with a length it is prefixed by its USHORT length.</summary>
            public TokenWriter Token(byte token, Action<TokenWriter> body, bool length = true)
            {
                TokenWriter content = new TokenWriter();
                body(content);
                byte[] bytes = content.ToArray();
                Byte(token);
                if (length)
                    UShort((ushort)bytes.Length);
                Bytes(bytes);
                return this;
            }

            public TokenWriter EnvChangeText(byte type, string newValue, string oldValue)
            {
                return Token(EnvChange, b => { b.Byte(type); b.BVarChar(newValue); b.BVarChar(oldValue); });
            }

            public TokenWriter Done(byte token, ushort status, long count)
            {
                Byte(token);
                UShort(status);
                UShort(0);
                Bytes(BitConverter.GetBytes(count));
                return this;
            }

            public TokenWriter Error(string message)
            {
                return Token(TdsSession.Error, b =>
                {
                    b.Int(50000);
                    b.Byte(1);
                    b.Byte(16);
                    b.UShort((ushort)message.Length);
                    b.Bytes(Encoding.Unicode.GetBytes(message));
                    b.BVarChar("SQLite");
                    b.BVarChar("");
                    b.Int(1);
                });
            }

            public void TypeInfo(byte type)
            {
                switch (type)
                {
                    case IntN: Byte(IntN); Byte(4); break;
                    case 0x7F: Byte(IntN); Byte(8); break;
                    case BitN: Byte(BitN); Byte(1); break;
                    case FloatN: Byte(FloatN); Byte(8); break;
                    case DateTimeN: Byte(DateTimeN); Byte(8); break;
                    // Text columns are all described as nvarchar(4000), so SQL Server's
                    // nvarchar(max) and ntext columns are not reproduced.
                    default: Byte(NVarChar); UShort(8000); Bytes(Collation); break;
                }
            }

            public void ColumnValue(byte type, object value)
            {
                if (value is DBNull)
                {
                    if (type == NVarChar) UShort(0xFFFF); else Byte(0);
                    return;
                }
                switch (type)
                {
                    case IntN: Byte(4); Int(Convert.ToInt32(value, CultureInfo.InvariantCulture)); break;
                    case 0x7F: Byte(8); Bytes(BitConverter.GetBytes(Convert.ToInt64(value, CultureInfo.InvariantCulture))); break;
                    case BitN: Byte(1); Byte(Convert.ToInt64(value, CultureInfo.InvariantCulture) != 0 ? (byte)1 : (byte)0); break;
                    case FloatN: Byte(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(value, CultureInfo.InvariantCulture))); break;
                    case DateTimeN:
                    {
                        DateTime date = value is DateTime ? (DateTime)value : DateTime.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
                        int days = (date.Date - SqlEpoch).Days;
                        uint ticks = (uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3);
                        Byte(8);
                        Int(days);
                        Bytes(BitConverter.GetBytes(ticks));
                        break;
                    }
                    default:
                    {
                        string text = Convert.ToString(value, CultureInfo.InvariantCulture);
                        // Longer strings are cut to 4000 characters, where SQL Server would return
                        // the whole value of a max or text column.
                        if (text.Length > 4000)
                            text = text.Substring(0, 4000);
                        UShort((ushort)(text.Length * 2));
                        Bytes(Encoding.Unicode.GetBytes(text));
                        break;
                    }
                }
            }
        }
    }
}
