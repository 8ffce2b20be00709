' Stand-in for SQL Server: translates T-SQL statements (ScriptDom AST) into PostgreSQL SQL (not the real SQL Server).
Imports System.Text
Imports Microsoft.SqlServer.TransactSql.ScriptDom

''' <summary>
''' Rewrites a parsed T-SQL fragment into PostgreSQL text by walking its token stream. The
''' constructor visits the tree once and indexes each node of a handled kind by its first token. E
''' then re-emits a token range, replacing each indexed node that fits in the range with Rewrite's
''' output and copying or adjusting the other tokens. The active set stops a node from matching
''' itself again when its rewrite calls E on its own range, so that call falls through to the node's
''' children. Insert, Update, Delete and CreateTable build whole statements on top of E, and the
''' Session supplies parameters, session values and column metadata.
''' </summary>
Public Class Translator
  Inherits TSqlFragmentVisitor
  Private ReadOnly S As Session
  Private toks As IList(Of TSqlParserToken)
  Private ReadOnly starts As New Dictionary(Of Integer, List(Of TSqlFragment))
  Private ReadOnly active As New HashSet(Of TSqlFragment)
  Private uid As Integer

  Public Sub New(s As Session, root As TSqlFragment)
    Me.S = s
    toks = root.ScriptTokenStream
    root.Accept(Me)
  End Sub

  Public Shared Function Q(name As String) As String
    Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
  End Function
  Public Shared Function Lit(s As String) As String
    Return "'" & s.Replace("'", "''") & "'"
  End Function

  Public Overrides Sub Visit(node As TSqlFragment)
    If TypeOf node Is Identifier OrElse TypeOf node Is SchemaObjectName OrElse TypeOf node Is ColumnReferenceExpression OrElse
       TypeOf node Is FunctionCall OrElse TypeOf node Is CastCall OrElse TypeOf node Is ConvertCall OrElse TypeOf node Is TryCastCall OrElse
       TypeOf node Is TryConvertCall OrElse TypeOf node Is IIfCall OrElse TypeOf node Is LikePredicate OrElse TypeOf node Is QuerySpecification OrElse
       TypeOf node Is SelectScalarExpression OrElse TypeOf node Is SelectSetVariable OrElse TypeOf node Is NamedTableReference OrElse
       TypeOf node Is PivotedTableReference OrElse TypeOf node Is UnpivotedTableReference OrElse TypeOf node Is UnqualifiedJoin OrElse
       TypeOf node Is ParameterlessCall OrElse TypeOf node Is GlobalVariableExpression OrElse TypeOf node Is VariableReference OrElse
       TypeOf node Is SqlDataTypeReference OrElse TypeOf node Is UserDataTypeReference OrElse TypeOf node Is BooleanComparisonExpression OrElse
       TypeOf node Is VariableTableReference OrElse TypeOf node Is BinaryQueryExpression OrElse TypeOf node Is InPredicate OrElse TypeOf node Is CoalesceExpression Then
      Dim l As List(Of TSqlFragment) = Nothing
      If Not starts.TryGetValue(node.FirstTokenIndex, l) Then l = New List(Of TSqlFragment) : starts(node.FirstTokenIndex) = l
      l.Add(node)
    End If
  End Sub


  Public Function E(f As TSqlFragment) As String
    If f Is Nothing Then Return ""
    Return Emit(f.FirstTokenIndex, f.LastTokenIndex)
  End Function

  Private Function Emit(a As Integer, b As Integer) As String
    Dim sb As New StringBuilder(), i = a
    While i <= b
      Dim node As TSqlFragment = Nothing, l As List(Of TSqlFragment) = Nothing
      If starts.TryGetValue(i, l) Then
        For Each n In l
          If Not active.Contains(n) AndAlso n.LastTokenIndex <= b Then node = n : Exit For
        Next
      End If
      If node IsNot Nothing Then
        active.Add(node)
        Try
          sb.Append(" ").Append(Rewrite(node)).Append(" ")
        Finally
          active.Remove(node)
        End Try
        i = node.LastTokenIndex + 1
        Continue While
      End If
      Dim t = toks(i)
      Select Case t.TokenType
        Case TSqlTokenType.WhiteSpace, TSqlTokenType.SingleLineComment, TSqlTokenType.MultilineComment : sb.Append(" ")
        Case TSqlTokenType.QuotedIdentifier : sb.Append(Q(Unquote(t.Text)))
        Case TSqlTokenType.Variable : sb.Append(S.Param(t.Text))
        Case TSqlTokenType.UnicodeStringLiteral : sb.Append(t.Text.Substring(1))
        Case TSqlTokenType.Semicolon, TSqlTokenType.EndOfFile
        Case Else : sb.Append(t.Text)
      End Select
      i += 1
    End While
    Return sb.ToString()
  End Function

  Public Shared Function Unquote(s As String) As String
    If s.StartsWith("[") Then Return s.Substring(1, s.Length - 2).Replace("]]", "]")
    If s.StartsWith("""") Then Return s.Substring(1, s.Length - 2).Replace("""""", """")
    Return s
  End Function

  Private Function Join(items As IEnumerable(Of TSqlFragment), Optional sep As String = ", ") As String
    Return String.Join(sep, items.Select(Function(x) E(x)))
  End Function

  Public Function Name(o As SchemaObjectName) As String
    Dim b = o.BaseIdentifier.Value, sch = o.SchemaIdentifier?.Value
    S.NoteSpelling(b)
    If sch IsNot Nothing AndAlso sch.Equals("sys", StringComparison.OrdinalIgnoreCase) Then Return "sys." & Q(b)
    If sch IsNot Nothing AndAlso sch.Equals("information_schema", StringComparison.OrdinalIgnoreCase) Then Return "tsql_is." & Q(b)
    Return Q(b)
  End Function

  Private Function Rewrite(n As TSqlFragment) As String
    Select Case True
      Case TypeOf n Is Identifier
        S.NoteSpelling(DirectCast(n, Identifier).Value) : Return Q(DirectCast(n, Identifier).Value)
      Case TypeOf n Is SchemaObjectName : Return Name(n)
      Case TypeOf n Is VariableReference : Return S.Param(DirectCast(n, VariableReference).Name)
      Case TypeOf n Is GlobalVariableExpression : Return S.GlobalVar(DirectCast(n, GlobalVariableExpression).Name)
      Case TypeOf n Is VariableTableReference
        Dim v = DirectCast(n, VariableTableReference)
        Return Q(v.Variable.Name) & If(v.Alias IsNot Nothing, " AS " & Q(v.Alias.Value), "")
      Case TypeOf n Is ColumnReferenceExpression
        Dim c = DirectCast(n, ColumnReferenceExpression)
        Dim ids = If(c.MultiPartIdentifier?.Identifiers, New List(Of Identifier)())
        Dim parts = ids.Skip(Math.Max(0, ids.Count - 2)).Select(Function(x) Q(x.Value)).ToList()
        If c.ColumnType = ColumnType.Wildcard Then parts.Add("*")
        ' $IDENTITY always becomes the column "id" here, whatever the table's identity column is
        ' named; SQL Server resolves it to that table's actual identity column.
        If c.ColumnType = ColumnType.IdentityCol Then Return "id"
        Return String.Join(".", parts)
      Case TypeOf n Is SqlDataTypeReference OrElse TypeOf n Is UserDataTypeReference : Return PgType(n)
      Case TypeOf n Is CastCall
        Dim c = DirectCast(n, CastCall) : Return $"CAST({E(c.Parameter)} AS {PgType(c.DataType)})"
      Case TypeOf n Is TryCastCall
        Dim c = DirectCast(n, TryCastCall) : Return $"tsql_try_cast(CAST({E(c.Parameter)} AS text), NULL::{PgType(c.DataType)})"
      Case TypeOf n Is TryConvertCall
        Dim c = DirectCast(n, TryConvertCall) : Return $"tsql_try_cast(CAST({E(c.Parameter)} AS text), NULL::{PgType(c.DataType)})"
      Case TypeOf n Is ConvertCall : Return Convert(n)
      Case TypeOf n Is IIfCall
        Dim c = DirectCast(n, IIfCall) : Return $"(CASE WHEN {E(c.Predicate)} THEN {E(c.ThenExpression)} ELSE {E(c.ElseExpression)} END)"
      Case TypeOf n Is LikePredicate
        Dim c = DirectCast(n, LikePredicate)
        Return If(c.NotDefined, "NOT ", "") & $"tsql_like({E(c.FirstExpression)}, {E(c.SecondExpression)})"
      Case TypeOf n Is ParameterlessCall
        Select Case DirectCast(n, ParameterlessCall).ParameterlessCallType
          Case ParameterlessCallType.CurrentTimestamp : Return "LOCALTIMESTAMP"
          Case Else : Return Lit(S.UserName)
        End Select
      Case TypeOf n Is FunctionCall : Return Func(n)
      Case TypeOf n Is QuerySpecification : Return QuerySpec(n)
      Case TypeOf n Is BinaryQueryExpression
        Dim b = DirectCast(n, BinaryQueryExpression)
        Dim op = If(b.BinaryQueryExpressionType = BinaryQueryExpressionType.Union, "UNION", If(b.BinaryQueryExpressionType = BinaryQueryExpressionType.Except, "EXCEPT", "INTERSECT"))
        Return $"{Paren(b.FirstQueryExpression)} {op}{If(b.All, " ALL", "")} {Paren(b.SecondQueryExpression)} {E(b.OrderByClause)} {E(b.OffsetClause)}"
      Case TypeOf n Is SelectScalarExpression
        Dim c = DirectCast(n, SelectScalarExpression)
        If c.ColumnName Is Nothing Then Return E(c.Expression)
        S.NoteSpelling(c.ColumnName.Value)
        Return E(c.Expression) & " AS " & Q(c.ColumnName.Value)
      Case TypeOf n Is SelectSetVariable : Return E(DirectCast(n, SelectSetVariable).Expression)
      Case TypeOf n Is NamedTableReference
        Dim t = DirectCast(n, NamedTableReference)
        Return Name(t.SchemaObject) & If(t.Alias IsNot Nothing, " AS " & Q(t.Alias.Value), "")
      Case TypeOf n Is UnqualifiedJoin
        Dim j = DirectCast(n, UnqualifiedJoin)
        Select Case j.UnqualifiedJoinType
          Case UnqualifiedJoinType.CrossApply : Return $"{E(j.FirstTableReference)} CROSS JOIN LATERAL {E(j.SecondTableReference)}"
          Case UnqualifiedJoinType.OuterApply : Return $"{E(j.FirstTableReference)} LEFT JOIN LATERAL {E(j.SecondTableReference)} ON TRUE"
          Case Else : Return $"{E(j.FirstTableReference)} CROSS JOIN {E(j.SecondTableReference)}"
        End Select
      Case TypeOf n Is PivotedTableReference : Return Pivot(n)
      Case TypeOf n Is UnpivotedTableReference : Return Unpivot(n)
      Case TypeOf n Is BooleanComparisonExpression
        Dim c = DirectCast(n, BooleanComparisonExpression)
        Dim a = Side(c.FirstExpression), b = Side(c.SecondExpression)
        If IsStr(c.FirstExpression) AndAlso Not IsCol(c.SecondExpression) Then a = $"({a} COLLATE ""ci"")"
        If IsStr(c.SecondExpression) AndAlso Not IsCol(c.FirstExpression) Then b = $"({b} COLLATE ""ci"")"
        Return a & " " & CompOp(c.ComparisonType) & " " & b
      Case TypeOf n Is CoalesceExpression : Return Coalesce(DirectCast(n, CoalesceExpression).Expressions, False)
      Case TypeOf n Is InPredicate
        Dim c = DirectCast(n, InPredicate)
        Dim a = E(c.Expression)
        If IsStr(c.Expression) Then a = $"({a} COLLATE ""ci"")"
        Return a & If(c.NotDefined, " NOT", "") & " IN (" & If(c.Subquery IsNot Nothing, E(c.Subquery.QueryExpression), Join(c.Values)) & ")"
    End Select
    Return E(n)
  End Function

  ' One side of a comparison without its trailing spaces, as SQL Server compares text (N'abc' = N'abc  '); tsql_rt leaves other types as they are.
  Private Function Side(x As ScalarExpression) As String
    If TypeOf x Is StringLiteral Then Return Lit(DirectCast(x, StringLiteral).Value.TrimEnd(" "c))
    Return If(TypeOf x Is Literal, E(x), $"tsql_rt({E(x)})")
  End Function

  ' ISNULL/COALESCE; bit with 0/1: ISNULL keeps the bit of its first argument, COALESCE takes int (the higher precedence).
  Private Function Coalesce(ps As IList(Of ScalarExpression), isNull As Boolean) As String
    Dim bit = ps.Any(Function(p) S.IsBit(p)) AndAlso ps.Any(Function(p) TypeOf p Is IntegerLiteral)
    Return "COALESCE(" & String.Join(", ", ps.Select(Function(p) If(Not bit, E(p), If(isNull, If(TypeOf p Is IntegerLiteral, $"CAST({E(p)} AS boolean)", E(p)),
                                                                                  If(S.IsBit(p), $"CAST({E(p)} AS integer)", E(p)))))) & ")"
  End Function

  Private Function Paren(q As QueryExpression) As String
    Dim s = E(q)
    If TypeOf q Is QuerySpecification AndAlso (DirectCast(q, QuerySpecification).TopRowFilter IsNot Nothing OrElse DirectCast(q, QuerySpecification).OrderByClause IsNot Nothing) Then Return "(" & s & ")"
    Return s
  End Function

  Private Function IsStr(e As ScalarExpression) As Boolean
    If TypeOf e Is StringLiteral Then Return True
    If TypeOf e Is VariableReference Then Return S.IsStringVar(DirectCast(e, VariableReference).Name)
    Return False
  End Function
  Private Shared Function IsCol(e As ScalarExpression) As Boolean
    Return TypeOf e Is ColumnReferenceExpression OrElse TypeOf e Is ScalarSubquery OrElse TypeOf e Is FunctionCall OrElse TypeOf e Is CastCall OrElse TypeOf e Is ConvertCall
  End Function
  Private Shared Function CompOp(t As BooleanComparisonType) As String
    Select Case t
      Case BooleanComparisonType.Equals : Return "="
      Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : Return "<>"
      Case BooleanComparisonType.GreaterThan : Return ">"
      Case BooleanComparisonType.LessThan : Return "<"
      Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : Return ">="
      Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : Return "<="
    End Select
    Return "="
  End Function

  Private Function QuerySpec(q As QuerySpecification) As String
    Dim sb As New StringBuilder("SELECT ")
    If q.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
    sb.Append(Join(q.SelectElements))
    If q.FromClause IsNot Nothing Then sb.Append(" ").Append(E(q.FromClause))
    If q.WhereClause IsNot Nothing Then sb.Append(" ").Append(E(q.WhereClause))
    If q.GroupByClause IsNot Nothing Then sb.Append(" ").Append(E(q.GroupByClause))
    If q.HavingClause IsNot Nothing Then sb.Append(" ").Append(E(q.HavingClause))
    If q.OrderByClause IsNot Nothing Then sb.Append(" ").Append(E(q.OrderByClause))
    If q.OffsetClause IsNot Nothing Then sb.Append(" ").Append(E(q.OffsetClause))
    If q.TopRowFilter IsNot Nothing Then
      If q.TopRowFilter.Percent Then
        sb.Append($" LIMIT (SELECT ceil(count(*) * ({E(q.TopRowFilter.Expression)}) / 100.0) FROM (SELECT 1 {E(q.FromClause)} {E(q.WhereClause)}) AS __c)")
      Else
        sb.Append(" LIMIT (").Append(E(q.TopRowFilter.Expression)).Append(")")
      End If
    End If
    Return sb.ToString()
  End Function

  Private Function Convert(c As ConvertCall) As String
    Dim t = PgType(c.DataType), p = E(c.Parameter)
    If c.Style IsNot Nothing AndAlso (t.StartsWith("varchar") OrElse t = "text" OrElse t.StartsWith("char")) Then
      Dim fmt As String = Nothing
      Select Case E(c.Style).Trim()
        Case "103" : fmt = "DD/MM/YYYY"
        Case "104" : fmt = "DD.MM.YYYY"
        Case "105" : fmt = "DD-MM-YYYY"
        Case "101" : fmt = "MM/DD/YYYY"
        Case "112" : fmt = "YYYYMMDD"
        ' Styles 126 and 127 keep only the date here, while SQL Server also writes the time after
        ' a T; styles not listed, such as 1, fall back to a plain cast, whereas SQL Server applies
        ' them.
        Case "23", "126", "127" : fmt = "YYYY-MM-DD"
        Case "120", "20" : fmt = "YYYY-MM-DD HH24:MI:SS"
        Case "121", "21" : fmt = "YYYY-MM-DD HH24:MI:SS.MS"
        Case "108", "8" : fmt = "HH24:MI:SS"
      End Select
      If fmt IsNot Nothing Then Return $"CAST(to_char(CAST({p} AS timestamp), '{fmt}') AS {t})"
    End If
    Return $"CAST({p} AS {t})"
  End Function

  Public Function PgType(dt As DataTypeReference) As String
    Return PgTypeOf(TsqlType(dt))
  End Function

  ' T-SQL type text such as "nvarchar(50)", "decimal(18,2)", "int"
  Public Shared Function TsqlType(dt As DataTypeReference) As String
    Dim nm = dt.Name.BaseIdentifier.Value.ToLowerInvariant()
    Dim sd = TryCast(dt, SqlDataTypeReference)
    If sd IsNot Nothing AndAlso sd.Parameters.Count > 0 Then
      Return nm & "(" & String.Join(",", sd.Parameters.Select(Function(p) If(TypeOf p Is MaxLiteral, "max", p.Value))) & ")"
    End If
    Return nm
  End Function

  Public Shared Function PgTypeOf(tt As String) As String
    Dim nm = tt, args = ""
    Dim k = tt.IndexOf("("c)
    If k > 0 Then nm = tt.Substring(0, k) : args = tt.Substring(k + 1).TrimEnd(")"c)
    nm = nm.Trim().ToLowerInvariant()
    Select Case nm
      Case "int", "integer" : Return "integer"
      Case "bigint" : Return "bigint"
      Case "smallint", "tinyint" : Return "smallint"
      Case "bit" : Return "boolean"
      Case "decimal", "numeric" : Return If(args = "", "numeric(18,0)", $"numeric({args})")
      Case "money", "smallmoney" : Return "numeric(19,4)"
      Case "float" : Return If(args <> "" AndAlso Val(args) <= 24, "real", "double precision")
      Case "real" : Return "real"
      Case "date" : Return "date"
      Case "datetime", "smalldatetime" : Return "timestamp(3)"
      Case "datetime2" : Return "timestamp(6)"
      Case "datetimeoffset" : Return "timestamptz"
      Case "time" : Return "time"
      Case "char", "nchar" : Return If(args = "" OrElse args = "max", "char(1)", $"char({args})")
      Case "varchar", "nvarchar" : Return If(args = "" OrElse args = "max", "text", $"varchar({args})")
      Case "text", "ntext", "xml", "sql_variant" : Return "text"
      Case "sysname" : Return "varchar(128)"
      Case "uniqueidentifier" : Return "uuid"
      ' rowversion and timestamp become plain bytea with no automatic value, whereas SQL Server
      ' sets and changes that value on every insert and update of the row.
      Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return "bytea"
    End Select
    Return "text"
  End Function

  Private Function Arg(f As FunctionCall, i As Integer) As String
    Return E(f.Parameters(i))
  End Function

  Private Function DatePartName(x As ScalarExpression) As String
    Dim s = If(TypeOf x Is ColumnReferenceExpression, DirectCast(x, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value, E(x).Trim("'"c, " "c))
    Select Case s.ToLowerInvariant()
      Case "yy", "yyyy", "year" : Return "year"
      Case "qq", "q", "quarter" : Return "quarter"
      Case "mm", "m", "month" : Return "month"
      Case "dy", "y", "dayofyear" : Return "doy"
      Case "dd", "d", "day" : Return "day"
      Case "wk", "ww", "week" : Return "week"
      Case "dw", "w", "weekday" : Return "dow"
      Case "hh", "hour" : Return "hour"
      Case "mi", "n", "minute" : Return "minute"
      Case "ss", "s", "second" : Return "second"
      Case "ms", "millisecond" : Return "millisecond"
    End Select
    Return s.ToLowerInvariant()
  End Function

  Private Function Func(f As FunctionCall) As String
    Dim nm = f.FunctionName.Value.ToUpperInvariant()
    Dim args = String.Join(", ", f.Parameters.Select(Function(p) E(p)))
    Dim over = If(f.OverClause IsNot Nothing, " " & E(f.OverClause), "")
    Dim distinct = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
    Select Case nm
      Case "ISNULL" : Return Coalesce(f.Parameters, True)
      Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP" : Return "LOCALTIMESTAMP"
      Case "GETUTCDATE", "SYSUTCDATETIME" : Return "(now() AT TIME ZONE 'utc')"
      Case "NEWID" : Return "gen_random_uuid()"
      Case "LEN" : Return $"length(rtrim(CAST({args} AS text)))"
      ' Counts the bytes of the text form in the PostgreSQL database encoding; SQL Server counts
      ' stored bytes, two per character for nvarchar, so results can differ.
      Case "DATALENGTH" : Return $"octet_length(CAST({args} AS text))"
      Case "YEAR", "MONTH", "DAY" : Return $"CAST(EXTRACT({nm} FROM CAST({args} AS timestamp)) AS integer)"
      Case "DATEADD"
        Dim p = DatePartName(f.Parameters(0))
        If p = "quarter" Then Return $"(CAST({Arg(f, 2)} AS timestamp) + ({Arg(f, 1)}) * INTERVAL '3 month')"
        If p = "millisecond" Then Return $"(CAST({Arg(f, 2)} AS timestamp) + ({Arg(f, 1)}) * INTERVAL '1 millisecond')"
        If p = "doy" OrElse p = "dow" Then p = "day"
        Return $"(CAST({Arg(f, 2)} AS timestamp) + ({Arg(f, 1)}) * INTERVAL '1 {p}')"
      Case "DATEDIFF", "DATEDIFF_BIG" : Return $"tsql_datediff('{DatePartName(f.Parameters(0))}', CAST({Arg(f, 1)} AS timestamp), CAST({Arg(f, 2)} AS timestamp))"
      ' Sunday always gives 1 here (PostgreSQL's 0 plus 1), whereas SQL Server's weekday number
      ' follows the SET DATEFIRST setting.
      Case "DATEPART" : Return $"CAST(EXTRACT({DatePartName(f.Parameters(0))} FROM CAST({Arg(f, 1)} AS timestamp)) AS integer)" &
          If(DatePartName(f.Parameters(0)) = "dow", " + 1", "")
      Case "DATENAME"
        Dim p = DatePartName(f.Parameters(0))
        If p = "month" Then Return $"trim(to_char(CAST({Arg(f, 1)} AS timestamp), 'Month'))"
        If p = "dow" Then Return $"trim(to_char(CAST({Arg(f, 1)} AS timestamp), 'Day'))"
        Return $"CAST(EXTRACT({p} FROM CAST({Arg(f, 1)} AS timestamp)) AS integer)::text"
      ' Any second argument (months to add) is ignored here; SQL Server shifts the month by it
      ' before taking the month's last day.
      Case "EOMONTH" : Return $"CAST(date_trunc('month', CAST({Arg(f, 0)} AS timestamp)) + INTERVAL '1 month - 1 day' AS date)"
      Case "DATEFROMPARTS" : Return $"make_date({args})"
      Case "CHARINDEX" : Return $"tsql_charindex({args})"
      Case "PATINDEX" : Return $"tsql_patindex({args})"
      Case "REPLACE" : Return $"tsql_replace({args})"
      Case "REPLICATE" : Return $"repeat({args})"
      Case "SPACE" : Return $"repeat(' ', {args})"
      Case "CHAR", "NCHAR" : Return $"chr({args})"
      Case "UNICODE" : Return $"ascii({args})"
      Case "STUFF" : Return $"overlay({Arg(f, 0)} placing {Arg(f, 3)} from {Arg(f, 1)} for {Arg(f, 2)})"
      Case "SUBSTRING" : Return $"substr({Arg(f, 0)}, {Arg(f, 1)}, {Arg(f, 2)})"
      ' STR's length and decimals arguments are ignored and the number is not padded; SQL Server
      ' right-aligns the result in 10 characters by default, rounded to a whole number.
      Case "STR" : Return $"CAST({Arg(f, 0)} AS text)"
      Case "ROUND"
        ' Any third argument truncates here even when it is 0; SQL Server truncates only when that
        ' argument is non-zero and rounds otherwise.
        If f.Parameters.Count = 3 Then Return $"CAST(trunc(CAST({Arg(f, 0)} AS numeric), {Arg(f, 1)}) AS numeric)"
        Return $"round(CAST({Arg(f, 0)} AS numeric), {If(f.Parameters.Count > 1, Arg(f, 1), "0")})"
      Case "CEILING" : Return $"ceil({args})"
      Case "SQUARE" : Return $"power({args}, 2)"
      Case "LOG" : Return $"ln({args})"
      Case "COUNT" : Return $"CAST(count({distinct}{If(args = "", "*", args)}){over} AS integer)"
      Case "SUM" : Return $"tsql_sum({distinct}{args}){over}"
      Case "COUNT_BIG" : Return $"count({distinct}{If(args = "", "*", args)}){over}"
      Case "STRING_AGG"
        Return $"string_agg(CAST({Arg(f, 0)} AS text), {Arg(f, 1)}{If(f.WithinGroupClause IsNot Nothing, " " & E(f.WithinGroupClause.OrderByClause), "")})"
      Case "QUOTENAME" : Return $"tsql_quotename({args})"
      Case "OBJECT_ID" : Return $"tsql_object_id({args})"
      ' IDENT_CURRENT's table argument is ignored and the session's last identity is returned; SQL
      ' Server returns the last identity generated for that table in any session.
      Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return "tsql_scope_identity()"
      Case "ISNUMERIC" : Return $"tsql_isnumeric(CAST({args} AS text))"
      Case "ISDATE" : Return $"tsql_isdate(CAST({args} AS text))"
      Case "DB_NAME" : Return Lit(S.DbName)
      Case "SUSER_SNAME", "SUSER_NAME", "USER_NAME", "ORIGINAL_LOGIN", "CURRENT_USER" : Return Lit(S.UserName)
      Case "HOST_NAME" : Return Lit(S.HostName)
      Case "APP_NAME" : Return Lit(S.AppName)
      ' SCHEMA_NAME always gives 'dbo' and SCHEMA_ID always 1, whatever the argument; SQL Server
      ' looks up the schema it is given.
      Case "SCHEMA_NAME" : Return "'dbo'"
      Case "SCHEMA_ID" : Return "1"
      Case "ERROR_NUMBER", "ERROR_MESSAGE", "ERROR_SEVERITY", "ERROR_STATE", "ERROR_LINE", "ERROR_PROCEDURE" : Return S.ErrorFunc(nm)
      ' Any third (culture) argument is dropped here; SQL Server formats with that culture.
      Case "FORMAT" : Return $"tsql_format({Arg(f, 0)}, {Arg(f, 1)})"
      Case "CONCAT" : Return $"concat({args})"
      Case "IIF" : Return $"(CASE WHEN {Arg(f, 0)} THEN {Arg(f, 1)} ELSE {Arg(f, 2)} END)"
      Case "SIGN", "ABS", "FLOOR", "POWER", "SQRT", "EXP", "PI", "LOWER", "UPPER", "LTRIM", "RTRIM", "TRIM", "REVERSE", "ASCII", "LEFT", "RIGHT",
           "AVG", "MIN", "MAX", "ROW_NUMBER", "RANK", "DENSE_RANK", "NTILE", "LAG", "LEAD", "FIRST_VALUE", "LAST_VALUE", "STDEV", "TRANSLATE", "NULLIF", "COALESCE", "CONCAT_WS"
        Dim pg = If(nm = "STDEV", "stddev", nm.ToLowerInvariant())
        Return $"{pg}({distinct}{args}){over}"
    End Select
    Throw New TsqlError(195, $"'{f.FunctionName.Value}' is not a recognized built-in function name.", 15)
  End Function

  ' PIVOT (AGG(x) FOR y IN ([a],[b])) AS p  =>  grouped conditional aggregates
  Private Function Pivot(p As PivotedTableReference) As String
    Dim srcCols = S.SourceColumns(p.TableReference, Me)
    Dim valCol = p.ValueColumns(0).MultiPartIdentifier.Identifiers.Last().Value
    Dim pivCol = p.PivotColumn.MultiPartIdentifier.Identifiers.Last().Value
    Dim keep = srcCols.Where(Function(c) Not c.Equals(valCol, StringComparison.OrdinalIgnoreCase) AndAlso Not c.Equals(pivCol, StringComparison.OrdinalIgnoreCase)).ToList()
    Dim agg = p.AggregateFunctionIdentifier.Identifiers.Last().Value.ToLowerInvariant()
    Dim src = E(p.TableReference)
    uid += 1
    Dim sa = "__pv" & uid
    Dim sb As New StringBuilder("(SELECT ")
    For Each k In keep : sb.Append($"{sa}.{Q(k)}, ") : Next
    Dim parts As New List(Of String)
    For Each v In p.InColumns
      Dim a = If(agg = "count", "CAST(count", If(agg = "sum", "tsql_sum", agg) & "(") & $"{If(agg = "count", "(", "")}CASE WHEN {sa}.{Q(pivCol)} = {Lit(v.Value)} THEN {sa}.{Q(valCol)} END)" & If(agg = "count", " AS integer)", "")
      parts.Add(a & " AS " & Q(v.Value))
      S.NoteSpelling(v.Value)
    Next
    sb.Append(String.Join(", ", parts))
    sb.Append($" FROM {StripAlias(p.TableReference, src)} AS {sa}")
    If keep.Count > 0 Then sb.Append(" GROUP BY " & String.Join(", ", keep.Select(Function(k) $"{sa}.{Q(k)}")))
    sb.Append(") AS " & Q(If(p.Alias?.Value, "__p" & uid)))
    Return sb.ToString()
  End Function

  Private Function StripAlias(t As TableReference, src As String) As String
    Dim d = TryCast(t, QueryDerivedTable)
    If d IsNot Nothing Then Return "(" & E(d.QueryExpression) & ")"
    Dim nt = TryCast(t, NamedTableReference)
    If nt IsNot Nothing Then Return Name(nt.SchemaObject)
    Return "(SELECT * FROM " & src & ")"
  End Function

  ' UNPIVOT (v FOR n IN (a, b)) AS u  =>  lateral VALUES
  Private Function Unpivot(p As UnpivotedTableReference) As String
    Dim srcCols = S.SourceColumns(p.TableReference, Me)
    Dim ins = p.InColumns.Select(Function(c) c.MultiPartIdentifier.Identifiers.Last().Value).ToList()
    Dim keep = srcCols.Where(Function(c) Not ins.Any(Function(i) i.Equals(c, StringComparison.OrdinalIgnoreCase))).ToList()
    uid += 1
    Dim sa = "__up" & uid
    Dim vals = String.Join(", ", ins.Select(Function(i) $"({Lit(i)}, CAST({sa}.{Q(i)} AS text))"))
    S.NoteSpelling(p.ValueColumn.Value) : S.NoteSpelling(p.PivotColumn.Value)
    ' Every unpivoted value is cast to text here, so the value column is text; SQL Server keeps
    ' the common type of the listed columns.
    Return $"(SELECT {String.Join("", keep.Select(Function(k) $"{sa}.{Q(k)}, "))}__v.n AS {Q(p.PivotColumn.Value)}, __v.v AS {Q(p.ValueColumn.Value)} " &
           $"FROM {StripAlias(p.TableReference, E(p.TableReference))} AS {sa} CROSS JOIN LATERAL (VALUES {vals}) AS __v(n, v) WHERE __v.v IS NOT NULL) AS {Q(p.Alias.Value)}"
  End Function

  ' ---- statements ----

  Public Function OutputCols(o As OutputClause) As String
    If o Is Nothing Then Return ""
    ' Dropping the inserted./deleted. prefix makes RETURNING give the row after the change, so in
    ' an UPDATE deleted.x yields the new value here, unlike SQL Server, where it yields the old
    ' one.
    Dim cols = o.SelectColumns.Select(Function(c) Text.RegularExpressions.Regex.Replace(E(c), """(inserted|deleted)""\s*\.\s*", ""))
    Return " RETURNING " & String.Join(", ", cols)
  End Function

  Public Function Insert(st As InsertStatement) As String
    Dim sp = st.InsertSpecification
    Dim sb As New StringBuilder("INSERT INTO " & E(sp.Target))
    If sp.Columns.Count > 0 Then sb.Append(" (" & String.Join(", ", sp.Columns.Select(Function(c) Q(c.MultiPartIdentifier.Identifiers.Last().Value))) & ")")
    Dim v = TryCast(sp.InsertSource, ValuesInsertSource)
    If v IsNot Nothing AndAlso v.IsDefaultValues Then
      sb.Append(" DEFAULT VALUES")
    Else
      sb.Append(" " & E(sp.InsertSource))
    End If
    sb.Append(OutputCols(sp.OutputClause))
    Return sb.ToString()
  End Function

  Private Function FindAlias(t As TableReference, nm As String) As NamedTableReference
    Dim nt = TryCast(t, NamedTableReference)
    If nt IsNot Nothing Then
      Dim a = If(nt.Alias?.Value, nt.SchemaObject.BaseIdentifier.Value)
      Return If(a.Equals(nm, StringComparison.OrdinalIgnoreCase), nt, Nothing)
    End If
    Dim j = TryCast(t, JoinTableReference)
    If j IsNot Nothing Then Return If(FindAlias(j.FirstTableReference, nm), FindAlias(j.SecondTableReference, nm))
    Return Nothing
  End Function

  Private Function TargetIn(target As TableReference, from As FromClause, ByRef table As String, ByRef ctidRef As String) As Boolean
    Dim nt = TryCast(target, NamedTableReference)
    table = If(nt IsNot Nothing, Name(nt.SchemaObject), E(target))
    If from Is Nothing OrElse nt Is Nothing Then Return False
    For Each tr In from.TableReferences
      Dim f = FindAlias(tr, nt.SchemaObject.BaseIdentifier.Value)
      If f IsNot Nothing Then
        table = Name(f.SchemaObject)
        ctidRef = Q(If(f.Alias?.Value, f.SchemaObject.BaseIdentifier.Value)) & ".ctid"
        Return True
      End If
    Next
    Return False
  End Function

  Public Function Update(st As UpdateStatement) As String
    Dim sp = st.UpdateSpecification
    Dim table As String = Nothing, ctid As String = Nothing
    Dim inFrom = TargetIn(sp.Target, sp.FromClause, table, ctid)
    Dim sets = String.Join(", ", sp.SetClauses.Select(Function(c) SetClause(c)))
    Dim sb As New StringBuilder()
    If inFrom Then
      sb.Append($"UPDATE {table} AS __t SET {sets} {E(sp.FromClause)} WHERE __t.ctid = {ctid}")
      If sp.WhereClause IsNot Nothing Then sb.Append(" AND (" & E(sp.WhereClause.SearchCondition) & ")")
    Else
      sb.Append($"UPDATE {table} SET {sets}")
      If sp.FromClause IsNot Nothing Then sb.Append(" " & E(sp.FromClause))
      If sp.WhereClause IsNot Nothing Then sb.Append(" " & E(sp.WhereClause))
    End If
    sb.Append(OutputCols(sp.OutputClause))
    Return sb.ToString()
  End Function

  Private Function SetClause(c As SetClause) As String
    Dim a = TryCast(c, AssignmentSetClause)
    If a Is Nothing OrElse a.Column Is Nothing Then Throw New TsqlError(102, "Incorrect syntax: only column assignments are supported in UPDATE.", 15)
    Dim col = Q(a.Column.MultiPartIdentifier.Identifiers.Last().Value)
    Dim v = E(a.NewValue)
    ' Other compound operators such as %=, &=, |= and ^= fall through to a plain assignment here,
    ' whereas SQL Server applies the operator.
    Select Case a.AssignmentKind
      Case AssignmentKind.AddEquals : v = $"{col} + ({v})"
      Case AssignmentKind.SubtractEquals : v = $"{col} - ({v})"
      Case AssignmentKind.MultiplyEquals : v = $"{col} * ({v})"
      Case AssignmentKind.DivideEquals : v = $"{col} / ({v})"
    End Select
    Return col & " = " & v
  End Function

  Public Function Delete(st As DeleteStatement) As String
    Dim sp = st.DeleteSpecification
    Dim table As String = Nothing, ctid As String = Nothing
    Dim inFrom = TargetIn(sp.Target, sp.FromClause, table, ctid)
    Dim sb As New StringBuilder()
    If sp.FromClause IsNot Nothing Then
      Dim usingList = String.Join(", ", sp.FromClause.TableReferences.Select(Function(t) E(t)))
      If inFrom Then
        sb.Append($"DELETE FROM {table} AS __t USING {usingList} WHERE __t.ctid = {ctid}")
        If sp.WhereClause IsNot Nothing Then sb.Append(" AND (" & E(sp.WhereClause.SearchCondition) & ")")
      Else
        sb.Append($"DELETE FROM {table} USING {usingList}")
        If sp.WhereClause IsNot Nothing Then sb.Append(" " & E(sp.WhereClause))
      End If
    Else
      sb.Append($"DELETE FROM {table}")
      If sp.WhereClause IsNot Nothing Then sb.Append(" " & E(sp.WhereClause))
    End If
    sb.Append(OutputCols(sp.OutputClause))
    Return sb.ToString()
  End Function

  ' CREATE TABLE: returns the SQL and fills the T-SQL column types (spelling, type)
  Public Function CreateTable(nm As String, def As TableDefinition, temp As Boolean, cols As List(Of (String, String))) As String
    Dim parts As New List(Of String)
    For Each c In def.ColumnDefinitions
      Dim tt = If(c.DataType Is Nothing, "int", TsqlType(c.DataType))
      Dim pg = PgTypeOf(tt)
      Dim s = Q(c.ColumnIdentifier.Value) & " "
      If c.ComputedColumnExpression IsNot Nothing Then
        s &= "text GENERATED ALWAYS AS (CAST(" & E(c.ComputedColumnExpression) & " AS text)) STORED"
        tt = "nvarchar(max)"
      Else
        s &= pg
        If pg.StartsWith("varchar") OrElse pg = "text" OrElse pg.StartsWith("char") Then s &= " COLLATE ""ci"""
        If c.IdentityOptions IsNot Nothing Then
          Dim seed = If(c.IdentityOptions.IdentitySeed IsNot Nothing, E(c.IdentityOptions.IdentitySeed).Trim(), "1")
          Dim inc = If(c.IdentityOptions.IdentityIncrement IsNot Nothing, E(c.IdentityOptions.IdentityIncrement).Trim(), "1")
          s &= $" GENERATED BY DEFAULT AS IDENTITY (START WITH {seed} INCREMENT BY {inc})"
          tt &= " identity"
        End If
      End If
      If c.DefaultConstraint IsNot Nothing Then s &= " DEFAULT " & E(c.DefaultConstraint.Expression)
      For Each k In c.Constraints
        If k.ConstraintIdentifier IsNot Nothing AndAlso Not TypeOf k Is NullableConstraintDefinition Then s &= " CONSTRAINT " & Q(k.ConstraintIdentifier.Value)
        s &= " " & ColConstraint(k)
      Next
      parts.Add(s)
      cols.Add((c.ColumnIdentifier.Value, tt))
    Next
    For Each k In def.TableConstraints
      parts.Add(TableConstraint(k, nm))
    Next
    For Each ix In def.Indexes
      If ix.Unique Then parts.Add("UNIQUE (" & String.Join(", ", ix.Columns.Select(Function(c) Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) & ")")
    Next
    Return $"CREATE {If(temp, "TEMP ", "")}TABLE {nm} ({String.Join(", ", parts)})"
  End Function

  Private Function ColConstraint(k As ConstraintDefinition) As String
    Dim nn = TryCast(k, NullableConstraintDefinition)
    If nn IsNot Nothing Then Return If(nn.Nullable, "NULL", "NOT NULL")
    Dim u = TryCast(k, UniqueConstraintDefinition)
    If u IsNot Nothing Then Return If(u.IsPrimaryKey, "PRIMARY KEY", "UNIQUE")
    Dim ch = TryCast(k, CheckConstraintDefinition)
    If ch IsNot Nothing Then Return "CHECK (" & E(ch.CheckCondition) & ")"
    Dim fk = TryCast(k, ForeignKeyConstraintDefinition)
    If fk IsNot Nothing Then Return "REFERENCES " & Name(fk.ReferenceTableName) & If(fk.ReferencedTableColumns.Count > 0, " (" & String.Join(", ", fk.ReferencedTableColumns.Select(Function(c) Q(c.Value))) & ")", "") & FkActions(fk)
    Dim d = TryCast(k, DefaultConstraintDefinition)
    If d IsNot Nothing Then Return "DEFAULT " & E(d.Expression)
    Return ""
  End Function

  Private Shared Function FkActions(fk As ForeignKeyConstraintDefinition) As String
    Dim s = ""
    ' ON DELETE SET DEFAULT and ON UPDATE SET NULL or SET DEFAULT are dropped here, so those keys
    ' get no action; SQL Server applies them.
    If fk.DeleteAction = DeleteUpdateAction.Cascade Then s &= " ON DELETE CASCADE"
    If fk.DeleteAction = DeleteUpdateAction.SetNull Then s &= " ON DELETE SET NULL"
    If fk.UpdateAction = DeleteUpdateAction.Cascade Then s &= " ON UPDATE CASCADE"
    Return s
  End Function

  Public Function TableConstraint(k As ConstraintDefinition, table As String) As String
    Dim nm = If(k.ConstraintIdentifier IsNot Nothing, "CONSTRAINT " & Q(k.ConstraintIdentifier.Value) & " ", "")
    Dim u = TryCast(k, UniqueConstraintDefinition)
    If u IsNot Nothing Then Return nm & If(u.IsPrimaryKey, "PRIMARY KEY", "UNIQUE") & " (" & String.Join(", ", u.Columns.Select(Function(c) Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) & ")"
    Dim ch = TryCast(k, CheckConstraintDefinition)
    If ch IsNot Nothing Then Return nm & "CHECK (" & E(ch.CheckCondition) & ")"
    Dim fk = TryCast(k, ForeignKeyConstraintDefinition)
    If fk IsNot Nothing Then Return nm & "FOREIGN KEY (" & String.Join(", ", fk.Columns.Select(Function(c) Q(c.Value))) & ") REFERENCES " & Name(fk.ReferenceTableName) &
        If(fk.ReferencedTableColumns.Count > 0, " (" & String.Join(", ", fk.ReferencedTableColumns.Select(Function(c) Q(c.Value))) & ")", "") & FkActions(fk)
    Return ""
  End Function
End Class
