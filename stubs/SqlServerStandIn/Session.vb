' Stand-in for SQL Server: per-connection T-SQL interpreter that runs statements on PostgreSQL (not the real SQL Server).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Imitates one SQL Server session by walking each parsed T-SQL statement in turn, evaluating
''' variables and control flow in process, and sending the translated SQL to its own PostgreSQL
''' connection. Its behaviour follows PostgreSQL wherever the translation passes work through, not
''' SQL Server.
''' </summary>
Public Class Var
  Public Name As String, TType As String, Value As Object = DBNull.Value, IsTable As Boolean
End Class

Public Class Scope
  Public Vars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
  Public ProcName As String = ""
  Public Temps As New List(Of String)
End Class

Public Class ReturnSignal
  Inherits Exception
  Public Value As Integer
End Class
Public Class LoopSignal
  Inherits Exception
  Public IsBreak As Boolean
End Class

Public Class RpcArg
  Public Name As String, Value As Object, IsOutput As Boolean, IsDefault As Boolean, Type As TdsType
End Class

' Column spellings and T-SQL types of the tables created through the stand-in (kept in tsql_meta).
Public Class TableMeta
  Public Spelling As String, Kind As String = "U"
  Public Cols As New List(Of (Low As String, Spelling As String, TType As String))
  Public Function Find(low As String) As (Low As String, Spelling As String, TType As String)
    For Each c In Cols
      If c.Low = low Then Return c
    Next
    Return Nothing
  End Function
End Class

