// SQL Server stand-in, not SQL Server: a small TDS server on 127.0.0.1 that System.Data.SqlClient
// talks to unchanged. It loads the project's schema file into an in-memory SQLite database, keeps
// each stored procedure's own statements, and runs them when a client calls the procedure, with the
// call's parameters bound as SQLite parameters. It understands only what the schema uses: the
// T-SQL it is given, the few parameter and column types Agenda sends and reads, and no encryption.
// Usage: SqlServerStandIn <port> <schema.sql>
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

// Loads the schema once at start, then accepts clients forever and serves each on its own task.
// Serve reads one whole TDS message at a time and answers it with a token stream. Rpc parses a
// call and passes the kept statements and parameters to Execute, whose result sets and counts,
// like the login and error replies, close with a DONE token.
int port = int.Parse(args[0]);
var db = new SqliteConnection("Data Source=:memory:;Foreign Keys=True");
db.Open();
var procedures = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

foreach (var batch in Regex.Split(File.ReadAllText(args[1]), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
{
    var sql = ToSqlite(batch);
    var proc = Regex.Match(sql, @"CREATE\s+PROCEDURE\s+(\w+).*?\bAS\s+BEGIN\b(.*)\bEND\s*;?\s*$", RegexOptions.Singleline | RegexOptions.IgnoreCase);
    if (proc.Success)
        procedures[proc.Groups[1].Value] = proc.Groups[2].Value;
    else if (Regex.IsMatch(sql, @"\bCREATE\b", RegexOptions.IgnoreCase))
        Execute(sql, []);
}

var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port} with {procedures.Count} procedures");
while (true)
{
    var client = await listener.AcceptTcpClientAsync();
    _ = Task.Run(() => Serve(client));
}

// The two T-SQL spellings in the schema that SQLite writes otherwise.
static string ToSqlite(string sql) => Regex.Replace(
    Regex.Replace(sql, @"\bINT\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase),
    @"\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", RegexOptions.IgnoreCase);

void Serve(TcpClient client)
{
    using var stream = client.GetStream();
    try
    {
        while (ReadMessage(stream) is (byte type, byte[] body))
        {
            // Only prelogin, login and RPC messages are answered; SQL batches and every other
            // message type get an error here, while SQL Server runs them.
            byte[] reply = type switch
            {
                // PRELOGIN answer: VERSION 15.0.2000, ENCRYPTION not supported (no TLS).
                0x12 => [0x00, 0x00, 0x0B, 0x00, 0x06, 0x01, 0x00, 0x11, 0x00, 0x01, 0xFF, 15, 0, 0x07, 0xD0, 0, 0, 0x02],
                0x10 => LoginAck(),
                0x03 => Rpc(body),
                _ => Error($"TDS message type 0x{type:X2} is not served by this stand-in"),
            };
            SendMessage(stream, reply);
        }
    }
    catch (IOException) { }
}

static (byte, byte[])? ReadMessage(Stream stream)
{
    var body = new MemoryStream();
    var header = new byte[8];
    while (true)
    {
        if (!ReadExactly(stream, header)) return null;
        var data = new byte[((header[2] << 8) | header[3]) - 8];
        if (!ReadExactly(stream, data)) return null;
        body.Write(data);
        if ((header[1] & 0x01) != 0) return (header[0], body.ToArray());
    }
}

static bool ReadExactly(Stream stream, byte[] buffer)
{
    try { stream.ReadExactly(buffer); return true; }
    catch (EndOfStreamException) { return false; }
}

static void SendMessage(Stream stream, byte[] payload)
{
    const int size = 4096 - 8;
    byte packet = 1;
    for (int offset = 0; offset == 0 || offset < payload.Length; offset += size)
    {
        int count = Math.Min(size, payload.Length - offset);
        bool last = offset + count >= payload.Length;
        int length = count + 8;
        stream.Write([0x04, (byte)(last ? 0x01 : 0x00), (byte)(length >> 8), (byte)length, 0, 0, packet++, 0]);
        stream.Write(payload, offset, count);
    }
}

// The login message is never read, so any user and password gets this acknowledgement, whereas SQL
// Server checks the credentials.
static byte[] LoginAck()
{
    var o = new MemoryStream();
    o.Write([0xE3, 0x08, 0x00, 0x07, 0x05, 0x09, 0x04, 0xD0, 0x00, 0x34, 0x00]);
    var name = Encoding.Unicode.GetBytes("SQL Server stand-in");
    o.WriteByte(0xAD);
    o.Write(BitConverter.GetBytes((ushort)(1 + 4 + 1 + name.Length + 4)));
    o.Write([0x01, 0x74, 0x00, 0x00, 0x04, (byte)(name.Length / 2)]);
    o.Write(name);
    o.Write([15, 0, 0x07, 0xD0]);
    Done(o, 0, 0, 0);
    return o.ToArray();
}

// RPC request: ALL_HEADERS, procedure name, option flags, then each parameter's name, status,
// TYPE_INFO and value.
byte[] Rpc(byte[] body)
{
    try
    {
        var r = new BinaryReader(new MemoryStream(body), Encoding.Unicode);
        r.ReadBytes(r.ReadInt32() - 4);
        int nameLength = r.ReadUInt16();
        // SqlClient sends parameterized text commands as sp_executesql by id; SQL Server runs
        // those, but this stub answers them with an error.
        if (nameLength == 0xFFFF) throw new NotSupportedException("calls by procedure id are not served");
        var name = new string(r.ReadChars(nameLength));
        r.ReadUInt16();
        var parameters = new List<SqliteParameter>();
        while (r.BaseStream.Position < body.Length)
        {
            var parameterName = new string(r.ReadChars(r.ReadByte()));
            // Status bit 0x02 asks for the parameter's default; the schema's procedures declare
            // none, so such a parameter is one not supplied, as SQL Server answers.
            bool useDefault = (r.ReadByte() & 0x02) != 0;
            parameters.Add(new SqliteParameter(parameterName, ReadValue(r) ?? DBNull.Value));
            if (useDefault)
                throw new InvalidOperationException($"Procedure or function '{name}' expects parameter '{parameterName}', which was not supplied.");
        }
        if (!procedures.TryGetValue(name, out var statements))
            throw new InvalidOperationException($"Could not find stored procedure '{name}'.");
        return Execute(statements, parameters);
    }
    catch (Exception e)
    {
        return Error(e.Message);
    }
}

static object ReadValue(BinaryReader r)
{
    byte type = r.ReadByte();
    switch (type)
    {
        case 0x26: // INTN
            r.ReadByte();
            return r.ReadByte() switch { 0 => null, 1 => (long)r.ReadByte(), 2 => r.ReadInt16(), 4 => r.ReadInt32(), _ => r.ReadInt64() };
        case 0xE7: // NVARCHAR
            if (r.ReadUInt16() == 0xFFFF) throw new NotSupportedException("nvarchar(max) parameters are not served");
            r.ReadBytes(5);
            int length = r.ReadUInt16();
            return length == 0xFFFF ? null : Encoding.Unicode.GetString(r.ReadBytes(length));
        case 0x6F: // DATETIMN
            r.ReadByte();
            if (r.ReadByte() == 0) return null;
            int days = r.ReadInt32();
            uint ticks = r.ReadUInt32();
            return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0));
        default:
            throw new NotSupportedException($"parameter type 0x{type:X2} is not served");
    }
}

