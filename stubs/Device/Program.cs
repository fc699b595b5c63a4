// Stand-in for a handheld device (stocktake scanner, price-check kiosk, shelf-label printer, combined unit).
// It plays one device for DalreLia: answers discovery probes (DiscoveryRequest/DiscoveryResponse), serves
// SyncClient.vb's TCP sync protocol for its type, keeps its state in <data folder>/device.db (the SQLite
// file that SyncDeviceOperationsLocal edits), and records scans "code,location,count" from stdin or a file.
// Usage: DeviceStandIn <type name|number> <device id> <name> <[address:]sync port> <data folder> [scans file]
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;
using Valtatia.Extensions;

enum DeviceType : byte { Unknown, StocktakeScanner, PriceCheckKiosk, ShelfLabelPrinter, CombinedStocktakeShelfLabel, ShelfLabelPrinterV2, StocktakeScannerV2 }

static class Device
{
    const int DiscoveryPort = 6789, Magic = unchecked((int)0x8450C258);
    static readonly object Gate = new();
    static DeviceType Type;
    static Guid Id;
    static string Name = "", DbPath = "", Cfg = "", Levels = "", Items = "", Codes = "", Products = "", Barcodes = "";
    static bool Stocktake, Product;

    static int Main(string[] args)
    {
        if (args.Length < 5 || !Enum.TryParse(args[0], true, out Type) || !Enum.IsDefined(Type) || Type == DeviceType.Unknown)
        {
            Console.Error.WriteLine("usage: DeviceStandIn <type name|number 1-6> <device id> <name> <[address:]sync port> <data folder> [scans file]");
            return 2;
        }
        Id = Guid.Parse(args[1]);
        Name = args[2];
        var sync = args[3].Contains(':') ? IPEndPoint.Parse(args[3]) : new IPEndPoint(IPAddress.Any, int.Parse(args[3]));
        Directory.CreateDirectory(args[4]);
        DbPath = Path.Combine(args[4], "device.db");
        // Table names as SyncDeviceOperationsLocal.Begin names them; product devices keep a Config table too.
        Stocktake = Type is DeviceType.StocktakeScanner or DeviceType.StocktakeScannerV2 or DeviceType.CombinedStocktakeShelfLabel;
        Product = Type != DeviceType.StocktakeScanner && Type != DeviceType.StocktakeScannerV2;
        var pre = Type == DeviceType.CombinedStocktakeShelfLabel ? "DB" : "";
        (Cfg, Levels, Items, Codes) = (pre + "Config", pre + "StockLevels", pre + "StockItems", pre + "StockCodes");
        (Products, Barcodes) = pre == "" ? ("Products", "Barcodes") : ("DBProduct", "DBBarcode");
        EnsureSchema();

        var udp = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
        udp.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
        udp.Bind(new IPEndPoint(sync.Address, DiscoveryPort));
        var tcp = new TcpListener(sync);
        tcp.Start();
        Console.WriteLine($"{Type} '{Name}' {Id}: sync on {sync}, discovery on {sync.Address}:{DiscoveryPort}, state in {DbPath}");
        Background(() => Discovery(udp, sync.Port));
        Background(() => ReadScans(Console.In));
        if (args.Length > 5) Background(() => FollowScans(args[5]));
        while (true)
        {
            var client = tcp.AcceptTcpClient();
            Background(() =>
            {
                using (client)
                    try { Serve(client.GetStream()); }
                    catch (Exception e) { Console.Error.WriteLine($"sync connection ended: {e.Message}"); }
            });
        }
    }

    static void Background(Action a) => new Thread(() => a()) { IsBackground = true }.Start();

    // ---- discovery: answer every probe from this device's own address to (requester, RespondPort) ----
    static void Discovery(Socket udp, int syncPort)
    {
        var buffer = new byte[2048];
        while (true)
        {
            EndPoint from = new IPEndPoint(IPAddress.Any, 0);
            int n = udp.ReceiveFrom(buffer, ref from);
            try
            {
                var req = new MemoryStream(buffer, 0, n);
                if (req.ReadInteger() != Magic || req.ReadByte() != 0) continue;
                var to = new IPEndPoint(((IPEndPoint)from).Address, req.ReadInteger());
                var r = new MemoryStream();
                r.WriteInteger(Magic);
                r.WriteBoolean(true);
                r.WriteGuid(Id);
                r.WriteBoolean(true);   // Available
                r.WriteByte((byte)Type);
                r.WriteInteger(syncPort);
                r.WriteString(Name);
                foreach (var v in new[] { 1, 0, 0, 0 }) r.WriteInteger(v);
                lock (Gate)
                {
                    if (Stocktake) r.WriteGuid(StocktakeId());
                    if (Product) r.WriteDateTime(ProductTimestamp());
                }
                udp.SendTo(r.ToArray(), to);
            }
            catch (Exception e) { Console.Error.WriteLine($"discovery: {e.Message}"); }
        }
    }