Public Class Session
  Public Shared PgConnString As String, DbNameCfg As String = "VehicleStats"
  Public Shared Meta As New Dictionary(Of String, TableMeta)
  Public Shared ReadOnly MetaLock As New Object()
  Public Shared ReadOnly ProcCache As New Dictionary(Of String, (Body As String, Script As TSqlFragment))

  Public Pg As NpgsqlConnection
  Public Out As New TokenWriter()
  Public UserName As String = "dbo", HostName As String = "", AppName As String = "", CurDb As String = DbNameCfg, LoginDb As String = DbNameCfg
  Public NoCount, FmtOnly, Browse, XactAbort As Boolean
  Public TranCount As Integer, RowCount As Long, LastError As Integer
  Public Errors As New List(Of TsqlError)
  Public TranDescriptor As Long
  ''' <summary>
  ''' This scope is never reset between batches, so a variable declared in one batch stays visible
  ''' in later batches of the session, unlike SQL Server, where variables last only for the batch
  ''' that declares them.
  ''' </summary>
  Private sc As New Scope()
  Private prm As New List(Of NpgsqlParameter)
  Private prmIdx As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
  Private curErr As TsqlError
  Private tryDepth, procDepth As Integer
  Private ReadOnly spell As New Dictionary(Of String, String)
  Private ReadOnly tempMeta As New Dictionary(Of String, TableMeta)
  Private funcArgs As HashSet(Of String)

  Public ReadOnly Property DbName As String
    Get
      Return CurDb
    End Get
  End Property

  Public Sub New()
    Pg = New NpgsqlConnection(PgConnString)
    Pg.Open()
  End Sub

  ' ---------- helpers used by the translator ----------
  Public Sub NoteSpelling(s As String)
    If s IsNot Nothing Then spell(s.ToLowerInvariant()) = s
  End Sub

  ' True when an expression is a bit variable or a column that is bit in every table that has it.
  Public Function IsBit(e As ScalarExpression) As Boolean
    Dim v = TryCast(e, VariableReference)
    If v IsNot Nothing Then
      Dim x As Var = Nothing
      Return sc.Vars.TryGetValue(v.Name, x) AndAlso x.TType = "bit"
    End If
    Dim c = TryCast(e, ColumnReferenceExpression)
    If c Is Nothing OrElse c.MultiPartIdentifier Is Nothing Then Return False
    Dim low = c.MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant(), found = False
    SyncLock MetaLock
      For Each t In Meta.Values.Concat(tempMeta.Values)
        Dim m = t.Find(low)
        If m.TType IsNot Nothing AndAlso m.TType <> "" Then ' "" = a view's column: unknown
          If Not m.TType.StartsWith("bit") Then Return False
          found = True
        End If
      Next
    End SyncLock
    Return found
  End Function

  Public Function IsStringVar(name As String) As Boolean
    Dim v As Var = Nothing
    Return sc.Vars.TryGetValue(name, v) AndAlso Translator.PgTypeOf(v.TType) Like "*char*" OrElse (v IsNot Nothing AndAlso Translator.PgTypeOf(v.TType) = "text")
  End Function

  Public Function Param(name As String) As String
    If name.StartsWith("@@") Then Return GlobalVar(name)
    If funcArgs IsNot Nothing AndAlso funcArgs.Contains(name.ToLowerInvariant()) Then Return Translator.Q(name.TrimStart("@"c))
    Dim ph As String = Nothing
    If prmIdx.TryGetValue(name, ph) Then Return ph
    Dim v As Var = Nothing
    If Not sc.Vars.TryGetValue(name, v) Then Throw New TsqlError(137, $"Must declare the scalar variable ""{name}"".", 15)
    If v.IsTable Then Return Translator.Q(v.Name)
    Return AddParam(v.TType, v.Value, name)
  End Function

  Private Function AddParam(ttype As String, value As Object, Optional key As String = Nothing) As String
    Dim p As New NpgsqlParameter With {.NpgsqlDbType = DbType(ttype), .Value = PgValue(value, ttype)}
    prm.Add(p)
    Dim ph = "$" & prm.Count
    If key IsNot Nothing Then prmIdx(key) = ph
    Return ph
  End Function

  Public Function GlobalVar(name As String) As String
    Select Case name.ToUpperInvariant()
      Case "@@ROWCOUNT" : Return CStr(RowCount)
      Case "@@TRANCOUNT" : Return CStr(TranCount)
      ' LastError changes only when an error is sent or caught and is never set back to 0, so
      ' @@ERROR keeps the last error number after later statements succeed; SQL Server resets it
      ' after every successful statement.
      Case "@@ERROR" : Return CStr(LastError)
      Case "@@IDENTITY" : Return "tsql_scope_identity()"
      ' These are fixed values in this stub: @@SPID is always 51, @@FETCH_STATUS always -1,
      ' @@DATEFIRST always 7 and @@PROCID always 0, whereas SQL Server reports the real session
      ' id, the last cursor fetch, the current SET DATEFIRST value and the running module.
      Case "@@SPID" : Return "51"
      Case "@@FETCH_STATUS" : Return "-1"
      Case "@@DATEFIRST" : Return "7"
      Case "@@PROCID" : Return "0"
      Case "@@SERVERNAME", "@@SERVICENAME" : Return "'SQLSTANDIN'"
      Case "@@LANGUAGE" : Return "'us_english'"
      Case "@@VERSION" : Return "'Microsoft SQL Server 2019 - 15.0.2000 (stand-in on PostgreSQL)'"
    End Select
    Throw New TsqlError(137, $"Must declare the scalar variable ""{name}"".", 15)
  End Function

  Public Function ErrorFunc(nm As String) As String
    If curErr Is Nothing Then Return "NULL"
    Select Case nm
      Case "ERROR_NUMBER" : Return CStr(curErr.Number)
      Case "ERROR_SEVERITY" : Return CStr(curErr.Severity)
      Case "ERROR_STATE" : Return CStr(curErr.State)
      Case "ERROR_LINE" : Return CStr(curErr.Line)
      Case "ERROR_PROCEDURE" : Return AddParam("nvarchar(128)", curErr.Proc)
      Case Else : Return AddParam("nvarchar(4000)", curErr.Message)
    End Select
  End Function

  ' Column names of a table reference (for PIVOT/UNPIVOT)
  Public Function SourceColumns(t As TableReference, tr As Translator) As List(Of String)
    Dim d = TryCast(t, QueryDerivedTable)
    If d IsNot Nothing Then
      Dim n = SelectNames(d.QueryExpression)
      If n IsNot Nothing Then Return n
    End If
    Dim sql = "SELECT * FROM " & If(d IsNot Nothing, "(" & tr.E(d.QueryExpression) & ") AS __s", tr.E(t))
    Dim cols As New List(Of String)
    Using cmd = MakeCmd(sql), r = cmd.ExecuteReader(System.Data.CommandBehavior.SchemaOnly)
      For i = 0 To r.FieldCount - 1 : cols.Add(r.GetName(i)) : Next
    End Using
    Return cols
  End Function

  ' ---------- value and type conversion ----------
  Public Shared Function DbType(ttype As String) As NpgsqlDbType
    Select Case Translator.PgTypeOf(ttype)
      Case "integer" : Return NpgsqlDbType.Integer
      Case "bigint" : Return NpgsqlDbType.Bigint
      Case "smallint" : Return NpgsqlDbType.Smallint
      Case "boolean" : Return NpgsqlDbType.Boolean
      Case "double precision" : Return NpgsqlDbType.Double
      Case "real" : Return NpgsqlDbType.Real
      Case "date" : Return NpgsqlDbType.Date
      Case "timestamptz" : Return NpgsqlDbType.TimestampTz
      Case "time" : Return NpgsqlDbType.Time
      Case "uuid" : Return NpgsqlDbType.Uuid
      Case "bytea" : Return NpgsqlDbType.Bytea
    End Select
    Dim pt = Translator.PgTypeOf(ttype)
    If pt.StartsWith("numeric") Then Return NpgsqlDbType.Numeric
    If pt.StartsWith("timestamp") Then Return NpgsqlDbType.Timestamp
    Return NpgsqlDbType.Text
  End Function

  Private Shared Function PgValue(v As Object, ttype As String) As Object
    If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
    Dim c = ConvertTo(v, ttype)
    If TypeOf c Is DateTime Then Return DateTime.SpecifyKind(CType(c, DateTime), DateTimeKind.Unspecified)
    Return c
  End Function

  ' Converts a value to the .NET type of a T-SQL type (SQL Server's implicit conversion).
  Public Shared Function ConvertTo(v As Object, ttype As String) As Object
    If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
    Dim inv = Globalization.CultureInfo.InvariantCulture
    Try
      Select Case DbType(ttype)
        Case NpgsqlDbType.Integer
          If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
          If TypeOf v Is String Then Return Integer.Parse(CStr(v).Trim(), inv)
          Return System.Convert.ToInt32(If(TypeOf v Is Decimal OrElse TypeOf v Is Double, Math.Truncate(System.Convert.ToDecimal(v)), v))
        Case NpgsqlDbType.Bigint
          If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
          ' Non-string values go through Convert.ToInt64 and Convert.ToInt16, which round 3.7 to
          ' 4. SQL Server truncates to 3 when it converts a decimal to an integer type, as the int
          ' branch above does.
          Return If(TypeOf v Is String, Long.Parse(CStr(v).Trim(), inv), System.Convert.ToInt64(v))
        Case NpgsqlDbType.Smallint
          If TypeOf v Is Boolean Then Return If(CBool(v), 1S, 0S)
          Return If(TypeOf v Is String, Short.Parse(CStr(v).Trim(), inv), System.Convert.ToInt16(v))
        Case NpgsqlDbType.Boolean
          If TypeOf v Is String Then
            ' Any string other than "1" or "true" becomes False here, so 'abc' converts to 0. SQL
            ' Server also accepts 'false' but raises a conversion error for other strings.
            Dim s = CStr(v).Trim().ToLowerInvariant()
            Return s = "1" OrElse s = "true"
          End If
          Return System.Convert.ToBoolean(v)
        Case NpgsqlDbType.Numeric : Return If(TypeOf v Is String, Decimal.Parse(CStr(v), Globalization.NumberStyles.Float, inv), System.Convert.ToDecimal(v))
        Case NpgsqlDbType.Double : Return If(TypeOf v Is String, Double.Parse(CStr(v), inv), System.Convert.ToDouble(v))
        Case NpgsqlDbType.Real : Return If(TypeOf v Is String, Single.Parse(CStr(v), inv), System.Convert.ToSingle(v))
        Case NpgsqlDbType.Date, NpgsqlDbType.Timestamp
          Dim d As DateTime
          If TypeOf v Is DateTime Then
            d = v
          ElseIf TypeOf v Is DateOnly Then
            d = CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
          ElseIf TypeOf v Is DateTimeOffset Then
            d = CType(v, DateTimeOffset).DateTime
          Else
            d = DateTime.Parse(CStr(v), inv)
          End If
          Return If(DbType(ttype) = NpgsqlDbType.Date, d.Date, d)
        Case NpgsqlDbType.TimestampTz
          Return If(TypeOf v Is DateTimeOffset, v, New DateTimeOffset(DateTime.SpecifyKind(System.Convert.ToDateTime(v), DateTimeKind.Utc)))
        Case NpgsqlDbType.Time : Return If(TypeOf v Is TimeSpan, v, TimeSpan.Parse(CStr(v), inv))
        Case NpgsqlDbType.Uuid : Return If(TypeOf v Is Guid, v, Guid.Parse(CStr(v)))
        Case NpgsqlDbType.Bytea : Return If(TypeOf v Is Byte(), v, Encoding.Unicode.GetBytes(CStr(v)))
        Case Else
          Dim s = TdsType.ToText(v)
          Dim m = Regex.Match(ttype, "\((\d+)\)")
          If m.Success AndAlso s.Length > CInt(m.Groups(1).Value) Then s = s.Substring(0, CInt(m.Groups(1).Value))
          Return s
      End Select
    Catch ex As Exception When Not TypeOf ex Is TsqlError
      Throw New TsqlError(245, $"Conversion failed when converting the value '{TdsType.ToText(v)}' to data type {ttype}.", 16)
    End Try
  End Function

  ' ---------- PostgreSQL execution ----------
  Private Function MakeCmd(sql As String) As NpgsqlCommand
    Dim cmd As New NpgsqlCommand(sql, Pg) With {.CommandTimeout = 0}
    For Each p In prm : cmd.Parameters.Add(p) : Next
    prm = New List(Of NpgsqlParameter)
    prmIdx.Clear()
    Return cmd
  End Function

  Private Sub ResetParams()
    prm = New List(Of NpgsqlParameter) : prmIdx.Clear()
  End Sub

  Public Sub Raw(sql As String)
    ResetParams()
    Using cmd = MakeCmd(sql) : cmd.ExecuteNonQuery() : End Using
  End Sub

  Public Class Result
    Public Cols As List(Of Col), Rows As New List(Of Object()), Affected As Integer
  End Class

  ' Runs one translated statement. Inside a transaction a savepoint keeps a failing statement from aborting it.
  Private Function Exec(sql As String, wantRows As Boolean, Optional names As List(Of String) = Nothing, Optional schemaOnly As Boolean = False) As Result
    Dim sp = TranCount > 0
    Dim cmd = MakeCmd(sql)
    Try
      If sp Then Raw("SAVEPOINT tsql_sp")
      Dim res As New Result()
      If wantRows Then
        Using r = cmd.ExecuteReader(System.Data.CommandBehavior.KeyInfo Or If(schemaOnly, System.Data.CommandBehavior.SchemaOnly, System.Data.CommandBehavior.Default))
          res.Cols = BuildCols(r, names)
          If Not schemaOnly Then
            While r.Read()
              Dim vals(r.FieldCount - 1) As Object
              For i = 0 To r.FieldCount - 1
                Try
                  vals(i) = r.GetValue(i)
                Catch ex As InvalidCastException
                  vals(i) = r.GetFieldValue(Of String)(i)
                End Try
              Next
              res.Rows.Add(vals)
            End While
          End If
          res.Affected = If(r.RecordsAffected >= 0, r.RecordsAffected, res.Rows.Count)
        End Using
        FixCols(res)
      Else
        res.Affected = cmd.ExecuteNonQuery()
      End If
      If sp Then Raw("RELEASE SAVEPOINT tsql_sp")
      Return res
    Catch ex As PostgresException
      If sp Then Raw("ROLLBACK TO SAVEPOINT tsql_sp")
      Dim te = MapError(ex)
      If ex.TableName IsNot Nothing Then te = New TsqlError(te.Number, te.Message.Replace("dbo." & ex.TableName & "'", "dbo." & SpellOf(ex.TableName) & "'").Replace("dbo." & ex.TableName & ";", "dbo." & SpellOf(ex.TableName) & ";"), te.Severity)
      If te.Number = 207 OrElse te.Number = 208 Then
        Dim m = Regex.Match(te.Message, "'(.*)'")
        If m.Success Then te = New TsqlError(te.Number, te.Message.Replace(m.Value, "'" & SpellOf(m.Groups(1).Value) & "'"), te.Severity)
      End If
      Throw te
    Finally
      cmd.Dispose()
    End Try
  End Function

  Public Shared Function MapError(ex As PostgresException) As TsqlError
    Dim obj = If(ex.TableName, "")
    Select Case ex.SqlState
      Case "23505"
        Dim kind = If(If(ex.ConstraintName, "").ToLowerInvariant().Contains("pkey") OrElse If(ex.ConstraintName, "").StartsWith("pk", StringComparison.OrdinalIgnoreCase), "PRIMARY KEY", "UNIQUE KEY")
        Dim m = Regex.Match(If(ex.Detail, ""), "=\((.*)\) already")
        Return New TsqlError(If(kind = "PRIMARY KEY", 2627, 2601), $"Violation of {kind} constraint '{ex.ConstraintName}'. Cannot insert duplicate key in object 'dbo.{obj}'. The duplicate key value is ({m.Groups(1).Value}).", 14)
      Case "23503" : Return New TsqlError(547, $"The statement conflicted with the FOREIGN KEY constraint ""{ex.ConstraintName}"". {ex.MessageText}", 16)
      Case "23502" : Return New TsqlError(515, $"Cannot insert the value NULL into column '{ex.ColumnName}', table 'VehicleStats.dbo.{obj}'; column does not allow nulls. INSERT fails.", 16)
      Case "23514" : Return New TsqlError(547, $"The statement conflicted with the CHECK constraint ""{ex.ConstraintName}"".", 16)
      Case "42P01"
        Dim m = Regex.Match(ex.MessageText, """(.*?)""")
        Return New TsqlError(208, $"Invalid object name '{If(m.Success, m.Groups(1).Value, ex.MessageText)}'.", 16)
      Case "42703"
        Dim m = Regex.Match(ex.MessageText, """(.*?)""")
        Return New TsqlError(207, $"Invalid column name '{If(m.Success, m.Groups(1).Value, ex.MessageText)}'.", 16)
      Case "42P07" : Return New TsqlError(2714, "There is already an object with that name in the database. " & ex.MessageText, 16)
      Case "22001" : Return New TsqlError(2628, "String or binary data would be truncated. " & ex.MessageText, 16)
      Case "22012" : Return New TsqlError(8134, "Divide by zero error encountered.", 16)
      Case "22003" : Return New TsqlError(8115, "Arithmetic overflow error. " & ex.MessageText, 16)
      Case "22P02", "22007", "22008" : Return New TsqlError(245, "Conversion failed: " & ex.MessageText, 16)
      Case "21000" : Return New TsqlError(512, "Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression.", 16)
      Case "40P01" : Return New TsqlError(1205, "Transaction was deadlocked and has been chosen as the deadlock victim. Rerun the transaction.", 13)
      Case "42601" : Return New TsqlError(102, "Incorrect syntax: " & ex.MessageText, 15)
    End Select
    Return New TsqlError(8180, ex.MessageText & If(ex.Hint IsNot Nothing, " (" & ex.Hint & ")", ""), 16)
  End Function

  ' ---------- result column metadata ----------
  Private Function BuildCols(r As NpgsqlDataReader, names As List(Of String)) As List(Of Col)
    Dim schema = r.GetColumnSchema()
    Dim cols As New List(Of Col)
    For i = 0 To r.FieldCount - 1
      Dim c = schema(i), pgName = r.GetName(i)
      Dim col As New Col With {.Nullable = True, .Key = If(c.IsKey, False)}
      Dim tm As TableMeta = Nothing, cm As (Low As String, Spelling As String, TType As String) = Nothing
      If c.BaseTableName IsNot Nothing AndAlso c.BaseColumnName IsNot Nothing Then
        SyncLock MetaLock
          If c.BaseTableName.StartsWith("#") Then
            If tempMeta.TryGetValue(c.BaseTableName, tm) Then cm = tm.Find(c.BaseColumnName)
          ElseIf Meta.TryGetValue(c.BaseTableName, tm) Then
            cm = tm.Find(c.BaseColumnName)
          End If
        End SyncLock
        If tm IsNot Nothing Then col.BaseTable = tm.Spelling Else col.BaseTable = SpellOf(c.BaseTableName)
        col.BaseCol = If(cm.Spelling, SpellOf(c.BaseColumnName))
      End If
      If names IsNot Nothing AndAlso names.Count = r.FieldCount Then
        col.Name = names(i)
      ElseIf cm.Spelling IsNot Nothing AndAlso c.BaseColumnName = pgName Then
        col.Name = cm.Spelling
      Else
        col.Name = If(pgName = "?column?", "", SpellOf(pgName))
      End If
      If col.BaseCol Is Nothing AndAlso col.BaseTable IsNot Nothing Then col.BaseCol = col.Name
      col.Identity = cm.TType IsNot Nothing AndAlso cm.TType.EndsWith(" identity")
      If c.IsIdentity = True Then col.Identity = True
      Dim tt = If(cm.TType, "").Replace(" identity", "")
      col.Type = TdsFor(r.GetDataTypeName(i), tt)
      cols.Add(col)
    Next
    Return cols
  End Function

  Private Function SpellOf(low As String) As String
    Dim s As String = Nothing
    If spell.TryGetValue(low, s) Then Return s
    SyncLock MetaLock
      Dim t As TableMeta = Nothing
      If Meta.TryGetValue(low, t) Then Return t.Spelling
      For Each t In Meta.Values
        Dim c = t.Find(low)
        If c.Spelling IsNot Nothing Then Return c.Spelling
      Next
    End SyncLock
    Return low
  End Function

  Private Shared Function DecLen(p As Integer) As Integer
    Return If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17)))
  End Function

  Private Shared Function TdsFor(pgType As String, tt As String) As TdsType
    Dim m = Regex.Match(If(tt <> "", tt, pgType), "\(([^)]*)\)")
    Dim a = If(m.Success, m.Groups(1).Value.Split(","c), {})
    Dim n = If(a.Length > 0 AndAlso a(0) <> "max", CInt(Val(a(0))), -1)
    If tt <> "" Then
      Dim b = tt.Split("("c)(0).Trim()
      Select Case b
        Case "tinyint" : Return TdsType.Make(&H26, 1)
        Case "smallint" : Return TdsType.Make(&H26, 2)
        Case "int" : Return TdsType.Make(&H26, 4)
        Case "bigint" : Return TdsType.Make(&H26, 8)
        Case "bit" : Return TdsType.Make(&H68, 1)
        ' smallmoney gets the same 8-byte descriptor as money, while SQL Server describes
        ' smallmoney as 4 bytes.
        Case "money", "smallmoney" : Return TdsType.Make(&H6E, 8)
        Case "decimal", "numeric"
          Dim p = If(n > 0, n, 18), s = If(a.Length > 1, CInt(Val(a(1))), 0)
          Return TdsType.Make(&H6A, DecLen(p), CByte(p), CByte(s))
        Case "float" : Return TdsType.Make(&H6D, 8)
        Case "real" : Return TdsType.Make(&H6D, 4)
        Case "date" : Return TdsType.Make(&H28)
        ' datetime2 and smalldatetime get the same descriptor as datetime, so clients see them as
        ' datetime columns rather than as their own SQL Server types.
        Case "datetime", "smalldatetime", "datetime2" : Return TdsType.Make(&H6F, 8)
        Case "time" : Return TdsType.Make(&H29, 0, 0, 7)
        Case "uniqueidentifier" : Return TdsType.Make(&H24, 16)
        ' varchar and char get the same descriptors as nvarchar and nchar, so clients see
        ' single-byte string columns as Unicode columns, unlike SQL Server.
        Case "nvarchar", "varchar", "sysname" : Return TdsType.Make(&HE7, If(n > 0 AndAlso n <= 4000, n * 2, If(b = "sysname", 256, &HFFFF)))
        Case "nchar", "char" : Return TdsType.Make(&HEF, If(n > 0 AndAlso n <= 4000, n * 2, 2))
        Case "text", "ntext", "xml" : Return TdsType.Make(&HE7, &HFFFF)
        Case "varbinary", "binary", "image" : Return TdsType.Make(&HA5, If(n > 0 AndAlso n <= 8000, n, &HFFFF))
      End Select
    End If
    Dim pb = Regex.Replace(pgType, "\([^)]*\)", "").Trim()
    Select Case pb
      Case "integer" : Return TdsType.Make(&H26, 4)
      Case "smallint" : Return TdsType.Make(&H26, 2)
      Case "bigint" : Return TdsType.Make(&H26, 8)
      Case "boolean" : Return TdsType.Make(&H68, 1)
      Case "numeric"
        If n > 0 Then Return TdsType.Make(&H6A, DecLen(n), CByte(Math.Min(n, 38)), CByte(If(a.Length > 1, CInt(Val(a(1))), 0)))
        Return TdsType.Make(&H6A, 17, 38, 255) ' scale fixed up from the data
      Case "double precision" : Return TdsType.Make(&H6D, 8)
      Case "real" : Return TdsType.Make(&H6D, 4)
      Case "date" : Return TdsType.Make(&H28)
      Case "timestamp without time zone", "timestamp with time zone" : Return TdsType.Make(&H6F, 8)
      Case "time without time zone" : Return TdsType.Make(&H29, 0, 0, 7)
      Case "uuid" : Return TdsType.Make(&H24, 16)
      Case "bytea" : Return TdsType.Make(&HA5, &HFFFF)
      Case "character varying" : Return TdsType.Make(&HE7, If(n > 0 AndAlso n <= 4000, n * 2, -1))
      Case "character" : Return TdsType.Make(&HEF, If(n > 0 AndAlso n <= 4000, n * 2, 2))
    End Select
    Return TdsType.Make(&HE7, -1) ' text: length fixed up from the data
  End Function

  ''' <summary>
  ''' Numeric columns without a declared scale and text columns without a declared length are sized
  ''' from the returned rows. For example, decimals with at most 2 digits after the point get scale
  ''' 2, so metadata can change with the data, unlike SQL Server, which reports the declared type.
  ''' </summary>
  Private Shared Sub FixCols(res As Result)
    For i = 0 To res.Cols.Count - 1
      Dim t = res.Cols(i).Type
      If t.Code = &H6A AndAlso t.Scale = 255 Then
        Dim maxScale = 0
        For Each r In res.Rows
          If TypeOf r(i) Is Decimal Then maxScale = Math.Max(maxScale, (Decimal.GetBits(CDec(r(i)))(3) >> 16) And &HFF)
        Next
        t.Scale = CByte(Math.Min(maxScale, 18))
      ElseIf t.Code = &HE7 AndAlso t.Len = -1 Then
        Dim mx = 1
        For Each r In res.Rows
          If r(i) IsNot Nothing AndAlso Not TypeOf r(i) Is DBNull Then mx = Math.Max(mx, TdsType.ToText(r(i)).Length)
        Next
        t.Len = If(mx <= 4000, 8000, &HFFFF)
      End If
    Next
  End Sub

  ' ---------- sending ----------
  Private ReadOnly Property DoneTok As Byte
    Get
      Return If(procDepth > 0, CByte(&HFF), CByte(&HFD))
    End Get
  End Property

  Private Sub Done(curCmd As Integer, count As Long, Optional counted As Boolean = True)
    Out.Done(DoneTok, 1 Or If(counted AndAlso Not NoCount, &H10, 0), curCmd, count)
  End Sub

  Public Sub SendResult(res As Result)
    If capture IsNot Nothing Then capture.AddRange(res.Rows) : Return
    Out.ColMetadata(res.Cols)
    If Browse Then Out.KeyInfo(res.Cols)
    For Each r In res.Rows : Out.Row(res.Cols, r) : Next
    Done(&HC1, res.Rows.Count)
  End Sub

  Public Sub SendError(e As TsqlError)
    Errors.Add(e)
    LastError = e.Number
    Out.Message(True, e.Number, e.State, e.Severity, e.Message, e.Proc, e.Line)
  End Sub

  Public Sub Info(msg As String, Optional number As Integer = 0)
    Out.Message(False, number, 1, 0, msg, sc.ProcName, 1)
  End Sub

  ' ---------- parsing ----------
  Public Shared Function Parse(sql As String) As TSqlScript
    Dim p As New TSql160Parser(True)
    Dim errs As IList(Of ParseError) = Nothing
    Dim f = p.Parse(New StringReader(sql), errs)
    If errs IsNot Nothing AndAlso errs.Count > 0 Then
      Dim e = errs(0)
      Throw New TsqlError(102, $"Incorrect syntax near line {e.Line}, column {e.Column}: {e.Message}", 15) With {.Line = e.Line}
    End If
    Return DirectCast(f, TSqlScript)
  End Function

  ' ---------- batches ----------
  ' Runs a SQL batch from the client. FMTONLY / NO_BROWSETABLE switches sent by SqlClient are applied between parts.
  Public Sub RunBatch(sql As String)
    Try
      Dim bulk = Regex.Match(sql, "^\s*insert\s+bulk\s+(.+?)\s*\((.*)\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
      If bulk.Success Then
        BeginBulk(bulk.Groups(1).Value, bulk.Groups(2).Value) : Out.Done(&HFD, 0, 0, 0) : Return
      End If
      Dim parts = Regex.Split(sql, "(\bSET\s+(?:FMTONLY|NO_BROWSETABLE)\s+(?:ON|OFF)\b\s*;?)", RegexOptions.IgnoreCase)
      For Each part In parts
        Dim m = Regex.Match(part, "^\s*SET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)", RegexOptions.IgnoreCase)
        If m.Success Then
          Dim onv = m.Groups(2).Value.ToUpperInvariant() = "ON"
          If m.Groups(1).Value.ToUpperInvariant() = "FMTONLY" Then FmtOnly = onv Else Browse = onv
          Continue For
        End If
        If part.Trim() = "" Then Continue For
        Dim script = Parse(part)
        Dim tr As New Translator(Me, script)
        For Each b In script.Batches
          RunStatements(b.Statements, tr)
        Next
      Next
      Out.Done(&HFD, 0, 0, 0)
    Catch ex As TsqlError
      SendError(ex)
      Out.Done(&HFD, 2, 0, 0)
    Catch ex As ReturnSignal
      Out.Done(&HFD, 0, 0, 0)
    End Try
  End Sub

  Public Sub RunStatements(stmts As IList(Of TSqlStatement), tr As Translator)
    For Each st In stmts
      RunStatement(st, tr)
    Next
  End Sub

  Private Sub RunStatement(st As TSqlStatement, tr As Translator)
    ResetParams()
    Try
      RunStatementCore(st, tr)
    Catch ex As TsqlError
      If ex.Line <= 1 Then ex.Line = st.StartLine
      If ex.Proc = "" Then ex.Proc = sc.ProcName
      If XactAbort AndAlso TranCount > 0 Then Raw("ROLLBACK") : TranCount = 0
      Throw
    Catch ex As Exception When Not (TypeOf ex Is ReturnSignal OrElse TypeOf ex Is LoopSignal)
      Throw New TsqlError(8180, "The stand-in could not run the statement: " & ex.Message) With {.Line = st.StartLine, .Proc = sc.ProcName}
    End Try
  End Sub

  Private Sub RunStatementCore(st As TSqlStatement, tr As Translator)
    Select Case True
      Case TypeOf st Is BeginEndBlockStatement
        RunStatements(DirectCast(st, BeginEndBlockStatement).StatementList.Statements, tr)
      Case TypeOf st Is IfStatement
        Dim s = DirectCast(st, IfStatement)
        If EvalBool(s.Predicate, tr) Then
          RunStatement(s.ThenStatement, tr)
        ElseIf s.ElseStatement IsNot Nothing Then
          RunStatement(s.ElseStatement, tr)
        End If
      Case TypeOf st Is WhileStatement
        Dim s = DirectCast(st, WhileStatement)
        While EvalBool(s.Predicate, tr)
          Try
            RunStatement(s.Statement, tr)
          Catch l As LoopSignal
            If l.IsBreak Then Exit While
          End Try
        End While
      Case TypeOf st Is BreakStatement : Throw New LoopSignal With {.IsBreak = True}
      Case TypeOf st Is ContinueStatement : Throw New LoopSignal
      Case TypeOf st Is DeclareVariableStatement
        For Each d In DirectCast(st, DeclareVariableStatement).Declarations
          Dim v As New Var With {.Name = d.VariableName.Value, .TType = Translator.TsqlType(d.DataType)}
          sc.Vars(v.Name) = v
          If d.Value IsNot Nothing Then v.Value = ConvertTo(Eval(d.Value, tr), v.TType)
        Next
      Case TypeOf st Is DeclareTableVariableStatement
        ' The table variable is a PostgreSQL temp table, so its rows are undone by a ROLLBACK,
        ' whereas rows in a SQL Server table variable survive a rollback.
        Dim b = DirectCast(st, DeclareTableVariableStatement).Body
        Dim nm = b.VariableName.Value
        sc.Vars(nm) = New Var With {.Name = nm, .TType = "table", .IsTable = True}
        Dim cols As New List(Of (String, String))
        Raw("DROP TABLE IF EXISTS pg_temp." & Translator.Q(nm))
        Dim sql = tr.CreateTable(Translator.Q(nm), b.Definition, True, cols)
        Exec(sql, False) : sc.Temps.Add(nm)
      Case TypeOf st Is SetVariableStatement
        Dim s = DirectCast(st, SetVariableStatement)
        Dim v = GetVar(s.Variable.Name)
        v.Value = Combine(v, s.AssignmentKind, Eval(s.Expression, tr))
        RowCount = 1
      Case TypeOf st Is SelectStatement : RunSelect(st, tr)
      Case TypeOf st Is InsertStatement
        Dim s = DirectCast(st, InsertStatement)
        If TypeOf s.InsertSpecification.InsertSource Is ExecuteInsertSource Then InsertExec(s, tr) : Exit Select
        Dml(tr.Insert(s), &HC3, s.InsertSpecification.OutputClause IsNot Nothing)
      Case TypeOf st Is UpdateStatement
        Dim s = DirectCast(st, UpdateStatement)
        Dml(tr.Update(s), &HC5, s.UpdateSpecification.OutputClause IsNot Nothing)
      Case TypeOf st Is DeleteStatement
        Dim s = DirectCast(st, DeleteStatement)
        Dml(tr.Delete(s), &HC4, s.DeleteSpecification.OutputClause IsNot Nothing)
      Case TypeOf st Is TruncateTableStatement
        Exec("TRUNCATE TABLE " & tr.Name(DirectCast(st, TruncateTableStatement).TableName) & " RESTART IDENTITY", False)
      Case TypeOf st Is ExecuteStatement : RunExecute(DirectCast(st, ExecuteStatement).ExecuteSpecification, tr)
      Case TypeOf st Is ReturnStatement
        Dim s = DirectCast(st, ReturnStatement)
        Throw New ReturnSignal With {.Value = If(s.Expression Is Nothing, 0, CInt(ConvertTo(Eval(s.Expression, tr), "int")))}
      Case TypeOf st Is TryCatchStatement
        Dim s = DirectCast(st, TryCatchStatement)
        Dim saved = curErr
        tryDepth += 1
        Try
          RunStatements(s.TryStatements.Statements, tr)
          tryDepth -= 1
        Catch ex As TsqlError
          tryDepth -= 1
          curErr = ex
          LastError = ex.Number
          Try
            RunStatements(s.CatchStatements.Statements, tr)
          Finally
            curErr = saved
          End Try
        Catch ex As Exception
          tryDepth -= 1
          Throw
        End Try
      Case TypeOf st Is RaiseErrorStatement : RaiseError(DirectCast(st, RaiseErrorStatement), tr)
      Case TypeOf st Is ThrowStatement
        Dim s = DirectCast(st, ThrowStatement)
        If s.ErrorNumber Is Nothing Then
          If curErr Is Nothing Then Throw New TsqlError(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.", 15)
          Throw New TsqlError(curErr.Number, curErr.Message, curErr.Severity, curErr.State)
        End If
        Throw New TsqlError(CInt(ConvertTo(Eval(s.ErrorNumber, tr), "int")), CStr(ConvertTo(Eval(s.Message, tr), "nvarchar(2048)")), 16, CInt(ConvertTo(Eval(s.State, tr), "int")))
      Case TypeOf st Is BeginTransactionStatement
        If TranCount = 0 Then Raw("BEGIN")
        TranCount += 1
      Case TypeOf st Is CommitTransactionStatement
        If TranCount = 0 Then Throw New TsqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 16)
        TranCount -= 1
        If TranCount = 0 Then Raw("COMMIT")
      Case TypeOf st Is RollbackTransactionStatement
        Dim s = DirectCast(st, RollbackTransactionStatement)
        If TranCount = 0 Then Throw New TsqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 16)
        If s.Name IsNot Nothing AndAlso Not s.Name.Value.StartsWith("@") AndAlso savepoints.Contains(s.Name.Value.ToLowerInvariant()) Then
          Raw("ROLLBACK TO SAVEPOINT " & Translator.Q(s.Name.Value))
        Else
          Raw("ROLLBACK") : TranCount = 0 : savepoints.Clear()
        End If
      Case TypeOf st Is SaveTransactionStatement
        Dim nm = DirectCast(st, SaveTransactionStatement).Name.Value
        savepoints.Add(nm.ToLowerInvariant()) : Raw("SAVEPOINT " & Translator.Q(nm))
      Case TypeOf st Is PredicateSetStatement
        Dim s = DirectCast(st, PredicateSetStatement)
        If s.Options.HasFlag(SetOptions.NoCount) Then NoCount = s.IsOn
        If s.Options.HasFlag(SetOptions.XactAbort) Then XactAbort = s.IsOn
        If s.Options.HasFlag(SetOptions.FmtOnly) Then FmtOnly = s.IsOn
      Case TypeOf st Is SetIdentityInsertStatement
        Dim s = DirectCast(st, SetIdentityInsertStatement)
        ' SET IDENTITY_INSERT ON records no state, and OFF only moves the identity sequence past
        ' the current maximum. SQL Server tracks the setting per session and checks inserts of
        ' explicit identity values against it.
        If Not s.IsOn Then FixIdentity(tr.Name(s.Table))
      Case TypeOf st Is PrintStatement
        Info(TdsType.ToText(Eval(DirectCast(st, PrintStatement).Expression, tr)))
      Case TypeOf st Is UseStatement
        Dim nm = DirectCast(st, UseStatement).DatabaseName.Value
        Dim db = If(nm.Equals("master", StringComparison.OrdinalIgnoreCase), "master", DbNameCfg)
        If db = DbNameCfg AndAlso Not nm.Equals(DbNameCfg, StringComparison.OrdinalIgnoreCase) Then Throw New TsqlError(911, $"Database '{nm}' does not exist. Make sure that the name is entered correctly.", 16)
        ' Statements still run against the same PostgreSQL objects after USE master. Only the
        ' reported database name changes, unlike SQL Server, where USE changes which objects are
        ' seen.
        Out.EnvChange(1, db, CurDb) : CurDb = db
      Case TypeOf st Is ProcedureStatementBody : StoreProc(DirectCast(st, ProcedureStatementBody))
      Case TypeOf st Is DropProcedureStatement
        Dim s = DirectCast(st, DropProcedureStatement)
        For Each o In s.Objects
          ResetParams()
          Dim n = Exec($"DELETE FROM tsql_procs WHERE name = {AddParam("nvarchar(128)", o.BaseIdentifier.Value.ToLowerInvariant())}", False).Affected
          If n = 0 AndAlso Not s.IsIfExists Then Throw New TsqlError(3701, $"Cannot drop the procedure '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission.", 11)
        Next
      Case TypeOf st Is CreateTableStatement : CreateTable(DirectCast(st, CreateTableStatement), tr)
      Case TypeOf st Is DropTableStatement, TypeOf st Is DropViewStatement
        Dim s = DirectCast(st, DropObjectsStatement)
        Dim kind = If(TypeOf st Is DropViewStatement, "VIEW", "TABLE")
        For Each o In s.Objects
          Dim low = o.BaseIdentifier.Value.ToLowerInvariant()
          If low.StartsWith("#") Then
            Exec($"DROP TABLE {If(s.IsIfExists, "IF EXISTS ", "")}pg_temp.{Translator.Q(low)}", False)
          Else
            Exec($"DROP {kind} {If(s.IsIfExists, "IF EXISTS ", "")}{Translator.Q(low)}", False)
            SaveMeta(low, Nothing)
          End If
        Next
      Case TypeOf st Is ViewStatementBody : CreateView(DirectCast(st, ViewStatementBody), tr)
      Case TypeOf st Is AlterTableAddTableElementStatement : AlterAdd(DirectCast(st, AlterTableAddTableElementStatement), tr)
      ' Constraint CHECK/NOCHECK and table SET options are accepted and do nothing here, while SQL
      ' Server enables or disables the constraints and applies the options.
      Case TypeOf st Is AlterTableConstraintModificationStatement, TypeOf st Is AlterTableSetStatement
      Case TypeOf st Is AlterTableDropTableElementStatement
        Dim s = DirectCast(st, AlterTableDropTableElementStatement)
        For Each el In s.AlterTableDropTableElements
          Dim what = If(el.TableElementType = TableElementType.Column, "COLUMN", "CONSTRAINT")
          Exec($"ALTER TABLE {tr.Name(s.SchemaObjectName)} DROP {what} IF EXISTS {Translator.Q(el.Name.Value)}", False)
        Next
      Case TypeOf st Is AlterTableAlterColumnStatement
        Dim s = DirectCast(st, AlterTableAlterColumnStatement)
        Dim tbl = tr.Name(s.SchemaObjectName), col = Translator.Q(s.ColumnIdentifier.Value)
        If s.DataType IsNot Nothing Then
          Dim tt = Translator.TsqlType(s.DataType), pg = Translator.PgTypeOf(tt)
          Exec($"ALTER TABLE {tbl} ALTER COLUMN {col} TYPE {pg}{If(pg Like "*char*" OrElse pg = "text", " COLLATE ""ci""", "")} USING CAST({col} AS {pg})", False)
          UpdateColType(s.SchemaObjectName.BaseIdentifier.Value, s.ColumnIdentifier.Value, tt)
        End If
        If s.AlterTableAlterColumnOption = AlterTableAlterColumnOption.NoOptionDefined Then
          Dim nul = Regex.Match(String.Join("", Enumerable.Range(s.FirstTokenIndex, s.LastTokenIndex - s.FirstTokenIndex + 1).Select(Function(i) s.ScriptTokenStream(i).Text)), "\bNOT\s+NULL\b", RegexOptions.IgnoreCase).Success
          Exec($"ALTER TABLE {tbl} ALTER COLUMN {col} {If(nul, "SET", "DROP")} NOT NULL", False)
        End If
      Case TypeOf st Is CreateIndexStatement
        Dim s = DirectCast(st, CreateIndexStatement)
        Dim tbl = s.OnName.BaseIdentifier.Value
        Exec($"CREATE {If(s.Unique, "UNIQUE ", "")}INDEX IF NOT EXISTS {Translator.Q(tbl & "_" & s.Name.Value)} ON {tr.Name(s.OnName)} ({String.Join(", ", s.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value)))})" &
             If(s.FilterPredicate IsNot Nothing, " WHERE " & tr.E(s.FilterPredicate), ""), False)
      Case TypeOf st Is DropIndexStatement
        For Each c In DirectCast(st, DropIndexStatement).DropIndexClauses
          Dim d = TryCast(c, DropIndexClause)
          If d IsNot Nothing Then Exec($"DROP INDEX IF EXISTS {Translator.Q(d.Object.BaseIdentifier.Value & "_" & d.Index.Value)}", False)
        Next
      Case TypeOf st Is BackupDatabaseStatement : Backup(DirectCast(st, BackupDatabaseStatement), tr)
      Case TypeOf st Is RestoreStatement : Restore(DirectCast(st, RestoreStatement), tr)
      ' These statements are accepted and ignored: SET ROWCOUNT does not limit rows, isolation
      ' levels and SET options such as DATEFIRST are not applied, and GOTO does not jump, unlike
      ' SQL Server.
      Case TypeOf st Is SetCommandStatement, TypeOf st Is SetTransactionIsolationLevelStatement, TypeOf st Is SetRowCountStatement, TypeOf st Is GoToStatement, TypeOf st Is LabelStatement
      Case TypeOf st Is CreateFunctionStatement, TypeOf st Is CreateOrAlterFunctionStatement : CreateFunction(DirectCast(st, FunctionStatementBody), tr)
      Case Else
        Throw New TsqlError(102, $"The stand-in does not support the statement {st.GetType().Name}.", 15)
    End Select
  End Sub
  Private ReadOnly savepoints As New HashSet(Of String)

  Private Function GetVar(name As String) As Var
    Dim v As Var = Nothing
    If Not sc.Vars.TryGetValue(name, v) Then Throw New TsqlError(137, $"Must declare the scalar variable ""{name}"".", 15)
    Return v
  End Function

  Private Function Combine(v As Var, kind As AssignmentKind, val As Object) As Object
    If kind = AssignmentKind.Equals Then Return ConvertTo(val, v.TType)
    If TypeOf v.Value Is DBNull OrElse TypeOf val Is DBNull Then Return DBNull.Value
    Dim pt = Translator.PgTypeOf(v.TType)
    If pt = "text" OrElse pt Like "*char*" Then Return ConvertTo(TdsType.ToText(v.Value) & TdsType.ToText(val), v.TType)
    Dim a = System.Convert.ToDecimal(v.Value), b = System.Convert.ToDecimal(val)
    Select Case kind
      Case AssignmentKind.AddEquals : a += b
      Case AssignmentKind.SubtractEquals : a -= b
      Case AssignmentKind.MultiplyEquals : a *= b
      Case AssignmentKind.DivideEquals : a /= b
    End Select
    Return ConvertTo(a, v.TType)
  End Function

  ' Evaluates a scalar expression (literals and variables locally, the rest on PostgreSQL).
  Public Function Eval(e As ScalarExpression, tr As Translator) As Object
    If e Is Nothing OrElse TypeOf e Is NullLiteral Then Return DBNull.Value
    If TypeOf e Is StringLiteral Then Return DirectCast(e, StringLiteral).Value
    If TypeOf e Is IntegerLiteral Then Return Long.Parse(DirectCast(e, IntegerLiteral).Value)
    If TypeOf e Is VariableReference Then Return GetVar(DirectCast(e, VariableReference).Name).Value
    If TypeOf e Is UnaryExpression AndAlso TypeOf DirectCast(e, UnaryExpression).Expression Is IntegerLiteral AndAlso DirectCast(e, UnaryExpression).UnaryExpressionType = UnaryExpressionType.Negative Then
      Return -Long.Parse(DirectCast(DirectCast(e, UnaryExpression).Expression, IntegerLiteral).Value)
    End If
    ResetParams()
    Dim r = Exec("SELECT " & tr.E(e), True)
    If r.Rows.Count = 0 Then Return DBNull.Value
    Return r.Rows(0)(0)
  End Function

  Private Function EvalBool(p As BooleanExpression, tr As Translator) As Boolean
    ResetParams()
    Dim r = Exec("SELECT CASE WHEN " & tr.E(p) & " THEN 1 ELSE 0 END", True)
    Return System.Convert.ToInt32(r.Rows(0)(0)) = 1
  End Function

  ' Column names of a query as SQL Server names them (alias or column as written; "" for an expression).
  Public Shared Function SelectNames(q As QueryExpression) As List(Of String)
    While TypeOf q Is BinaryQueryExpression : q = DirectCast(q, BinaryQueryExpression).FirstQueryExpression : End While
    While TypeOf q Is QueryParenthesisExpression : q = DirectCast(q, QueryParenthesisExpression).QueryExpression : End While
    Dim qs = TryCast(q, QuerySpecification)
    If qs Is Nothing Then Return Nothing
    Dim names As New List(Of String)
    For Each el In qs.SelectElements
      Dim s = TryCast(el, SelectScalarExpression)
      If s Is Nothing Then Return Nothing
      If s.ColumnName IsNot Nothing Then
        names.Add(s.ColumnName.Value)
      ElseIf TypeOf s.Expression Is ColumnReferenceExpression AndAlso DirectCast(s.Expression, ColumnReferenceExpression).MultiPartIdentifier IsNot Nothing Then
        names.Add(DirectCast(s.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value)
      Else
        names.Add("")
      End If
    Next
    Return names
  End Function

  Private Sub RunSelect(s As SelectStatement, tr As Translator)
    Dim q = s.QueryExpression
    Dim sql = tr.E(s)
    Dim qs = TryCast(q, QuerySpecification)
    If qs IsNot Nothing AndAlso qs.SelectElements.Any(Function(e) TypeOf e Is SelectSetVariable) Then
      Dim r = Exec(sql, True)
      RowCount = r.Rows.Count
      If r.Rows.Count > 0 Then
        ' Only the last row is combined into each variable, so SELECT @s += col over three rows
        ' adds only the third value. SQL Server applies the assignment once per row.
        Dim last = r.Rows(r.Rows.Count - 1), i = 0
        For Each el In qs.SelectElements
          Dim sv = DirectCast(el, SelectSetVariable), v = GetVar(sv.Variable.Name)
          v.Value = Combine(v, sv.AssignmentKind, last(i)) : i += 1
        Next
      End If
      Return
    End If
    Dim names = SelectNames(q)
    If s.Into IsNot Nothing Then
      Dim nm = s.Into.BaseIdentifier.Value, temp = nm.StartsWith("#")
      Dim r = Exec($"CREATE {If(temp, "TEMP ", "")}TABLE {Translator.Q(nm)} AS {sql}", False)
      RowCount = r.Affected
      If names IsNot Nothing Then names.ForEach(Sub(n) NoteSpelling(n))
      If temp Then sc.Temps.Add(nm) Else SaveMeta(nm.ToLowerInvariant(), New TableMeta With {.Spelling = nm})
      Done(&HC1, r.Affected)
      Return
    End If
    Dim res = Exec(sql, True, names, FmtOnly)
    RowCount = res.Rows.Count
    SendResult(res)
  End Sub

  Private Sub Dml(sql As String, curCmd As Integer, returning As Boolean)
    If FmtOnly Then Return
    Dim r = Exec(sql, returning)
    RowCount = r.Affected
    If returning Then
      SendResult(r)
    Else
      Done(curCmd, r.Affected)
    End If
  End Sub

  Private Sub FixIdentity(tbl As String)
    ResetParams()
    Dim r = Exec($"SELECT a.attname FROM pg_attribute a WHERE a.attrelid = '{tbl.Replace("'", "''")}'::regclass AND a.attidentity <> ''", True)
    For Each row In r.Rows
      Dim c = Translator.Q(CStr(row(0)))
      Raw($"SELECT setval(pg_get_serial_sequence('{tbl.Replace("'", "''")}', '{CStr(row(0)).Replace("'", "''")}'), COALESCE((SELECT max({c}) FROM {tbl}), 0) + 1, false)")
    Next
  End Sub

  Private Sub RaiseError(s As RaiseErrorStatement, tr As Translator)
    Dim first = Eval(s.FirstParameter, tr)
    Dim sev = CInt(ConvertTo(Eval(s.SecondParameter, tr), "int")), state = CInt(ConvertTo(Eval(s.ThirdParameter, tr), "int"))
    Dim num = 50000, msg As String
    If TypeOf first Is String Then
      msg = CStr(first)
      Dim args = s.OptionalParameters.Select(Function(p) Eval(p, tr)).ToList(), k = 0
      ' Width, precision and flags are matched but dropped, and %x and %o print the plain decimal
      ' text, whereas SQL Server's RAISERROR honours them and formats hex and octal.
      msg = Regex.Replace(msg, "%[-+ 0#]*\d*(?:\.\d+)?(?:h|l|I64)?([sdiuxXo])", Function(m)
                                                                                 If k >= args.Count Then Return "(null)"
                                                                                 Dim a = args(k) : k += 1
                                                                                 Return If(TypeOf a Is DBNull, "(null)", TdsType.ToText(a))
                                                                               End Function)
    Else
      ' A numeric message id gets a generic text instead of the message that SQL Server looks up
      ' for that number in sys.messages.
      num = CInt(ConvertTo(first, "int")) : msg = $"Error {num} raised."
    End If
    Dim e As New TsqlError(num, msg, sev, state) With {.Proc = sc.ProcName, .Line = s.StartLine}
    If sev <= 10 Then Out.Message(False, num, CByte(state), CByte(sev), msg, sc.ProcName, s.StartLine) : Return
    If tryDepth > 0 Then Throw e
    SendError(e)
  End Sub

  ' ---------- procedures ----------
  Private Sub StoreProc(p As ProcedureStatementBody)
    ' Only the base name is kept, so procedures with the same name in different schemas share one
    ' entry in tsql_procs, while SQL Server keeps them apart.
    Dim nm = p.ProcedureReference.Name.BaseIdentifier.Value
    Dim body = String.Join("", Enumerable.Range(p.FirstTokenIndex, p.LastTokenIndex - p.FirstTokenIndex + 1).Select(Function(i) p.ScriptTokenStream(i).Text))
    ResetParams()
    Dim low = AddParam("nvarchar(128)", nm.ToLowerInvariant())
    Dim exists = Exec($"SELECT 1 FROM tsql_procs WHERE name = {low}", True).Rows.Count > 0
    If TypeOf p Is CreateProcedureStatement AndAlso exists Then Throw New TsqlError(2714, $"There is already an object named '{nm}' in the database.", 16)
    If TypeOf p Is AlterProcedureStatement AndAlso Not exists Then Throw New TsqlError(208, $"Invalid object name '{nm}'.", 16)
    ResetParams()
    Exec($"INSERT INTO tsql_procs (name, spelling, body) VALUES ({AddParam("nvarchar(128)", nm.ToLowerInvariant())}, {AddParam("nvarchar(128)", nm)}, {AddParam("nvarchar(max)", body)}) " &
         "ON CONFLICT (name) DO UPDATE SET spelling = EXCLUDED.spelling, body = EXCLUDED.body, modified = LOCALTIMESTAMP", False)
    Parse(body) ' validates
  End Sub

  Private Function LoadProc(name As String) As ProcedureStatementBody
    ResetParams()
    Dim r = Exec($"SELECT body FROM tsql_procs WHERE name = {AddParam("nvarchar(128)", name.ToLowerInvariant())}", True)
    If r.Rows.Count = 0 Then Return Nothing
    Dim body = CStr(r.Rows(0)(0))
    Dim entry As (Body As String, Script As TSqlFragment) = Nothing
    SyncLock ProcCache
      If Not ProcCache.TryGetValue(name.ToLowerInvariant(), entry) OrElse entry.Body <> body Then
        entry = (body, Parse(body))
        ProcCache(name.ToLowerInvariant()) = entry
      End If
    End SyncLock
    Return DirectCast(DirectCast(entry.Script, TSqlScript).Batches(0).Statements(0), ProcedureStatementBody)
  End Function

  ' Calls a procedure with arguments (by name, or by position when Name is empty). Returns the RETURN value.
  Public Function CallProc(name As String, args As List(Of RpcArg)) As Integer
    Dim sys = SystemProc(name, args)
    If sys.HasValue Then Return sys.Value
    Dim p = LoadProc(name)
    If p Is Nothing Then Throw New TsqlError(2812, $"Could not find stored procedure '{name}'.", 16)
    Dim ns As New Scope With {.ProcName = p.ProcedureReference.Name.BaseIdentifier.Value}
    Dim pos = 0
    For Each a In args
      If a.Name Is Nothing OrElse a.Name = "" Then
        If pos >= p.Parameters.Count Then Throw New TsqlError(8144, $"Procedure or function {ns.ProcName} has too many arguments specified.", 16)
        a.Name = p.Parameters(pos).VariableName.Value
      End If
      pos += 1
      If Not a.Name.StartsWith("@") Then a.Name = "@" & a.Name
      If Not p.Parameters.Any(Function(x) x.VariableName.Value.Equals(a.Name, StringComparison.OrdinalIgnoreCase)) Then
        Throw New TsqlError(8145, $"{a.Name} is not a parameter for procedure {ns.ProcName}.", 16)
      End If
    Next
    Dim tr As Translator = Nothing
    SyncLock ProcCache
      tr = New Translator(Me, p)
    End SyncLock
    Dim outer = sc, savedNoCount = NoCount
    For Each pp In p.Parameters
      Dim v As New Var With {.Name = pp.VariableName.Value, .TType = Translator.TsqlType(pp.DataType)}
      Dim a = args.FirstOrDefault(Function(x) x.Name.Equals(v.Name, StringComparison.OrdinalIgnoreCase))
      If a IsNot Nothing AndAlso Not a.IsDefault Then
        v.Value = ConvertTo(a.Value, v.TType)
      ElseIf pp.Value IsNot Nothing Then
        sc = ns
        v.Value = ConvertTo(Eval(pp.Value, tr), v.TType)
        sc = outer
      Else
        Throw New TsqlError(201, $"Procedure or function '{ns.ProcName}' expects parameter '{v.Name}', which was not supplied.", 16)
      End If
      ns.Vars(v.Name) = v
    Next
    Dim rc = 0
    sc = ns : procDepth += 1
    Try
      RunStatements(p.StatementList.Statements, tr)
    Catch r As ReturnSignal
      rc = r.Value
    Finally
      ' Only NOCOUNT is put back when the procedure returns. XACT_ABORT and FMTONLY set inside it
      ' stay in force for the caller, unlike SQL Server, which restores SET options when a
      ' procedure exits.
      procDepth -= 1 : sc = outer : NoCount = savedNoCount
      DropTemps(ns)
    End Try
    For Each pp In p.Parameters
      If pp.Modifier = ParameterModifier.Output Then
        Dim a = args.FirstOrDefault(Function(x) x.Name.Equals(pp.VariableName.Value, StringComparison.OrdinalIgnoreCase))
        If a IsNot Nothing Then a.Value = ns.Vars(pp.VariableName.Value).Value
      End If
    Next
    Return rc
  End Function

  Private Sub DropTemps(s As Scope)
    For Each t In s.Temps
      Try
        Raw("DROP TABLE IF EXISTS pg_temp." & Translator.Q(t))
      Catch
      End Try
    Next
  End Sub

  ' Runs dynamic SQL (EXEC(@sql) / sp_executesql) in a scope of its own.
  Public Sub RunDynamic(sql As String, decl As String, args As List(Of RpcArg))
    Dim ns As New Scope With {.ProcName = sc.ProcName}
    If Not String.IsNullOrWhiteSpace(decl) Then
      For Each m As Match In Regex.Matches(decl, "(@\w+)\s+([\w]+(?:\s*\([^)]*\))?)(\s*=\s*('[^']*'|[-\w.]+))?(\s+(?:OUT|OUTPUT)\b)?", RegexOptions.IgnoreCase)
        Dim v As New Var With {.Name = m.Groups(1).Value, .TType = m.Groups(2).Value.ToLowerInvariant()}
        If m.Groups(4).Success Then v.Value = ConvertTo(m.Groups(4).Value.Trim("'"c), v.TType)
        ns.Vars(v.Name) = v
      Next
    End If
    Dim pos = 0
    Dim names = ns.Vars.Keys.ToList()
    For Each a In args
      Dim nm = If(String.IsNullOrEmpty(a.Name), If(pos < names.Count, names(pos), Nothing), If(a.Name.StartsWith("@"), a.Name, "@" & a.Name))
      pos += 1
      If nm Is Nothing Then Continue For
      Dim v As Var = Nothing
      If Not ns.Vars.TryGetValue(nm, v) Then
        v = New Var With {.Name = nm, .TType = If(a.Type?.SqlName(), "nvarchar(max)")} : ns.Vars(nm) = v
      End If
      If Not a.IsDefault Then v.Value = ConvertTo(a.Value, v.TType)
    Next
    Dim script = Parse(sql)
    Dim tr As New Translator(Me, script)
    Dim outer = sc
    sc = ns : procDepth += 1
    Try
      For Each b In script.Batches : RunStatements(b.Statements, tr) : Next
    Catch r As ReturnSignal
    Finally
      procDepth -= 1 : sc = outer
      DropTemps(ns)
    End Try
    For Each a In args
      If a.IsOutput AndAlso Not String.IsNullOrEmpty(a.Name) Then
        Dim v As Var = Nothing
        If ns.Vars.TryGetValue(If(a.Name.StartsWith("@"), a.Name, "@" & a.Name), v) Then a.Value = v.Value
      End If
    Next
  End Sub

  Private Function SystemProc(name As String, args As List(Of RpcArg)) As Integer?
    Select Case name.ToLowerInvariant()
      Case "sp_executesql"
        Dim sql = CStr(args(0).Value), decl = If(args.Count > 1 AndAlso (args(1).Name = "" OrElse args(1).Name Is Nothing OrElse args(1).Name.Equals("@params", StringComparison.OrdinalIgnoreCase)), TdsType.ToText(args(1).Value), Nothing)
        Dim rest = args.Skip(If(decl Is Nothing, 1, 2)).ToList()
        RunDynamic(sql, decl, rest)
        Return 0
      Case "sp_tablecollations_100", "sp_tablecollations_90"
        Dim t = TdsType.ToText(args(0).Value)
        t = Regex.Replace(t.Substring(t.LastIndexOf("."c) + 1), "[\[\]""]", "").ToLowerInvariant()
        Dim cols As New List(Of Col) From {
          New Col With {.Name = "colid", .Type = TdsType.Make(&H26, 4)}, New Col With {.Name = "name", .Type = TdsType.Make(&HE7, 256)},
          New Col With {.Name = "tds_collation_100", .Type = TdsType.Make(&HA5, 5)}, New Col With {.Name = "collation_100", .Type = TdsType.Make(&HE7, 256)}}
        Dim res As New Result With {.Cols = cols}
        ResetParams()
        Dim r = Exec($"SELECT a.attnum::int, a.attname, format_type(a.atttypid, a.atttypmod) FROM pg_attribute a WHERE a.attrelid = to_regclass({AddParam("nvarchar(300)", If(t.StartsWith("#"), "pg_temp.", "public.") & Translator.Q(t))}) AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum", True)
        For Each row In r.Rows
          Dim isStr = CStr(row(2)).Contains("char") OrElse CStr(row(2)) = "text"
          ' Every string column reports the same fixed collation, not the collation the column
          ' actually has as in SQL Server.
          res.Rows.Add({row(0), SpellOf(CStr(row(1))), If(isStr, TdsType.DefaultCollation, DBNull.Value), If(isStr, "SQL_Latin1_General_CP1_CI_AS", DBNull.Value)})
        Next
        SendResult(res)
        Return 0
      Case "sp_reset_connection" : ResetSession() : Return 0
    End Select
    Return Nothing
  End Function

  Private Sub RunExecute(spec As ExecuteSpecification, tr As Translator)
    Dim ent = spec.ExecutableEntity
    Dim strs = TryCast(ent, ExecutableStringList)
    If strs IsNot Nothing Then
      Dim sb As New StringBuilder()
      For Each s In strs.Strings : sb.Append(TdsType.ToText(Eval(s, tr))) : Next
      RunDynamic(sb.ToString(), Nothing, New List(Of RpcArg))
      Return
    End If
    Dim pr = DirectCast(ent, ExecutableProcedureReference)
    Dim name As String
    If pr.ProcedureReference.ProcedureVariable IsNot Nothing Then
      name = TdsType.ToText(GetVar(pr.ProcedureReference.ProcedureVariable.Name).Value)
      name = Regex.Replace(name.Substring(name.LastIndexOf("."c) + 1), "[\[\]]", "")
    Else
      name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
    End If
    Dim args As New List(Of RpcArg)
    For Each p In pr.Parameters
      Dim a As New RpcArg With {.Name = p.Variable?.Name, .IsOutput = p.IsOutput}
      If TypeOf p.ParameterValue Is DefaultLiteral Then a.IsDefault = True Else a.Value = Eval(p.ParameterValue, tr)
      args.Add(a)
    Next
    Dim rc = CallProc(name, args)
    For i = 0 To args.Count - 1
      If args(i).IsOutput AndAlso TypeOf pr.Parameters(i).ParameterValue Is VariableReference Then
        Dim v = GetVar(DirectCast(pr.Parameters(i).ParameterValue, VariableReference).Name)
        v.Value = ConvertTo(args(i).Value, v.TType)
      End If
    Next
    If spec.Variable IsNot Nothing Then GetVar(spec.Variable.Name).Value = ConvertTo(rc, GetVar(spec.Variable.Name).TType)
    Out.Done(&HFE, 1, &HE0, 0) ' DONEPROC of the called procedure
  End Sub

  ' INSERT INTO t EXEC proc: runs the procedure, takes its result rows, inserts them.
  Private Sub InsertExec(s As InsertStatement, tr As Translator)
    Dim sp = s.InsertSpecification
    Dim saveOut = Out
    Out = New TokenWriter()
    Dim captured As New List(Of Object())
    capture = captured
    Try
      RunExecute(DirectCast(sp.InsertSource, ExecuteInsertSource).Execute, tr)
    Finally
      Out = saveOut : capture = Nothing
    End Try
    Dim target = tr.E(sp.Target)
    Dim cols = If(sp.Columns.Count > 0, " (" & String.Join(", ", sp.Columns.Select(Function(c) Translator.Q(c.MultiPartIdentifier.Identifiers.Last().Value))) & ")", "")
    Dim n = 0
    ' Each captured row is inserted by its own statement, so rows inserted before a failing one
    ' are kept. SQL Server treats INSERT ... EXEC as one statement that succeeds or fails as a
    ' whole.
    For Each row In captured
      ResetParams()
      Dim ph = String.Join(", ", row.Select(Function(v) AddParam(ValueTType(v), v)))
      n += Exec($"INSERT INTO {target}{cols} VALUES ({ph})", False).Affected
    Next
    RowCount = n
    Done(&HC3, n)
  End Sub
  Private capture As List(Of Object())

  Public Shared Function ValueTType(v As Object) As String
    Select Case True
      Case TypeOf v Is Integer : Return "int"
      Case TypeOf v Is Long : Return "bigint"
      Case TypeOf v Is Short, TypeOf v Is Byte : Return "smallint"
      Case TypeOf v Is Boolean : Return "bit"
      Case TypeOf v Is Decimal : Return "decimal(38,10)"
      Case TypeOf v Is Double : Return "float"
      Case TypeOf v Is Single : Return "real"
      Case TypeOf v Is DateTime : Return "datetime"
      Case TypeOf v Is Guid : Return "uniqueidentifier"
      Case TypeOf v Is Byte() : Return "varbinary(max)"
      Case TypeOf v Is TimeSpan : Return "time"
    End Select
    Return "nvarchar(max)"
  End Function

  ' ---------- DDL ----------
  Private Sub CreateTable(s As CreateTableStatement, tr As Translator)
    Dim nm = s.SchemaObjectName.BaseIdentifier.Value, temp = nm.StartsWith("#")
    Dim cols As New List(Of (String, String))
    Dim sql = tr.CreateTable(Translator.Q(nm), s.Definition, temp, cols)
    Exec(sql, False)
    Dim tm As New TableMeta With {.Spelling = nm}
    For Each c In cols : tm.Cols.Add((c.Item1.ToLowerInvariant(), c.Item1, c.Item2)) : Next
    If temp Then
      sc.Temps.Add(nm)
      SyncLock MetaLock : tempMeta(nm.ToLowerInvariant()) = tm : End SyncLock
    Else
      SaveMeta(nm.ToLowerInvariant(), tm)
    End If
  End Sub

  Private Sub CreateView(s As ViewStatementBody, tr As Translator)
    Dim nm = s.SchemaObjectName.BaseIdentifier.Value
    Dim sql = tr.E(s.SelectStatement)
    Dim colList = If(s.Columns.Count > 0, " (" & String.Join(", ", s.Columns.Select(Function(c) Translator.Q(c.Value))) & ")", "")
    If TypeOf s Is CreateViewStatement Then
      Exec($"CREATE VIEW {Translator.Q(nm)}{colList} AS {sql}", False)
    Else
      Exec($"DROP VIEW IF EXISTS {Translator.Q(nm)}", False)
      Exec($"CREATE VIEW {Translator.Q(nm)}{colList} AS {sql}", False)
    End If
    Dim names = If(s.Columns.Count > 0, s.Columns.Select(Function(c) c.Value).ToList(), SelectNames(s.SelectStatement.QueryExpression))
    Dim tm As New TableMeta With {.Spelling = nm, .Kind = "V"}
    ResetParams()
    Dim r = Exec($"SELECT * FROM {Translator.Q(nm)}", True, Nothing, True)
    For i = 0 To r.Cols.Count - 1
      Dim sp = If(names IsNot Nothing AndAlso i < names.Count AndAlso names(i) <> "", names(i), r.Cols(i).Name)
      tm.Cols.Add((sp.ToLowerInvariant(), sp, ""))
    Next
    SaveMeta(nm.ToLowerInvariant(), tm)
  End Sub

  Private Sub AlterAdd(s As AlterTableAddTableElementStatement, tr As Translator)
    Dim tbl = tr.Name(s.SchemaObjectName), low = s.SchemaObjectName.BaseIdentifier.Value.ToLowerInvariant()
    For Each c In s.Definition.ColumnDefinitions
      Dim cols As New List(Of (String, String))
      Dim def As New TableDefinition()
      def.ColumnDefinitions.Add(c)
      Dim one = tr.CreateTable("x", def, False, cols)
      Exec($"ALTER TABLE {tbl} ADD COLUMN {one.Substring(one.IndexOf("("c) + 1).TrimEnd(")"c)}", False)
      SyncLock MetaLock
        Dim tm As TableMeta = Nothing
        If Meta.TryGetValue(low, tm) Then tm.Cols.Add((cols(0).Item1.ToLowerInvariant(), cols(0).Item1, cols(0).Item2)) : SaveMeta(low, tm)
      End SyncLock
    Next
    For Each k In s.Definition.TableConstraints
      Dim d = TryCast(k, DefaultConstraintDefinition)
      If d IsNot Nothing Then
        Exec($"ALTER TABLE {tbl} ALTER COLUMN {Translator.Q(d.Column.Value)} SET DEFAULT {tr.E(d.Expression)}", False)
      Else
        Exec($"ALTER TABLE {tbl} ADD {tr.TableConstraint(k, tbl)}", False)
      End If
    Next
  End Sub

  Private Sub UpdateColType(table As String, col As String, tt As String)
    SyncLock MetaLock
      Dim tm As TableMeta = Nothing
      If Meta.TryGetValue(table.ToLowerInvariant(), tm) Then
        Dim i = tm.Cols.FindIndex(Function(c) c.Low = col.ToLowerInvariant())
        If i >= 0 Then tm.Cols(i) = (tm.Cols(i).Low, tm.Cols(i).Spelling, tt) : SaveMeta(table.ToLowerInvariant(), tm)
      End If
    End SyncLock
  End Sub

  ' Scalar functions: RETURN <expression> bodies become SQL functions.
  Private Sub CreateFunction(f As FunctionStatementBody, tr As Translator)
    Dim nm = f.Name.BaseIdentifier.Value
    Dim sr = TryCast(f.ReturnType, ScalarFunctionReturnType)
    Dim body = f.StatementList?.Statements
    If sr Is Nothing OrElse body Is Nothing OrElse body.Count <> 1 OrElse Not TypeOf body(0) Is ReturnStatement Then
      Throw New TsqlError(102, $"The stand-in supports only scalar functions whose body is a single RETURN (function {nm}).", 15)
    End If
    Dim ns As New Scope()
    Dim ps As New List(Of String)
    For Each p In f.Parameters
      ns.Vars(p.VariableName.Value) = New Var With {.Name = p.VariableName.Value, .TType = Translator.TsqlType(p.DataType)}
      ps.Add(Translator.Q(p.VariableName.Value.TrimStart("@"c)) & " " & Translator.PgTypeOf(Translator.TsqlType(p.DataType)))
    Next
    Dim expr As String
    funcArgs = New HashSet(Of String)(ns.Vars.Keys.Select(Function(k) k.ToLowerInvariant()))
    Try
      ResetParams()
      expr = tr.E(DirectCast(body(0), ReturnStatement).Expression)
    Finally
      funcArgs = Nothing
    End Try
    Exec($"CREATE OR REPLACE FUNCTION {Translator.Q(nm)}({String.Join(", ", ps)}) RETURNS {Translator.PgTypeOf(Translator.TsqlType(sr.DataType))} LANGUAGE sql AS $f$ SELECT {expr} $f$", False)
  End Sub

  ' ---------- metadata persistence ----------
  Public Shared Sub LoadMeta(pg As NpgsqlConnection)
    Dim m As New Dictionary(Of String, TableMeta)
    Using cmd As New NpgsqlCommand("SELECT tbl, col, spelling, ttype FROM tsql_meta ORDER BY tbl, ord", pg), r = cmd.ExecuteReader()
      While r.Read()
        Dim t As TableMeta = Nothing
        If Not m.TryGetValue(r.GetString(0), t) Then t = New TableMeta() : m(r.GetString(0)) = t
        If r.GetString(1) = "" Then
          t.Spelling = r.GetString(2) : t.Kind = r.GetString(3)
        Else
          t.Cols.Add((r.GetString(1), r.GetString(2), r.GetString(3)))
        End If
      End While
    End Using
    SyncLock MetaLock : Meta = m : End SyncLock
  End Sub

  Private Sub SaveMeta(low As String, tm As TableMeta)
    ResetParams()
    Exec($"DELETE FROM tsql_meta WHERE tbl = {AddParam("nvarchar(300)", low)}", False)
    SyncLock MetaLock
      If tm Is Nothing Then Meta.Remove(low) Else Meta(low) = tm
    End SyncLock
    If tm Is Nothing Then Return
    ResetParams()
    Dim rows As New List(Of String) From {$"({AddParam("nvarchar(300)", low)}, '', {AddParam("nvarchar(300)", tm.Spelling)}, {AddParam("nvarchar(10)", tm.Kind)}, 0)"}
    For i = 0 To tm.Cols.Count - 1
      Dim c = tm.Cols(i)
      rows.Add($"({AddParam("nvarchar(300)", low)}, {AddParam("nvarchar(300)", c.Low)}, {AddParam("nvarchar(300)", c.Spelling)}, {AddParam("nvarchar(300)", c.TType)}, {i + 1})")
    Next
    Exec("INSERT INTO tsql_meta (tbl, col, spelling, ttype, ord) VALUES " & String.Join(", ", rows), False)
  End Sub

  ' ---------- BACKUP DATABASE: a pg_dump of the database to the given file ----------
  Private Sub Backup(s As BackupDatabaseStatement, tr As Translator)
    Dim dev = s.Devices.FirstOrDefault()
    If dev Is Nothing OrElse dev.PhysicalDevice Is Nothing Then Throw New TsqlError(3201, "Cannot open backup device. BACKUP needs TO DISK = 'path'.", 16)
    Dim path = TdsType.ToText(Eval(dev.PhysicalDevice, tr))
    Dim dir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
    If Not Directory.Exists(dir) Then Throw New TsqlError(3201, $"Cannot open backup device '{path}'. Operating system error 3(The system cannot find the path specified.).", 16)
    Dim b As New NpgsqlConnectionStringBuilder(PgConnString)
    Dim psi As New ProcessStartInfo("pg_dump") With {.RedirectStandardError = True, .UseShellExecute = False}
    ' WITH options such as INIT or FORMAT are not read, and pg_dump -f replaces any existing file.
    ' SQL Server appends a new backup set to existing media by default.
    For Each a In {"-h", b.Host, "-p", CStr(b.Port), "-U", b.Username, "-d", b.Database, "-Fc", "-f", path} : psi.ArgumentList.Add(a) : Next
    psi.Environment("PGPASSWORD") = b.Password
    Dim sw = Diagnostics.Stopwatch.StartNew()
    Using p = Process.Start(psi)
      Dim err = p.StandardError.ReadToEnd()
      p.WaitForExit()
      If p.ExitCode <> 0 Then Throw New TsqlError(3013, "BACKUP DATABASE is terminating abnormally. " & err.Trim(), 16)
    End Using
    Dim pages = New FileInfo(path).Length \ 8192 + 1
    Info("100 percent processed.", 3211)
    Info($"BACKUP DATABASE successfully processed {pages} pages in {sw.Elapsed.TotalSeconds:0.000} seconds ({pages * 8192 / 1048576.0 / Math.Max(sw.Elapsed.TotalSeconds, 0.001):0.000} MB/sec).", 3014)
    Done(&HE0, 0, False)
  End Sub

  ' ---------- RESTORE DATABASE: replaces the database's objects and data with those of a BACKUP file (pg_dump archive) ----------
  Private Sub Restore(s As RestoreStatement, tr As Translator)
    Dim db = If(s.DatabaseName.Identifier?.Value, TdsType.ToText(Eval(s.DatabaseName.ValueExpression, tr)))
    Dim dev = s.Devices.FirstOrDefault()
    If s.Kind <> RestoreStatementKind.Database OrElse dev?.PhysicalDevice Is Nothing Then Throw New TsqlError(3013, "RESTORE is terminating abnormally: the stand-in runs only RESTORE DATABASE ... FROM DISK = 'path'.", 16)
    If Not db.Equals(DbNameCfg, StringComparison.OrdinalIgnoreCase) Then Throw New TsqlError(3013, $"RESTORE DATABASE is terminating abnormally: the stand-in holds only the database '{DbNameCfg}'.", 16)
    If CurDb.Equals(DbNameCfg, StringComparison.OrdinalIgnoreCase) Then Throw New TsqlError(3102, $"RESTORE cannot process database '{db}' because it is in use by this session. It is recommended that the master database be used when performing this operation.", 16)
    Dim path = TdsType.ToText(Eval(dev.PhysicalDevice, tr))
    If Not File.Exists(path) Then Throw New TsqlError(3201, $"Cannot open backup device '{path}'. Operating system error 2(The system cannot find the file specified.).", 16)
    Dim b As New NpgsqlConnectionStringBuilder(PgConnString), script = IO.Path.GetTempFileName()
    Dim run = Function(exe As String, args As String()) As String
                Dim psi As New ProcessStartInfo(exe) With {.RedirectStandardError = True, .UseShellExecute = False}
                For Each a In args : psi.ArgumentList.Add(a) : Next
                psi.Environment("PGPASSWORD") = b.Password
                Using p = Process.Start(psi)
                  Dim err = p.StandardError.ReadToEnd()
                  p.WaitForExit()
                  Return If(p.ExitCode = 0, Nothing, err.Trim())
                End Using
              End Function
    Dim sw = Diagnostics.Stopwatch.StartNew()
    Try
      Dim err = run("pg_restore", {"-f", script, path})
      If err IsNot Nothing Then Throw New TsqlError(3241, $"The media family on device '{path}' is incorrectly formed. SQL Server cannot process this media family. RESTORE DATABASE is terminating abnormally. ({err})", 16)
      ' One transaction: drop everything the database holds, then run the backup's script. Sessions keep their PostgreSQL connections.
      err = run("psql", {"-h", b.Host, "-p", CStr(b.Port), "-U", b.Username, "-d", b.Database, "-X", "-q", "-o", "/dev/null", "-v", "ON_ERROR_STOP=1", "-1",
                         "-c", "SET lock_timeout = '10s'; DROP SCHEMA IF EXISTS public, sys, tsql_is CASCADE; CREATE SCHEMA public;", "-f", script})
      If err IsNot Nothing AndAlso err.Contains("lock timeout") Then Throw New TsqlError(3101, "Exclusive access could not be obtained because the database is in use. RESTORE DATABASE is terminating abnormally.", 16)
      If err IsNot Nothing Then Throw New TsqlError(3013, "RESTORE DATABASE is terminating abnormally. " & err, 16)
    Finally
      File.Delete(script)
    End Try
    Raw(Program.SetupSql)
    LoadMeta(Pg)
    SyncLock ProcCache : ProcCache.Clear() : End SyncLock
    Dim pages = New FileInfo(path).Length \ 8192 + 1
    Info($"Processed {pages} pages for database '{db}', file '{db}' on file 1.", 4035)
    Info($"RESTORE DATABASE successfully processed {pages} pages in {sw.Elapsed.TotalSeconds:0.000} seconds ({pages * 8192 / 1048576.0 / Math.Max(sw.Elapsed.TotalSeconds, 0.001):0.000} MB/sec).", 3014)
    Done(&HE0, 0, False)
  End Sub

  ' ---------- bulk load (SqlBulkCopy) ----------
  Private bulkTable As String, bulkCols As List(Of String)
  Private Sub BeginBulk(tablePart As String, colPart As String)
    Dim t = Regex.Matches(tablePart, "\[((?:[^\]]|\]\])*)\]|([^\s.\[\]]+)")
    Dim last = t(t.Count - 1)
    bulkTable = If(last.Groups(1).Success, last.Groups(1).Value.Replace("]]", "]"), last.Groups(2).Value)
    bulkCols = Regex.Matches(colPart, "\[((?:[^\]]|\]\])*)\]\s+[A-Za-z]").Select(Function(m) m.Groups(1).Value.Replace("]]", "]")).ToList()
  End Sub

  Public Sub BulkLoad(payload As Byte())
    Try
      Dim r As New BinaryReader(New MemoryStream(payload), Encoding.Unicode)
      Dim types As New List(Of TdsType), rows As New List(Of Object())
      While r.BaseStream.Position < r.BaseStream.Length
        Select Case r.ReadByte()
          Case &H81
            Dim n = r.ReadUInt16()
            If n = &HFFFF Then Continue While
            For i = 1 To n
              r.ReadUInt32() : r.ReadUInt16()
              Dim ti = TdsType.ReadInfo(r)
              If ti.Code = &H63 OrElse ti.Code = &H23 OrElse ti.Code = &H22 Then
                Dim parts = r.ReadByte()
                For k = 1 To parts : TdsType.ReadUsVar(r) : Next
              End If
              TdsType.ReadBVar(r)
              types.Add(ti)
            Next
          Case &HD1
            Dim vals(types.Count - 1) As Object
            For i = 0 To types.Count - 1
              If types(i).Code = &H63 OrElse types(i).Code = &H23 OrElse types(i).Code = &H22 Then
                Dim pl = r.ReadByte()
                If pl = 0 Then vals(i) = DBNull.Value : Continue For
                r.ReadBytes(pl + 8)
              End If
              vals(i) = types(i).ReadValue(r)
            Next
            rows.Add(vals)
          Case &HFD, &HFE, &HFF : Exit While
          Case Else : Throw New TsqlError(4813, "Unexpected token in the bulk load stream.", 16)
        End Select
      End While
      If bulkTable Is Nothing Then Throw New TsqlError(4813, "BULK LOAD without INSERT BULK.", 16)
      Dim cols = bulkCols.Take(types.Count).ToList()
      Dim colSql = String.Join(", ", cols.Select(Function(c) Translator.Q(c)))
      Dim tname = Translator.Q(bulkTable)
      If bulkTable.StartsWith("#") Then tname = "pg_temp." & tname
      Dim total = 0, chunk = Math.Max(1, 30000 \ Math.Max(1, types.Count))
      For start = 0 To rows.Count - 1 Step chunk
        ResetParams()
        Dim sb As New StringBuilder($"INSERT INTO {tname} ({colSql}) VALUES ")
        For Each row In rows.Skip(start).Take(chunk)
          If Not sb.ToString().EndsWith("VALUES ") Then sb.Append(", ")
          sb.Append("(" & String.Join(", ", Enumerable.Range(0, types.Count).Select(Function(i) AddParam(types(i).SqlName(), row(i)))) & ")")
        Next
        total += Exec(sb.ToString(), False).Affected
      Next
      Out.Done(&HFD, &H10, &HF0, total)
    Catch ex As TsqlError
      SendError(ex) : Out.Done(&HFD, 2, 0, 0)
    Catch ex As Exception
      SendError(New TsqlError(4813, "Bulk load failed: " & ex.Message)) : Out.Done(&HFD, 2, 0, 0)
    Finally
      bulkTable = Nothing
    End Try
  End Sub

  ' ---------- transactions from the client (TM requests) ----------
  Public Sub TmRequest(kind As Integer)
    Try
      Select Case kind
        Case 5 ' begin
          If TranCount = 0 Then Raw("BEGIN")
          TranCount += 1
          TranDescriptor += 1
          Out.EnvChangeBytes(8, BitConverter.GetBytes(TranDescriptor), {})
        Case 7 ' commit
          If TranCount > 0 Then Raw("COMMIT")
          TranCount = 0
          Out.EnvChangeBytes(9, {}, BitConverter.GetBytes(TranDescriptor))
        Case 8 ' rollback
          If TranCount > 0 Then Raw("ROLLBACK")
          TranCount = 0
          Out.EnvChangeBytes(10, {}, BitConverter.GetBytes(TranDescriptor))
        ' A save request creates no savepoint here, unlike SQL Server, which sets a savepoint for
        ' this request.
        Case 9 ' save
      End Select
      Out.Done(&HFD, 0, 0, 0)
    Catch ex As TsqlError
      SendError(ex) : Out.Done(&HFD, 2, 0, 0)
    Catch ex As NpgsqlException
      SendError(New TsqlError(8180, ex.Message)) : Out.Done(&HFD, 2, 0, 0)
    End Try
  End Sub

  Public Sub ResetSession()
    If TranCount > 0 Then
      Try : Raw("ROLLBACK") : Catch : End Try
    End If
    TranCount = 0 : NoCount = False : FmtOnly = False : Browse = False : XactAbort = False : CurDb = LoginDb
    Try : Raw("DISCARD TEMP") : Catch : End Try
    SyncLock MetaLock : tempMeta.Clear() : End SyncLock
  End Sub

  ' ---------- RPC ----------
  Public Function RunRpc(name As String, args As List(Of RpcArg)) As Boolean
    Dim ok = True
    Try
      Out.ReturnStatus(CallProc(name, args))
    Catch ex As TsqlError
      SendError(ex) : ok = False
    Catch ex As ReturnSignal
      Out.ReturnStatus(ex.Value)
    End Try
    If ok Then
      For i = 0 To args.Count - 1
        Dim a = args(i)
        If a.IsOutput Then Out.ReturnValue(i, a.Name, a.Type, a.Value)
      Next
    End If
    Return ok
  End Function
End Class