// Runs the statements on SQLite and writes each result set it gives, then the rows affected.
byte[] Execute(string sql, List<SqliteParameter> parameters)
{
    var o = new MemoryStream();
    // Every connection shares this one in-memory database and calls run one at a time, while SQL
    // Server runs sessions concurrently.
    lock (db)
    {
        using var command = db.CreateCommand();
        command.CommandText = sql;
        command.Parameters.AddRange(parameters);
        using var reader = command.ExecuteReader();
        while (reader.FieldCount > 0)
        {
            var kinds = new char[reader.FieldCount];
            o.WriteByte(0x81);
            o.Write(BitConverter.GetBytes((ushort)kinds.Length));
            for (int i = 0; i < kinds.Length; i++)
            {
                kinds[i] = Kind(reader.GetDataTypeName(i));
                o.Write([0, 0, 0, 0, 0x01, 0x00]);
                o.Write(kinds[i] switch
                {
                    'i' => [0x26, 0x08],
                    's' => [0xE7, 0x40, 0x1F, 0x09, 0x04, 0xD0, 0x00, 0x34],
                    _ => [0x6F, 0x08],
                });
                WriteName(o, reader.GetName(i));
            }
            long rows = 0;
            while (reader.Read())
            {
                rows++;
                o.WriteByte(0xD1);
                for (int i = 0; i < kinds.Length; i++)
                    WriteValue(o, kinds[i], reader, i);
            }
            Done(o, 0x10 | 0x01, 0xC1, rows);
            if (!reader.NextResult()) break;
        }
        if (reader.RecordsAffected >= 0) Done(o, 0x10, 0, reader.RecordsAffected);
        else Done(o, 0, 0, 0);
    }
    return o.ToArray();
}

