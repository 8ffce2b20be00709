' Stand-in for SQL Server (not SQL Server): a TDS 7.4 listener for System.Data.SqlClient that runs T-SQL on PostgreSQL 15.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql

''' <summary>
''' Accepts System.Data.SqlClient connections over TDS on a loopback port and runs their requests
''' through Session against one PostgreSQL database. Main first applies SetupSql (collation, tsql_*
''' helpers, sys and tsql_is views) and loads Session's metadata. With --load it instead runs a
''' GO-separated script and exits 1 if any batch raised an error. Each client gets a background
''' thread in Serve, which answers an optional prelogin and checks the login's address, user,
''' password and database. It then loops, dispatching batches, RPCs, transaction requests and bulk
''' loads to the session and sending back its buffered tokens, until a read fails or an unknown
''' message type arrives.
''' </summary>
Module Program
  Private Port As Integer = 1433, User As String = "vehiclestats", Password As String = "vehiclestats", AllowList As String

  Function Main(args As String()) As Integer
    Dim load As String = Nothing
    Session.PgConnString = "Host=127.0.0.1;Port=5432;Username=vehiclestats;Password=vehiclestats;Database=vehiclestats"
    For i = 0 To args.Length - 2
      Select Case args(i)
        Case "--port" : Port = CInt(args(i + 1))
        Case "--pg" : Session.PgConnString = args(i + 1)
        Case "--database" : Session.DbNameCfg = args(i + 1)
        Case "--user" : User = args(i + 1)
        Case "--password" : Password = args(i + 1)
        Case "--allow-list" : AllowList = args(i + 1)
        Case "--load" : load = args(i + 1)
      End Select
    Next
    Session.PgConnString &= ";Include Error Detail=true"
    Using pg As New NpgsqlConnection(Session.PgConnString)
      pg.Open()
      Using cmd As New NpgsqlCommand(SetupSql, pg) : cmd.ExecuteNonQuery() : End Using
      Session.LoadMeta(pg)
    End Using
    If load IsNot Nothing Then Return LoadScript(load)
    ' Binds only the loopback address, whereas SQL Server can accept connections from other
    ' machines.
    Dim listener As New TcpListener(IPAddress.Loopback, Port)
    listener.Start()
    Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{Port} (PostgreSQL backend)")
    Do
      Dim c = listener.AcceptTcpClient()
      Dim t As New Threading.Thread(Sub() Serve(c)) With {.IsBackground = True}
      t.Start()
    Loop
  End Function

  ' --load FILE: runs a T-SQL script split on GO lines.
  Function LoadScript(path As String) As Integer
    Dim s As New Session()
    Dim batches As New List(Of String), cur As New StringBuilder()
    For Each line In File.ReadAllLines(path)
      If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
        batches.Add(cur.ToString()) : cur.Clear()
      Else
        cur.AppendLine(line)
      End If
    Next
    batches.Add(cur.ToString())
    Dim failed = 0, n = 0
    For Each b In batches
      n += 1
      If b.Trim() = "" Then Continue For
      Dim before = s.Errors.Count
      s.Out = New TokenWriter()
      s.RunBatch(b)
      For Each e In s.Errors.Skip(before)
        Console.Error.WriteLine($"Batch {n}, line {e.Line}: Msg {e.Number}, Level {e.Severity}: {e.Message}")
      Next
      If s.Errors.Count > before Then failed += 1
    Next
    Console.WriteLine($"{path}: {batches.Count} batches, {failed} failed")
    Return If(failed > 0, 1, 0)
  End Function

  Private Function ReadLogin(b As Byte(), ByRef user As String, ByRef pwd As String, ByRef db As String, ByRef host As String, ByRef app As String) As Integer
    Dim readString = Function(off As Integer, pw As Boolean) As String
              Dim o = BitConverter.ToUInt16(b, off), n = BitConverter.ToUInt16(b, off + 2)
              Dim bytes = b.Skip(o).Take(n * 2).ToArray()
              If pw Then
                For i = 0 To bytes.Length - 1
                  Dim x = bytes(i) Xor &HA5
                  bytes(i) = CByte(((x And &HF) << 4) Or (x >> 4))
                Next
              End If
              Return Encoding.Unicode.GetString(bytes)
            End Function
    host = readString(36, False) : user = readString(40, False) : pwd = readString(44, True) : app = readString(48, False) : db = readString(68, False)
    Return BitConverter.ToInt32(b, 8)
  End Function

  Private Sub Serve(client As TcpClient)
    Dim addr = CType(client.Client.RemoteEndPoint, IPEndPoint).Address
    If addr.IsIPv4MappedToIPv6 Then addr = addr.MapToIPv4()
    Dim ts As New TdsStream(client.GetStream())
    Dim sess As Session = Nothing
    Try
      Dim payload As Byte() = Nothing
      Dim type = ts.ReadMessage(payload)
      If type = &H12 Then
        Dim resp As New MemoryStream(), w As New BinaryWriter(resp)
        Dim opts = {(0, New Byte() {15, 0, 7, &HD0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {}), (4, New Byte() {0})}
        Dim off = opts.Length * 5 + 1
        For Each o In opts
          w.Write(CByte(o.Item1)) : w.Write(CByte(off >> 8)) : w.Write(CByte(off And &HFF)) : w.Write(CByte(0)) : w.Write(CByte(o.Item2.Length))
          off += o.Item2.Length
        Next
        w.Write(CByte(&HFF))
        For Each o In opts : w.Write(o.Item2) : Next
        ts.Send(4, resp.ToArray())
        type = ts.ReadMessage(payload)
      End If
      If type <> &H10 Then Return
      Dim u As String = Nothing, p As String = Nothing, db As String = Nothing, host As String = Nothing, app As String = Nothing
      Dim pkt = ReadLogin(payload, u, p, db, host, app)
      Dim tw As New TokenWriter()
      Dim fail = Sub(num As Integer, cls As Integer, msg As String)
                   tw.Message(True, num, 1, CByte(cls), msg, "", 1)
                 End Sub
      Dim allowed = True
      If AllowList IsNot Nothing Then
        Dim ips = If(File.Exists(AllowList), File.ReadAllLines(AllowList).Select(Function(x) x.Trim()).ToList(), New List(Of String))
        allowed = ips.Contains(addr.ToString())
        If Not allowed Then fail(40615, 14, $"Cannot open server 'azurevehiclestats' requested by the login. Client with IP address '{addr}' is not allowed to access the server.  To enable access, use the Azure Management Portal or run sp_set_firewall_rule on the master database to create a firewall rule for this IP address or address range.  It may take up to five minutes for this change to take effect.")
      End If
      ' Only the single user and password given on the command line are accepted, whereas SQL
      ' Server checks each login against its own set of logins.
      If allowed AndAlso (u <> User OrElse p <> Password) Then
        fail(18456, 14, $"Login failed for user '{u}'.") : allowed = False
      End If
      Dim master = db.Equals("master", StringComparison.OrdinalIgnoreCase) ' SQL Server's system database: the same PostgreSQL database
      If allowed AndAlso db <> "" AndAlso Not master AndAlso Not db.Equals(Session.DbNameCfg, StringComparison.OrdinalIgnoreCase) Then
        fail(4060, 11, $"Cannot open database ""{db}"" requested by the login. The login failed.")
        fail(18456, 14, $"Login failed for user '{u}'.") : allowed = False
      End If
      If Not allowed Then
        tw.Done(&HFD, 2, 0, 0) : ts.Send(4, tw.Ms.ToArray()) : Return
      End If
      sess = New Session() With {.UserName = u, .HostName = host, .AppName = app, .CurDb = If(master, "master", Session.DbNameCfg), .LoginDb = .CurDb}
      Dim size = If(pkt >= 512 AndAlso pkt <= 32767, pkt, 4096)
      tw.EnvChange(1, sess.CurDb, "master")
      tw.Message(False, 5701, 2, 0, $"Changed database context to '{sess.CurDb}'.", "", 1)
      tw.EnvChange(2, "us_english", "")
      tw.EnvChangeBytes(7, TdsType.DefaultCollation, {})
      tw.LoginAck()
      tw.EnvChange(4, CStr(size), "4096")
      tw.Done(&HFD, 0, 0, 0)
      ts.Send(4, tw.Ms.ToArray())
      ts.PacketSize = size
      Do
        type = ts.ReadMessage(payload)
        If type < 0 Then Exit Do
        If (ts.LastStatus And &H8) <> 0 Then sess.ResetSession()
        sess.Out = New TokenWriter()
        Select Case type
          Case 1
            Dim h = BitConverter.ToInt32(payload, 0)
            sess.RunBatch(Encoding.Unicode.GetString(payload, h, payload.Length - h))
          Case 3 : Rpc(sess, payload)
          Case 14
            Dim h = BitConverter.ToInt32(payload, 0)
            sess.TmRequest(BitConverter.ToUInt16(payload, h))
          Case 7 : sess.BulkLoad(payload)
          Case 6 : sess.Out.Done(&HFD, &H20, 0, 0)
          Case Else : Exit Do
        End Select
        ts.Send(4, sess.Out.Ms.ToArray())
      Loop
    Catch ex As IOException
    Catch ex As Exception
      Console.Error.WriteLine("stand-in: " & ex.ToString())
    Finally
      Try
        sess?.Pg.Dispose()
      Catch
      End Try
      client.Close()
    End Try
  End Sub

  Private ReadOnly ProcIds As New Dictionary(Of Integer, String) From {{10, "sp_executesql"}, {1, "sp_cursor"}, {11, "sp_prepare"}, {12, "sp_execute"}, {13, "sp_prepexec"}, {15, "sp_unprepare"}}

  Private Sub Rpc(sess As Session, payload As Byte())
    Dim r As New BinaryReader(New MemoryStream(payload), Encoding.Unicode)
    r.BaseStream.Position = BitConverter.ToInt32(payload, 0)
    While r.BaseStream.Position < r.BaseStream.Length
      Dim n = r.ReadUInt16(), name As String
      If n = &HFFFF Then
        Dim id = r.ReadUInt16() : name = If(ProcIds.ContainsKey(id), ProcIds(id), "sp_" & id)
      Else
        name = Encoding.Unicode.GetString(r.ReadBytes(n * 2))
      End If
      r.ReadUInt16()
      Dim args As New List(Of RpcArg)
      Dim bad As TsqlError = Nothing
      While r.BaseStream.Position < r.BaseStream.Length
        Dim nb = payload(CInt(r.BaseStream.Position))
        If nb = &HFF OrElse nb = &HFE OrElse nb = &H80 Then r.ReadByte() : Exit While
        Dim a As New RpcArg With {.Name = TdsType.ReadBVar(r)}
        Dim st = r.ReadByte()
        a.IsOutput = (st And 1) <> 0 : a.IsDefault = (st And 2) <> 0
        Try
          a.Type = TdsType.ReadInfo(r)
          a.Value = a.Type.ReadValue(r)
        Catch ex As TsqlError
          bad = ex : r.BaseStream.Position = r.BaseStream.Length
        End Try
        args.Add(a)
      End While
      name = Text.RegularExpressions.Regex.Replace(name.Substring(name.LastIndexOf("."c) + 1), "[\[\]]", "")
      Dim last = r.BaseStream.Position >= r.BaseStream.Length
      Dim ok As Boolean
      If bad IsNot Nothing Then
        sess.SendError(bad) : ok = False
      Else
        ok = sess.RunRpc(name, args)
      End If
      sess.Out.Done(&HFE, If(last, 0, 1) Or If(ok, 0, 2), &HE0, 0)
    End While
  End Sub

  ''' <summary>
  ''' Several helpers differ from SQL Server. tsql_scope_identity returns lastval(), the session's
  ''' latest sequence value from any table or scope, rather than the last identity value inserted in
  ''' the current scope. tsql_format applies the pattern only to date and timestamp values and
  ''' returns everything else as plain text, whereas FORMAT also formats numbers. tsql_datediff
  ''' counts days for any datepart it does not list. sys.all_objects is a fixed run of synthetic
  ''' rows rather than the real objects. tsql_is.tables and tsql_is.columns always report catalog
  ''' VehicleStats and schema dbo, whatever database is connected.
  ''' </summary>
  Public Const SetupSql As String = "
CREATE COLLATION IF NOT EXISTS ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false);
CREATE TABLE IF NOT EXISTS tsql_meta (tbl text, col text, spelling text, ttype text, ord int, PRIMARY KEY (tbl, col));
CREATE TABLE IF NOT EXISTS tsql_procs (name text PRIMARY KEY, spelling text, body text, created timestamp DEFAULT LOCALTIMESTAMP, modified timestamp DEFAULT LOCALTIMESTAMP);
DO $$ BEGIN CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat); EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;
DO $$ BEGIN
  CREATE AGGREGATE tsql_sum(integer) (sfunc = int4pl, stype = integer);
  CREATE AGGREGATE tsql_sum(bigint) (sfunc = int8pl, stype = bigint);
  CREATE AGGREGATE tsql_sum(numeric) (sfunc = numeric_add, stype = numeric);
  CREATE AGGREGATE tsql_sum(double precision) (sfunc = float8pl, stype = double precision);
EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;
CREATE OR REPLACE FUNCTION tsql_sum2(s integer, v smallint) RETURNS integer LANGUAGE sql IMMUTABLE AS $f$ SELECT CASE WHEN v IS NULL THEN s ELSE COALESCE(s, 0) + v END $f$;
DO $$ BEGIN CREATE AGGREGATE tsql_sum(smallint) (sfunc = tsql_sum2, stype = integer); EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;
CREATE OR REPLACE FUNCTION tsql_rt(v text) RETURNS text LANGUAGE sql IMMUTABLE AS $f$ SELECT rtrim(v) $f$;
CREATE OR REPLACE FUNCTION tsql_rt(v anynonarray) RETURNS anynonarray LANGUAGE sql IMMUTABLE AS $f$ SELECT v $f$;
CREATE OR REPLACE FUNCTION tsql_like(a text, p text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN strpos(p COLLATE ""C"", '[') = 0 THEN lower(a COLLATE ""und-x-icu"") LIKE lower(p COLLATE ""und-x-icu"") ESCAPE ''
  ELSE (a COLLATE ""und-x-icu"") ~* ('^' || replace(replace(regexp_replace(p COLLATE ""und-x-icu"", '([.^$+*?(){}|\\])', '\\\1', 'g'), '%', '.*'), '_', '.') || '$') END $f$;
CREATE OR REPLACE FUNCTION tsql_charindex(n text, h text, s int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN n IS NULL OR h IS NULL THEN NULL ELSE COALESCE(NULLIF(strpos(substr(lower(h COLLATE ""und-x-icu""), greatest(s, 1)), lower(n COLLATE ""und-x-icu"")), 0) + greatest(s, 1) - 1, 0) END $f$;
CREATE OR REPLACE FUNCTION tsql_patindex(p text, h text) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT COALESCE((SELECT min(i) FROM generate_series(1, greatest(length(h), 1)) i WHERE tsql_like(substr(h, i), CASE WHEN left(p, 1) = '%' THEN substr(p, 2) ELSE p END)), 0) $f$;
CREATE OR REPLACE FUNCTION tsql_replace(s text, f text, r text) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN f = '' THEN s ELSE regexp_replace(s COLLATE ""und-x-icu"", regexp_replace(f COLLATE ""und-x-icu"", '([.^$+*?(){}|\[\]\\])', '\\\1', 'g'), replace(r COLLATE ""und-x-icu"", '\', '\\'), 'gi') END $f$;
CREATE OR REPLACE FUNCTION tsql_quotename(s text, q text DEFAULT '[') RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN q = '''' THEN '''' || replace(s COLLATE ""C"", '''', '''''') || '''' WHEN q = '""' THEN '""' || replace(s COLLATE ""C"", '""', '""""') || '""' ELSE '[' || replace(s COLLATE ""C"", ']', ']]') || ']' END $f$;
CREATE OR REPLACE FUNCTION tsql_datediff(p text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE p WHEN 'year' THEN extract(year FROM b)::int - extract(year FROM a)::int
    WHEN 'quarter' THEN (extract(year FROM b)::int * 4 + extract(quarter FROM b)::int) - (extract(year FROM a)::int * 4 + extract(quarter FROM a)::int)
    WHEN 'month' THEN (extract(year FROM b)::int * 12 + extract(month FROM b)::int) - (extract(year FROM a)::int * 12 + extract(month FROM a)::int)
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN floor(extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600)::int
    WHEN 'minute' THEN floor(extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60)::int
    WHEN 'second' THEN floor(extract(epoch FROM date_trunc('second', b) - date_trunc('second', a)))::int
    WHEN 'millisecond' THEN floor(extract(epoch FROM b - a) * 1000)::int
    ELSE b::date - a::date END $f$;
CREATE OR REPLACE FUNCTION tsql_isnumeric(s text) RETURNS int LANGUAGE sql IMMUTABLE AS $f$ SELECT CASE WHEN s COLLATE ""C"" ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' THEN 1 ELSE 0 END $f$;
CREATE OR REPLACE FUNCTION tsql_isdate(s text) RETURNS int LANGUAGE plpgsql AS $f$ BEGIN PERFORM s::timestamp; RETURN 1; EXCEPTION WHEN others THEN RETURN 0; END $f$;
CREATE OR REPLACE FUNCTION tsql_try_cast(s text, t anyelement) RETURNS anyelement LANGUAGE plpgsql AS $f$ BEGIN EXECUTE format('SELECT CAST(%L AS %s)', s, pg_typeof(t)) INTO t; RETURN t; EXCEPTION WHEN others THEN RETURN NULL; END $f$;
CREATE OR REPLACE FUNCTION tsql_scope_identity() RETURNS numeric LANGUAGE plpgsql AS $f$ BEGIN RETURN lastval(); EXCEPTION WHEN others THEN RETURN NULL; END $f$;
CREATE OR REPLACE FUNCTION tsql_format(v anyelement, f text) RETURNS text LANGUAGE sql STABLE AS $f$
  SELECT CASE WHEN pg_typeof(v) IN ('date'::regtype, 'timestamp'::regtype) THEN to_char(v::timestamp, replace(replace(replace(replace(replace(f, 'yyyy', 'YYYY'), 'dd', 'DD'), 'HH', 'HH24'), 'mm', 'MI'), 'MM', 'MM')) ELSE v::text END $f$;
CREATE OR REPLACE FUNCTION tsql_object_id(n text, t text DEFAULT NULL) RETURNS int LANGUAGE sql STABLE AS $f$
  WITH x AS (SELECT lower(regexp_replace(regexp_replace(n, '^.*\.', ''), '[\[\]""]', '', 'g')) AS b)
  SELECT COALESCE(
    (SELECT CASE WHEN t IS NULL OR upper(t) IN ('U', 'V') THEN to_regclass(CASE WHEN x.b LIKE '#%' THEN 'pg_temp.' ELSE 'public.' END || quote_ident(x.b))::oid::int END FROM x),
    (SELECT CASE WHEN t IS NULL OR upper(t) IN ('P', 'PC') THEN (SELECT abs(hashtext(p.name)) FROM tsql_procs p WHERE p.name = x.b) END FROM x)) $f$;
CREATE SCHEMA IF NOT EXISTS sys;
CREATE OR REPLACE VIEW sys.all_objects AS SELECT g AS object_id, ('o' || g)::varchar(128) AS name, 'S'::varchar(2) AS type FROM generate_series(1, 100000) g;
CREATE OR REPLACE VIEW sys.objects AS
  SELECT c.oid::int AS object_id, COALESCE(m.spelling, c.relname)::varchar(128) COLLATE ci AS name, 1 AS schema_id,
    (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::varchar(2) COLLATE ci AS type, (CASE c.relkind WHEN 'v' THEN 'VIEW' ELSE 'USER_TABLE' END)::varchar(60) AS type_desc
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace LEFT JOIN tsql_meta m ON m.tbl = c.relname AND m.col = ''
  WHERE n.nspname = 'public' AND c.relkind IN ('r', 'v') AND c.relname NOT LIKE 'tsql\_%'
  UNION ALL SELECT abs(hashtext(name)), spelling::varchar(128), 1, 'P', 'SQL_STORED_PROCEDURE' FROM tsql_procs;
CREATE OR REPLACE VIEW sys.tables AS SELECT * FROM sys.objects WHERE type = 'U';
CREATE OR REPLACE VIEW sys.views AS SELECT * FROM sys.objects WHERE type = 'V';
CREATE OR REPLACE VIEW sys.procedures AS SELECT * FROM sys.objects WHERE type = 'P';
CREATE OR REPLACE VIEW sys.schemas AS SELECT 1 AS schema_id, 'dbo'::varchar(128) COLLATE ci AS name;
CREATE OR REPLACE VIEW sys.columns AS
  SELECT a.attrelid::int AS object_id, COALESCE(m.spelling, a.attname)::varchar(128) COLLATE ci AS name, a.attnum::int AS column_id, NOT a.attnotnull AS is_nullable
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace LEFT JOIN tsql_meta m ON m.tbl = c.relname AND m.col = a.attname
  WHERE n.nspname = 'public' AND a.attnum > 0 AND NOT a.attisdropped;
CREATE SCHEMA IF NOT EXISTS tsql_is;
CREATE OR REPLACE VIEW tsql_is.tables AS SELECT 'VehicleStats'::varchar(128) AS table_catalog, 'dbo'::varchar(128) COLLATE ci AS table_schema, name AS table_name,
  (CASE type WHEN 'V' THEN 'VIEW' ELSE 'BASE TABLE' END)::varchar(10) AS table_type FROM sys.objects WHERE type IN ('U', 'V');
CREATE OR REPLACE VIEW tsql_is.columns AS SELECT 'VehicleStats'::varchar(128) AS table_catalog, 'dbo'::varchar(128) COLLATE ci AS table_schema, o.name AS table_name, c.name AS column_name,
  c.column_id AS ordinal_position, (CASE WHEN c.is_nullable THEN 'YES' ELSE 'NO' END)::varchar(3) AS is_nullable,
  regexp_replace(t, '\s*\(.*$| identity$', '')::varchar(128) AS data_type,
  (CASE WHEN t ~ 'char|binary' THEN COALESCE(substring(t FROM '\((\d+)\)')::int, CASE WHEN t ~ '\(max\)' THEN -1 ELSE 1 END) WHEN t = 'ntext' THEN 1073741823 WHEN t = 'text' THEN 2147483647 END) AS character_maximum_length
  FROM sys.columns c JOIN sys.objects o ON o.object_id = c.object_id JOIN pg_attribute a ON a.attrelid = c.object_id AND a.attnum = c.column_id
  LEFT JOIN tsql_meta m ON m.tbl = lower(o.name) AND m.col = a.attname
  CROSS JOIN LATERAL (SELECT COALESCE(NULLIF(m.ttype, ''), regexp_replace(regexp_replace(replace(replace(replace(replace(replace(replace(format_type(a.atttypid, a.atttypmod),
    'character varying', 'nvarchar'), 'integer', 'int'), 'boolean', 'bit'), 'numeric', 'decimal'), 'double precision', 'float'), 'character', 'nchar'), '^timestamp.*', 'datetime'), '^text$', 'nvarchar(max)')) AS t) x;
CREATE OR REPLACE VIEW tsql_is.routines AS SELECT 'VehicleStats'::varchar(128) AS routine_catalog, 'dbo'::varchar(128) AS routine_schema, spelling::varchar(128) COLLATE ci AS routine_name,
  'PROCEDURE'::varchar(20) AS routine_type, body AS routine_definition FROM tsql_procs;
"
End Module