    // ---- sync: command byte, request, reply, then the command byte as the ack ----
    static void Serve(NetworkStream s)
    {
        var br = new BinaryReader(s, Encoding.UTF8, true);
        var snapshot = new List<object[]>();
        for (int b; (b = s.ReadByte()) >= 0;)
        {
            int op = Op(b);
            if (op < 0) { Console.Error.WriteLine($"command 0x{b:X2} is not one of a {Type}'s; closing"); return; }
            Console.WriteLine($"command 0x{b:X2}");
            lock (Gate) Run(op, s, br, snapshot);
            s.WriteByte((byte)b);
            if (op == 0xFF) return;
            if (op == 0xFE) { s.Close(); Console.WriteLine("killed"); Environment.Exit(0); }
        }
    }

    // Maps a command byte to the combined unit's numbering (SyncClient.SyncCommand); -1 if the type has no such command.
    static int Op(int b)
    {
        if (b is 0 or 0xFE or 0xFF) return b;
        if (Stocktake && b == 0x0D) return 0xFF;
        if (!Product) return b <= 0x0C ? b : -1;
        if (!Stocktake) return b <= 0x08 ? b + 0x0D : Type == DeviceType.ShelfLabelPrinterV2 && b <= 0x0A ? b + 2 : -1;
        return b <= 0x15 ? b : -1;
    }

    static void Run(int op, Stream s, BinaryReader br, List<object[]> snapshot)
    {
        switch (op)
        {
            case 0x01: s.WriteGuid(StocktakeId()); break;
            case 0x02: SetConfig("CurrentStocktakeID", Hex(s.ReadGuid())); break;
            case 0x03: s.ReadInteger(); Exec($"DELETE FROM [{Items}]"); break;
            case 0x04:
                Batch(s, br, (c, d, r) => c.Exec($"INSERT OR REPLACE INTO [{Items}] ([ItemID],[Code],[Description],[Price],[IsPromotion]) VALUES (@0,@1,@2,@3,@4)",
                    d.ReadInteger(), d.ReadString(), d.ReadString(), r.ReadDecimal(), r.ReadBoolean()));
                break;
            case 0x05: s.ReadInteger(); Exec($"DELETE FROM [{Codes}]"); break;
            case 0x06:
                Batch(s, br, (c, d, r) => c.Exec($"INSERT OR REPLACE INTO [{Codes}] ([CodeID],[ItemID],[Code]) VALUES (@0,@1,@2)", d.ReadInteger(), d.ReadInteger(), d.ReadString()));
                break;
            case 0x07: s.WriteInteger(Convert.ToInt32(Scalar($"SELECT COUNT(*) FROM [{Levels}]"))); break;
            case 0x08:
                snapshot.Clear();
                using (var c = Open())
                using (var q = c.Command($"SELECT [LevelID],[User],[ItemID],[Location],[Count],[Timestamp] FROM [{Levels}] ORDER BY rowid").ExecuteReader())
                    while (q.Read()) snapshot.Add(new object[] { ToGuid(q.GetString(0)), q.GetString(1), q.GetInt32(2), q.GetInt32(3), q.GetInt32(4), q.GetInt64(5) });
                s.WriteInteger(snapshot.Count);
                break;
            case 0x09:
            {
                bool z = br.ReadBoolean();
                int offset = s.ReadInteger(), count = s.ReadInteger();
                var page = snapshot.Skip(offset).Take(count).ToList();
                var data = Pack(z, m =>
                {
                    foreach (var l in page)
                    {
                        m.WriteGuid((Guid)l[0]); m.WriteString((string)l[1]); m.WriteInteger((int)l[2]);
                        m.WriteInteger((int)l[3]); m.WriteInteger((int)l[4]); m.WriteDateTime(new DateTime((long)l[5]));
                    }
                });
                s.WriteInteger(page.Count); s.WriteInteger(data.Length); s.WriteBytes(data);
                break;
            }
            case 0x0A: Exec($"DELETE FROM [{Levels}]"); break;
            case 0x0B:
            {
                bool z = br.ReadBoolean();
                var db = File.ReadAllBytes(DbPath);
                if (z) { var c = Pack(true, m => m.WriteBytes(db)); s.WriteInteger(db.Length); s.WriteInteger(c.Length); s.WriteBytes(c); }
                else { s.WriteInteger(db.Length); s.WriteBytes(db); }
                break;
            }
            case 0x0C:
            {
                bool z = br.ReadBoolean();
                byte[] db;
                if (z) { s.ReadInteger(); db = Unpack(true, s.ReadBytes(s.ReadInteger())).ToArray(); }
                else db = s.ReadBytes(s.ReadInteger());
                File.WriteAllBytes(DbPath + ".new", db);
                File.Move(DbPath + ".new", DbPath, true);
                EnsureSchema();
                break;
            }
            case 0x0E: Exec($"DELETE FROM [{Products}]"); break;
            case 0x0F:
            {
                bool info = Convert.ToInt32(Scalar($"SELECT COUNT(*) FROM pragma_table_info('{Products}') WHERE name = 'InfoFlags'")) > 0;
                var price = Type == DeviceType.ShelfLabelPrinterV2 ? "Price" : "StandardPrice";
                Batch(s, br, (c, d, r) =>
                {
                    string code = d.ReadString(), description = d.ReadString();
                    decimal standard = r.ReadDecimal();
                    int f = d.ReadByte();
                    string condition = (f & 1) != 0 ? r.ReadChar().ToString() : "", priceFlag = (f & 2) != 0 ? r.ReadChar().ToString() : "";
                    decimal? current = (f & 4) != 0 ? r.ReadDecimal() : null;
                    long? promo = (f & 8) != 0 ? (long)(d.ReadDateTime() - DateTime.UnixEpoch).TotalSeconds : null;
                    string? infoFlags = (f & 0x10) != 0 ? d.ReadString() : null;
                    c.Exec($"INSERT OR REPLACE INTO [{Products}] ([ProductCode],[Description],[{price}],[Condition],[PriceFlag],[CurrentPrice],[PromoEndDate]{(info ? ",[InfoFlags]" : "")}) VALUES (@0,@1,@2,@3,@4,@5,@6{(info ? ",@7" : "")})",
                        code, description, standard, condition, priceFlag, current, promo, infoFlags);
                });
                break;
            }
            case 0x10: Exec($"DELETE FROM [{Barcodes}]"); break;
            case 0x11: Batch(s, br, (c, d, r) => c.Exec($"INSERT OR REPLACE INTO [{Barcodes}] ([Barcode],[ProductCode]) VALUES (@0,@1)", d.ReadString(), d.ReadString())); break;
            case 0x12: s.WriteString(Scalar($"SELECT [Value] FROM [{Cfg}] WHERE [Key] = 'Configuration'") as string ?? ""); break;
            case 0x13: SetConfig("Configuration", s.ReadString()); break;
            case 0x14: s.WriteDateTime(ProductTimestamp()); break;
            case 0x15: SetConfig("ProductDataTimestamp", s.ReadDateTime().Ticks.ToString()); break;
        }
    }

