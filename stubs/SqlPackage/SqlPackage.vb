' Stand-in for Microsoft's SqlPackage (not SqlPackage): /Action:Export writes a zip with model.xml and Data/<schema>.<table>.tsv per table.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' Parses /Name:value arguments, mapping short aliases to long names and collecting /p:Key=Value
''' into a separate property map. For Export it opens one SqlConnection, using a SQL login when a
''' user is given and integrated security otherwise. Export writes each base table outside the sys,
''' information_schema and pg_catalog schemas as its own zip entry, then writes model.xml last.
''' Messages go to the console and, with /DiagnosticsFile, to a timestamped log. A failure deletes
''' the partial target file and returns 1, and bad arguments return 2.
''' </summary>
Module SqlPackage

    Private ReadOnly Aliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"a", "Action"}, {"ssn", "SourceServerName"}, {"sdn", "SourceDatabaseName"}, {"su", "SourceUser"},
        {"sp", "SourcePassword"}, {"tf", "TargetFile"}, {"df", "DiagnosticsFile"}}

    Private Log As StreamWriter

    Function Main(args As String()) As Integer
        Dim opt As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim props As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a In args
            Dim colon = a.IndexOf(":"c)
            If Not (a.StartsWith("/") OrElse a.StartsWith("-")) OrElse colon < 2 Then Return Fail("Unrecognised argument: " & a, 2)
            Dim name = a.Substring(1, colon - 1), value = a.Substring(colon + 1).Trim(""""c)
            If name.Equals("p", StringComparison.OrdinalIgnoreCase) Then
                Dim eq = value.IndexOf("="c)
                If eq > 0 Then props(value.Substring(0, eq)) = value.Substring(eq + 1)
            Else
                opt(If(Aliases.ContainsKey(name), Aliases(name), name)) = value
            End If
        Next

        Dim action As String = Nothing
        opt.TryGetValue("Action", action)
        If Not String.Equals(action, "Export", StringComparison.OrdinalIgnoreCase) Then
            Return Fail("Action '" & action & "' is not supported by this stand-in (only Export).", 2)
        End If
        For Each req In {"SourceServerName", "SourceDatabaseName", "TargetFile"}
            If Not opt.ContainsKey(req) OrElse opt(req) = "" Then Return Fail("Missing /" & req & ".", 2)
        Next

        Dim target = Path.GetFullPath(opt("TargetFile"))
        Try
            If opt.ContainsKey("DiagnosticsFile") AndAlso opt("DiagnosticsFile") <> "" Then
                Log = New StreamWriter(opt("DiagnosticsFile"), False, New UTF8Encoding(False)) With {.AutoFlush = True}
            End If
            Dim timeout As Integer = 30
            If props.ContainsKey("CommandTimeout") Then Integer.TryParse(props("CommandTimeout"), timeout)

            Dim csb As New SqlConnectionStringBuilder With {.DataSource = opt("SourceServerName"), .InitialCatalog = opt("SourceDatabaseName")}
            If opt.ContainsKey("SourceUser") Then
                csb.UserID = opt("SourceUser")
                csb.Password = If(opt.ContainsKey("SourcePassword"), opt("SourcePassword"), "")
            Else
                csb.IntegratedSecurity = True
            End If
            Say("Connecting to database '" & csb.InitialCatalog & "' on server '" & csb.DataSource & "'.")
            Dim tables = 0
            Using cn As New SqlConnection(csb.ConnectionString)
                cn.Open()
                Dim dir = Path.GetDirectoryName(target)
                If dir <> "" Then Directory.CreateDirectory(dir)
                Using fs As New FileStream(target, FileMode.Create), zip As New ZipArchive(fs, ZipArchiveMode.Create)
                    tables = Export(cn, csb.InitialCatalog, zip, timeout)
                End Using
            End Using
            Say("Successfully exported database and saved it to file '" & target & "' (" & tables & " tables).")
            Return 0
        Catch ex As Exception
            Try
                If File.Exists(target) Then File.Delete(target)
            Catch
            End Try
            Return Fail("*** Could not export database." & vbLf & ex.Message, 1)
        Finally
            If Log IsNot Nothing Then Log.Dispose()
        End Try
    End Function

    Private Function Export(cn As SqlConnection, db As String, zip As ZipArchive, timeout As Integer) As Integer
        Dim tables As New List(Of String())
        Using cmd As New SqlCommand("SELECT TABLE_SCHEMA, TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = @type ORDER BY TABLE_SCHEMA, TABLE_NAME", cn)
            cmd.CommandTimeout = timeout
            cmd.Parameters.AddWithValue("@type", "BASE TABLE")
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim s = r.GetString(0)
                    ' A back end that lists its catalogue tables here (PostgreSQL does) is not part of the database.
                    If Not {"sys", "information_schema", "pg_catalog"}.Contains(s.ToLowerInvariant()) Then tables.Add({s, r.GetString(1)})
                End While
            End Using
        End Using

        ' model.xml records only tables and their columns (name, data type, nullability), whereas
        ' SqlPackage's model also holds views, procedures, keys and other schema objects.
        Dim model As New XElement("Model")
        For Each t In tables
            Dim el As New XElement("Element", New XAttribute("Type", "SqlTable"), New XAttribute("Name", Quote(t(0)) & "." & Quote(t(1))))
            Using cmd As New SqlCommand("SELECT COLUMN_NAME, DATA_TYPE, IS_NULLABLE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = @s AND TABLE_NAME = @t ORDER BY ORDINAL_POSITION", cn)
                cmd.CommandTimeout = timeout
                cmd.Parameters.AddWithValue("@s", t(0))
                cmd.Parameters.AddWithValue("@t", t(1))
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        el.Add(New XElement("Column", New XAttribute("Name", r(0).ToString()), New XAttribute("Type", r(1).ToString()),
                                            New XAttribute("Nullable", r(2).ToString())))
                    End While
                End Using
            End Using
            model.Add(el)

            Say("Processing Table '" & Quote(t(0)) & "." & Quote(t(1)) & "'.")
            Dim rows = 0
            Using cmd As New SqlCommand("SELECT * FROM " & Quote(t(0)) & "." & Quote(t(1)), cn)
                cmd.CommandTimeout = timeout
                Using r = cmd.ExecuteReader(), w As New StreamWriter(zip.CreateEntry("Data/" & t(0) & "." & t(1) & ".tsv").Open(), New UTF8Encoding(False))
                    Dim names(r.FieldCount - 1) As String
                    For i = 0 To r.FieldCount - 1 : names(i) = Cell(r.GetName(i)) : Next
                    w.Write(String.Join(vbTab, names) & vbLf)
                    While r.Read()
                        Dim vals(r.FieldCount - 1) As String
                        For i = 0 To r.FieldCount - 1 : vals(i) = Cell(r.GetValue(i)) : Next
                        w.Write(String.Join(vbTab, vals) & vbLf)
                        rows += 1
                    End While
                End Using
            End Using
            Diag("  " & rows & " rows")
        Next

        Dim doc As New XDocument(New XElement("DataSchemaModel", New XAttribute("DatabaseName", db), model))
        Using s = zip.CreateEntry("model.xml").Open()
            doc.Save(s)
        End Using
        Return tables.Count
    End Function

    ' One TSV cell: NULL as \N; backslash, tab, CR and LF escaped; invariant culture.
    Private Function Cell(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return "\N"
        Dim s As String
        If TypeOf v Is Byte() Then
            s = "0x" & BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "")
        ElseIf TypeOf v Is DateTime Then
            s = DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture)
        Else
            s = Convert.ToString(v, CultureInfo.InvariantCulture)
        End If
        Return s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Private Function Quote(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    Private Sub Say(msg As String)
        Console.WriteLine(msg)
        Diag(msg)
    End Sub

    Private Sub Diag(msg As String)
        If Log IsNot Nothing Then Log.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & msg)
    End Sub

    Private Function Fail(msg As String, code As Integer) As Integer
        Console.Error.WriteLine(msg)
        Diag("ERROR " & msg)
        Return code
    End Function

End Module
