// Stand-in for SQL Server: the TDS 7.4 side of one client connection (PRELOGIN without encryption,
// LOGIN7, MARS session multiplexing (SMP), SQL batches, RPC sp_executesql, transaction manager requests).
using System.Buffers.Binary;
using System.Net.Sockets;
using System.Text;

/// <summary>
/// Reads client packets, either bare or wrapped in MARS SMP headers for a session, and gathers each
/// session's packets until one carries the end-of-message status bit. It then dispatches on the
/// message type to a handler that writes a token stream through TokenWriter, and sends the reply
/// split into packets of the negotiated size. Unlike SQL Server, it offers no encryption and checks
/// no credentials.
/// </summary>
sealed class TdsConnection
{
    const byte SmpSyn = 1, SmpAck = 2, SmpFin = 4, SmpData = 8;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);

    sealed class Session
    {
        public int Id;
        public uint SentSeq, LastRecv;
        public readonly MemoryStream Msg = new();
    }

    readonly TcpClient client;
    readonly Stream stream, output;
    readonly Engine engine;
    readonly Dictionary<int, Session> sessions = new();
    int packetSize = 4096, pendingPacketSize;
    byte packetId;

    public TdsConnection(TcpClient client, Engine engine)
    {
        this.client = client;
        stream = new BufferedStream(client.GetStream(), 65536);
        output = new BufferedStream(client.GetStream(), 65536);
        this.engine = engine;
    }

    public void Run()
    {
        var direct = new Session { Id = -1 };
        try
        {
            while (true)
            {
                int first = stream.ReadByte();
                if (first < 0) break;
                if (first == 0x53)
                {
                    var h = new byte[16];
                    h[0] = 0x53;
                    stream.ReadExactly(h, 1, 15);
                    byte flags = h[1];
                    int sid = BinaryPrimitives.ReadUInt16LittleEndian(h.AsSpan(2));
                    int len = BinaryPrimitives.ReadInt32LittleEndian(h.AsSpan(4));
                    uint seq = BinaryPrimitives.ReadUInt32LittleEndian(h.AsSpan(8));
                    var payload = new byte[len - 16];
                    stream.ReadExactly(payload);
                    if ((flags & SmpSyn) != 0) { sessions[sid] = new Session { Id = sid, LastRecv = seq }; continue; }
                    if (!sessions.TryGetValue(sid, out var ss)) continue;
                    if ((flags & SmpFin) != 0) { SendSmp(ss, SmpFin, null, 0, 0); sessions.Remove(sid); Flush(); continue; }
                    if ((flags & SmpData) == 0) continue;
                    ss.LastRecv = seq;
                    SendSmp(ss, SmpAck, null, 0, 0);
                    Flush();
                    OnPacket(ss, payload);
                }
                else
                {
                    var h = new byte[8];
                    h[0] = (byte)first;
                    stream.ReadExactly(h, 1, 7);
                    int len = BinaryPrimitives.ReadUInt16BigEndian(h.AsSpan(2));
                    var p = new byte[len];
                    h.CopyTo(p, 0);
                    stream.ReadExactly(p, 8, len - 8);
                    OnPacket(direct, p);
                }
            }
        }
        catch (Exception e) when (e is IOException or EndOfStreamException or SocketException or ObjectDisposedException) { }
        catch (Exception e) { Program.Log("connection error: " + e); }
        finally
        {
            engine.Dispose();
            client.Close();
        }
    }

    void OnPacket(Session ss, byte[] p)
    {
        byte type = p[0], status = p[1];
        int len = BinaryPrimitives.ReadUInt16BigEndian(p.AsSpan(2));
        ss.Msg.Write(p, 8, len - 8);
        if ((status & 1) == 0) return;
        var msg = ss.Msg.ToArray();
        ss.Msg.SetLength(0);
        var w = new TokenWriter();
        switch (type)
        {
            case 0x12: PreLogin(msg, w); break;
            case 0x10: Login(msg, w); break;
            case 0x01: engine.Batch(Encoding.Unicode.GetString(msg, SkipHeaders(msg), msg.Length - SkipHeaders(msg)), null, w, false); break;
            case 0x03: Rpc(msg, w); break;
            case 0x0E: Transaction(msg, w); break;
            // The attention is acknowledged with a DONE carrying the attention bit, but nothing is
            // cancelled, because each request has already been answered before the next packet is
            // read.
            case 0x06: w.Done(0xFD, 0x20, 0, 0); break;
            default: w.Error("Unsupported TDS message type " + type); w.Done(0xFD, 2, 0, 0); break;
        }
        Send(ss, w.ToArray());
    }

    static int SkipHeaders(byte[] msg) => BinaryPrimitives.ReadInt32LittleEndian(msg);

    void PreLogin(byte[] msg, TokenWriter w)
    {
        bool mars = false;
        for (int i = 0; msg[i] != 0xFF; i += 5)
            if (msg[i] == 4) mars = msg[BinaryPrimitives.ReadUInt16BigEndian(msg.AsSpan(i + 1))] == 1;
        // Options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS.
        byte[][] data = { new byte[] { 16, 0, 0x10, 0x00, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, Array.Empty<byte>(), new byte[] { (byte)(mars ? 1 : 0) } };
        int offset = data.Length * 5 + 1;
        for (int i = 0; i < data.Length; i++)
        {
            w.Byte((byte)i);
            w.U16BE(offset);
            w.U16BE(data[i].Length);
            offset += data[i].Length;
        }
        w.Byte(0xFF);
        foreach (var d in data) w.Bytes(d);
    }

    void Login(byte[] msg, TokenWriter w)
    {
        string Field(int at) => Encoding.Unicode.GetString(msg, BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(at)), 2 * BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(at + 2)));
        int requested = BinaryPrimitives.ReadInt32LittleEndian(msg.AsSpan(8));
        // Only the user and database fields are read, and the password is never checked, so every
        // login succeeds, whereas SQL Server rejects bad credentials.
        string user = Field(40), database = Field(68);
        Program.Log($"login user={user} database={database} packet={requested}");
        w.EnvChange(1, database == "" ? "master" : database, "master");
        w.EnvChangeBytes(7, Collation, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        var prog = Encoding.Unicode.GetBytes("Microsoft SQL Server");
        w.Byte(0xAD);
        w.U16(1 + 4 + 1 + prog.Length + 4);
        w.Byte(1);
        w.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        w.Byte((byte)(prog.Length / 2));
        w.Bytes(prog);
        w.Bytes(new byte[] { 16, 0, 0x10, 0x00 });
        // Any requested size of 512 or more is granted with no upper limit, while SQL Server caps
        // the packet size at 32767 bytes.
        w.EnvChange(4, (requested >= 512 ? requested : 4096).ToString(), "4096");
        w.Done(0xFD, 0, 0, 0);
        if (requested >= 512) pendingPacketSize = requested;
    }

    void Transaction(byte[] msg, TokenWriter w)
    {
        int pos = SkipHeaders(msg);
        int request = BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(pos));
        pos += 2;
        try
        {
            // Only begin, commit and rollback requests act; any other request gets a plain DONE,
            // and the isolation level and transaction names are ignored, unlike SQL Server.
            switch (request)
            {
                case 5: engine.Begin(w); break;
                case 7:
                case 8:
                    int nameLen = msg[pos];
                    byte flags = msg[pos + 1 + 2 * nameLen];
                    if (request == 7) engine.Commit(w); else engine.Rollback(w);
                    if ((flags & 1) != 0) engine.Begin(w);
                    break;
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (SqlError e)
        {
            w.Error(e.Message);
            w.Done(0xFD, 2, 0, 0);
        }
    }

    void Rpc(byte[] msg, TokenWriter w)
    {
        var r = new Reader(msg, SkipHeaders(msg));
        int nameLen = r.U16();
        string proc = nameLen == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.Str(nameLen);
        r.U16();
        string sql = null;
        var prms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        try
        {
            for (int i = 0; r.Pos < msg.Length && msg[r.Pos] != 0x80 && msg[r.Pos] != 0xFF; i++)
            {
                string name = r.Str(r.U8());
                r.U8();
                object value = r.Value();
                // The first parameter is taken as the statement text, and the second (the
                // parameter declaration list) is dropped without being parsed, as SQL Server would
                // parse it.
                if (i == 0) sql = value as string;
                else if (i > 1) prms[name] = value;
            }
        }
        catch (SqlError e)
        {
            w.Error(e.Message);
            w.Done(0xFE, 2, 0, 0);
            return;
        }
        // Every procedure other than sp_executesql is reported as missing, whereas SQL Server runs
        // system and user procedures.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || sql == null)
        {
            w.Error($"Could not find stored procedure '{proc}'.");
            w.Done(0xFE, 2, 0, 0);
            return;
        }
        if (engine.Batch(sql, prms, w, true)) w.ReturnStatus(0);
        w.Done(0xFE, w.Failed ? 2 : 0, 0, 0);
    }

    void Send(Session ss, byte[] data)
    {
        int max = packetSize - 8, off = 0;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var p = new byte[n + 8];
            p[0] = 4;
            p[1] = (byte)(off + n == data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(p.AsSpan(2), (ushort)(n + 8));
            BinaryPrimitives.WriteUInt16BigEndian(p.AsSpan(4), 51);
            p[6] = ++packetId;
            Array.Copy(data, off, p, 8, n);
            if (ss.Id < 0) output.Write(p); else SendSmp(ss, SmpData, p, 0, p.Length);
            off += n;
        } while (off < data.Length);
        Flush();
        if (pendingPacketSize != 0) { packetSize = pendingPacketSize; pendingPacketSize = 0; }
    }

    void SendSmp(Session ss, byte flags, byte[] data, int off, int n)
    {
        var h = new byte[16];
        h[0] = 0x53;
        h[1] = flags;
        BinaryPrimitives.WriteUInt16LittleEndian(h.AsSpan(2), (ushort)ss.Id);
        BinaryPrimitives.WriteInt32LittleEndian(h.AsSpan(4), 16 + n);
        BinaryPrimitives.WriteUInt32LittleEndian(h.AsSpan(8), flags == SmpData ? ++ss.SentSeq : ss.SentSeq);
        BinaryPrimitives.WriteUInt32LittleEndian(h.AsSpan(12), ss.LastRecv + 8);
        output.Write(h);
        if (n > 0) output.Write(data, off, n);
    }

    void Flush() => output.Flush();

    /// <summary>Reads RPC parameter values (TYPE_INFO followed by the value).</summary>
    sealed class Reader
    {
        readonly byte[] b;
        public int Pos;
        public Reader(byte[] b, int pos) { this.b = b; Pos = pos; }
        public byte U8() => b[Pos++];
        public int U16() { int v = BinaryPrimitives.ReadUInt16LittleEndian(b.AsSpan(Pos)); Pos += 2; return v; }
        public int I32() { int v = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(Pos)); Pos += 4; return v; }
        public uint U32() { uint v = BinaryPrimitives.ReadUInt32LittleEndian(b.AsSpan(Pos)); Pos += 4; return v; }
        public long I64() { long v = BinaryPrimitives.ReadInt64LittleEndian(b.AsSpan(Pos)); Pos += 8; return v; }
        public string Str(int chars) { var s = Encoding.Unicode.GetString(b, Pos, chars * 2); Pos += chars * 2; return s; }
        byte[] Take(int n) { var r = b.AsSpan(Pos, n).ToArray(); Pos += n; return r; }

        long Int(int n) => n switch { 1 => U8(), 2 => (short)U16(), 4 => I32(), _ => I64() };

        static DateTime Date3(byte[] d, int at) => new DateTime(1, 1, 1).AddDays(d[at] | d[at + 1] << 8 | d[at + 2] << 16);

        static TimeSpan Time(byte[] d, int n, int scale)
        {
            long v = 0;
            for (int i = n - 1; i >= 0; i--) v = v << 8 | d[i];
            for (int i = scale; i < 7; i++) v *= 10;
            return TimeSpan.FromTicks(v);
        }

        byte[] Plp()
        {
            if ((ulong)I64() == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            for (int n; (n = I32()) != 0;) ms.Write(Take(n));
            return ms.ToArray();
        }

        public object Value()
        {
            byte type = U8();
            int len;
            switch (type)
            {
                case 0x30: return (long)U8();
                case 0x34: return Int(2);
                case 0x38: return Int(4);
                case 0x7F: return Int(8);
                case 0x32: return (long)U8();
                case 0x3E: return BitConverter.Int64BitsToDouble(I64());
                case 0x26: case 0x68: U8(); len = U8(); return len == 0 ? null : Int(len);
                case 0x6D: U8(); len = U8(); return len == 0 ? null : len == 4 ? BitConverter.Int32BitsToSingle(I32()) : BitConverter.Int64BitsToDouble(I64());
                case 0x6E:
                    U8(); len = U8();
                    if (len == 0) return null;
                    return len == 4 ? I32() / 10000.0 : (((long)I32() << 32) | U32()) / 10000.0;
                case 0x6F:
                    U8(); len = U8();
                    if (len == 0) return null;
                    if (len == 4) { int days = U16(), mins = U16(); return new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins); }
                    int d = I32(); uint t = U32();
                    return new DateTime(1900, 1, 1).AddDays(d).AddMilliseconds(Math.Round(t * 10 / 3.0));
                case 0x6A:
                case 0x6C:
                    {
                        U8(); U8(); int scale = U8(); len = U8();
                        if (len == 0) return null;
                        bool pos = U8() == 1;
                        // Decimal, numeric and money values become double here, so digits beyond
                        // double precision are lost, while SQL Server keeps them exact.
                        var mag = new System.Numerics.BigInteger(Take(len - 1), isUnsigned: true);
                        double v = (double)mag / Math.Pow(10, scale);
                        return pos ? v : -v;
                    }
                case 0x28: len = U8(); return len == 0 ? null : Date3(Take(3), 0);
                case 0x29: { int scale = U8(); len = U8(); return len == 0 ? null : Time(Take(len), len, scale).ToString(); }
                case 0x2A:
                case 0x2B:
                    {
                        int scale = U8(); len = U8();
                        if (len == 0) return null;
                        var d2 = Take(len);
                        int tl = len - (type == 0x2A ? 3 : 5);
                        return Date3(d2, tl) + Time(d2, tl, scale);
                    }
                case 0x24: len = U8(); len = U8(); return len == 0 ? null : new Guid(Take(16)).ToString().ToUpperInvariant();
                case 0xA7:
                case 0xAF:
                case 0xE7:
                case 0xEF:
                case 0xA5:
                case 0xAD:
                    {
                        int max = U16();
                        bool text = type != 0xA5 && type != 0xAD;
                        if (text) Take(5);
                        byte[] raw;
                        if (max == 0xFFFF) raw = Plp();
                        else { len = U16(); raw = len == 0xFFFF ? null : Take(len); }
                        if (raw == null) return null;
                        if (!text) return raw;
                        return type is 0xE7 or 0xEF ? Encoding.Unicode.GetString(raw) : Ansi.GetString(raw);
                    }
                case 0x23:
                case 0x63:
                case 0x22:
                    {
                        I32();
                        if (type != 0x22) Take(5);
                        len = I32();
                        if (len == -1) return null;
                        var raw = Take(len);
                        return type == 0x63 ? Encoding.Unicode.GetString(raw) : type == 0x23 ? Ansi.GetString(raw) : raw;
                    }
                default: throw new SqlError($"Parameter type 0x{type:X2} is not supported.");
            }
        }
    }
}