static char Kind(string declaredType) => declaredType.ToUpperInvariant() switch
{
    var t when t.Contains("INT") => 'i',
    var t when t.Contains("CHAR") || t.Contains("TEXT") => 's',
    var t when t.Contains("DATE") => 'd',
    var t => throw new NotSupportedException($"column type {t} is not served"),
};

static void WriteValue(MemoryStream o, char kind, SqliteDataReader reader, int i)
{
    bool isNull = reader.IsDBNull(i);
    if (kind == 'i')
    {
        if (isNull) { o.WriteByte(0); return; }
        o.WriteByte(8);
        o.Write(BitConverter.GetBytes(reader.GetInt64(i)));
    }
    else if (kind == 's')
    {
        if (isNull) { o.Write([0xFF, 0xFF]); return; }
        var text = Encoding.Unicode.GetBytes(reader.GetString(i));
        o.Write(BitConverter.GetBytes((ushort)text.Length));
        o.Write(text);
    }
    else
    {
        if (isNull) { o.WriteByte(0); return; }
        var date = reader.GetDateTime(i);
        o.WriteByte(8);
        o.Write(BitConverter.GetBytes((date.Date - new DateTime(1900, 1, 1)).Days));
        o.Write(BitConverter.GetBytes((uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3)));
    }
}

static void WriteName(MemoryStream o, string name)
{
    o.WriteByte((byte)name.Length);
    o.Write(Encoding.Unicode.GetBytes(name));
}

static void Done(MemoryStream o, ushort status, ushort command, long rows)
{
    o.WriteByte(0xFD);
    o.Write(BitConverter.GetBytes(status));
    o.Write(BitConverter.GetBytes(command));
    o.Write(BitConverter.GetBytes(rows));
}

// An ERROR token then DONE with the error bit, so that the client raises SqlException.
static byte[] Error(string message)
{
    var o = new MemoryStream();
    var server = Encoding.Unicode.GetBytes("standin");
    var text = Encoding.Unicode.GetBytes(message);
    o.WriteByte(0xAA);
    o.Write(BitConverter.GetBytes((ushort)(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4)));
    // Every error carries number 50000, state 1 and severity 16, while SQL Server gives each error
    // its own number and severity.
    o.Write(BitConverter.GetBytes(50000));
    o.Write([1, 16]);
    o.Write(BitConverter.GetBytes((ushort)(text.Length / 2)));
    o.Write(text);
    o.WriteByte((byte)(server.Length / 2));
    o.Write(server);
    o.WriteByte(0);
    o.Write(BitConverter.GetBytes(0));
    Done(o, 0x02, 0, 0);
    return o.ToArray();
}