    // A batch: compression flag, record count, byte length, records (raw deflate when compressed), all in one transaction.
    static void Batch(Stream s, BinaryReader br, Action<SqliteConnection, Stream, BinaryReader> record)
    {
        bool z = br.ReadBoolean();
        int count = s.ReadInteger();
        var d = Unpack(z, s.ReadBytes(s.ReadInteger()));
        var r = new BinaryReader(d, Encoding.UTF8);
        using var c = Open();
        c.Exec("BEGIN");
        for (int i = 0; i < count; i++) record(c, d, r);
        c.Exec("COMMIT");
    }

    static byte[] Pack(bool z, Action<Stream> write)
    {
        var m = new MemoryStream();
        if (!z) write(m);
        else using (var zs = new DeflateStream(m, CompressionMode.Compress, true)) write(zs);
        return m.ToArray();
    }

    static MemoryStream Unpack(bool z, byte[] data)
    {
        if (!z) return new MemoryStream(data);
        var m = new MemoryStream();
        using (var zs = new DeflateStream(new MemoryStream(data), CompressionMode.Decompress)) zs.CopyTo(m);
        m.Position = 0;
        return m;
    }

    // ---- scans: "code,location,count" -> a stock level row for the item with that code or barcode ----
    static void ReadScans(TextReader input)
    {
        for (string? line; (line = input.ReadLine()) != null;) Scan(line);
    }