/// <summary>Builds the token stream of one server reply.</summary>
sealed class TokenWriter
{
    readonly MemoryStream ms = new();
    int lastDone = -1;
    public bool Failed;

    public byte[] ToArray() => ms.ToArray();
    public void Byte(byte v) => ms.WriteByte(v);
    public void Bytes(byte[] v) => ms.Write(v);
    public void U16(int v) { Span<byte> s = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(s, (ushort)v); ms.Write(s); }
    public void U16BE(int v) { Span<byte> s = stackalloc byte[2]; BinaryPrimitives.WriteUInt16BigEndian(s, (ushort)v); ms.Write(s); }
    public void I32(int v) { Span<byte> s = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(s, v); ms.Write(s); }
    public void I64(long v) { Span<byte> s = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(s, v); ms.Write(s); }
    public void BVarChar(string v) { Byte((byte)v.Length); Bytes(Encoding.Unicode.GetBytes(v)); }

    public void EnvChange(byte type, string now, string old)
    {
        Byte(0xE3);
        U16(3 + 2 * (now.Length + old.Length));
        Byte(type);
        BVarChar(now);
        BVarChar(old);
    }

    public void EnvChangeBytes(byte type, byte[] now, byte[] old)
    {
        Byte(0xE3);
        U16(3 + now.Length + old.Length);
        Byte(type);
        Byte((byte)now.Length); Bytes(now);
        Byte((byte)old.Length); Bytes(old);
    }

    /// <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); MORE (0x01) is set on all but the last.</summary>
    public void Done(byte token, int status, int curCmd, long count)
    {
        if (lastDone >= 0) { var b = ms.GetBuffer(); b[lastDone] |= 1; }
        Byte(token);
        lastDone = (int)ms.Position;
        U16(status);
        U16(curCmd);
        I64(count);
    }

    public void ReturnStatus(int v) { Byte(0x79); I32(v); }

    /// <summary>
    /// The error number defaults to one fixed value, and the class, state and line are fixed at 16,
    /// 1 and 1, where SQL Server reports those of the actual error.
    /// </summary>
    public void Error(string message, int number = 208)
    {
        Failed = true;
        var text = Encoding.Unicode.GetBytes(message);
        var server = Encoding.Unicode.GetBytes("localhost");
        Byte(0xAA);
        U16(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4);
        I32(number);
        Byte(1);
        Byte(16);
        U16(message.Length);
        Bytes(text);
        Byte((byte)(server.Length / 2));
        Bytes(server);
        Byte(0);
        I32(1);
    }
}

sealed class SqlError : Exception
{
    public SqlError(string message) : base(message) { }
}