    static void FollowScans(string path)
    {
        while (!File.Exists(path)) Thread.Sleep(300);
        using var input = new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete));
        while (true)
        {
            var line = input.ReadLine();
            if (line == null) Thread.Sleep(300); else Scan(line);
        }
    }

    static void Scan(string line)
    {
        var p = line.Split(',', StringSplitOptions.TrimEntries);
        if (p.Length == 1 && p[0] == "") return;
        if (p.Length != 3 || !int.TryParse(p[1], out var location) || location is < 0 or > 999 || !int.TryParse(p[2], out var count))
        {
            Console.Error.WriteLine($"scan refused: '{line}' is not code,location(0-999),count");
            return;
        }
        if (!Stocktake) { Console.Error.WriteLine($"scan refused: a {Type} takes no stock scans"); return; }
        lock (Gate)
        {
            var item = Scalar($"SELECT [ItemID] FROM [{Items}] WHERE [Code] = @0 UNION ALL SELECT [ItemID] FROM [{Codes}] WHERE [Code] = @0 LIMIT 1", p[0]);
            if (item == null) { Console.Error.WriteLine($"scan refused: unknown item code or barcode '{p[0]}'"); return; }
            var level = Hex(Guid.NewGuid());
            Exec($"INSERT INTO [{Levels}] ([LevelID],[User],[ItemID],[Location],[Count],[Timestamp],[Uploaded]) VALUES (@0,@1,@2,@3,@4,@5,0)",
                level, Name, item, location, count, DateTime.UtcNow.Ticks);
            Console.WriteLine($"scan recorded: level {level}, item {item}, location {location}, count {count}");
        }
    }

    // ---- the SQLite state (device.db) ----
    static void EnsureSchema()
    {
        var sql = $"CREATE TABLE IF NOT EXISTS [{Cfg}] ([Key] TEXT PRIMARY KEY, [Value] TEXT);";
        if (Stocktake)
            sql += $"CREATE TABLE IF NOT EXISTS [{Levels}] ([LevelID] TEXT PRIMARY KEY, [User] TEXT, [ItemID] INTEGER, [Location] INTEGER, [Count] INTEGER, [Timestamp] INTEGER, [Uploaded] INTEGER);" +
                   $"CREATE TABLE IF NOT EXISTS [{Items}] ([ItemID] INTEGER PRIMARY KEY, [Code] TEXT, [Description] TEXT, [Price] REAL, [IsPromotion] INTEGER);" +
                   $"CREATE TABLE IF NOT EXISTS [{Codes}] ([CodeID] INTEGER PRIMARY KEY, [ItemID] INTEGER, [Code] TEXT);";
        if (Product)
            sql += $"CREATE TABLE IF NOT EXISTS [{Products}] ([ProductCode] TEXT PRIMARY KEY, [Description] TEXT, [{(Type == DeviceType.ShelfLabelPrinterV2 ? "Price" : "StandardPrice")}] REAL, " +
                   $"[Condition] TEXT, [PriceFlag] TEXT, [CurrentPrice] REAL NULL, [PromoEndDate] INTEGER NULL" +
                   $"{(Type is DeviceType.ShelfLabelPrinterV2 or DeviceType.CombinedStocktakeShelfLabel ? ", [InfoFlags] TEXT NULL" : "")});" +
                   $"CREATE TABLE IF NOT EXISTS [{Barcodes}] ([Barcode] TEXT PRIMARY KEY, [ProductCode] TEXT);";
        Exec(sql);
    }

    static Guid StocktakeId() => Scalar($"SELECT [Value] FROM [{Cfg}] WHERE [Key] = 'CurrentStocktakeID'") is string v && v != "" ? ToGuid(v) : Guid.Empty;
    static DateTime ProductTimestamp() => Scalar($"SELECT [Value] FROM [{Cfg}] WHERE [Key] = 'ProductDataTimestamp'") is string v ? new DateTime(long.Parse(v)) : DateTime.MinValue;
    static void SetConfig(string key, string value) => Exec($"REPLACE INTO [{Cfg}] ([Key],[Value]) VALUES (@0,@1)", key, value);

    // Guids are kept as 32 uppercase hex digits of ToByteArray, as SyncDeviceOperationsLocal writes and matches them.
    static string Hex(Guid g) => Convert.ToHexString(g.ToByteArray());
    static Guid ToGuid(string v) => v.Contains('-') ? Guid.Parse(v) : new Guid(Convert.FromHexString(v));

    // No pooling, so no handle stays open on the file that DownloadDatabase sends and UploadDatabase replaces.
    static SqliteConnection Open()
    {
        var c = new SqliteConnection($"Data Source={DbPath};Pooling=False");
        c.Open();
        return c;
    }

    static SqliteCommand Command(this SqliteConnection c, string sql, params object?[] args)
    {
        var cmd = c.CreateCommand();
        cmd.CommandText = sql;
        for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@" + i, args[i] ?? DBNull.Value);
        return cmd;
    }

    static int Exec(this SqliteConnection c, string sql, params object?[] args) { using var cmd = c.Command(sql, args); return cmd.ExecuteNonQuery(); }
    static int Exec(string sql, params object?[] args) { using var c = Open(); return c.Exec(sql, args); }
    static object? Scalar(string sql, params object?[] args) { using var c = Open(); using var cmd = c.Command(sql, args); return cmd.ExecuteScalar(); }
}
