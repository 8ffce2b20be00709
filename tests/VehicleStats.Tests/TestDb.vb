Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared by the tests that reach the database through the SQL Server stand-in (started by tests/run.sh).
''' </summary>
Public Module TestDb
    ''' <summary>Mono's settings provider does not read a test assembly's config, so the program's settings get its connection string here.</summary>
    Public Sub UseTestConfiguration()
        VehicleStats.My.MySettings.Default("VehicleStatsConnectionString") =
            ConfigurationManager.ConnectionStrings("VehicleStats.My.MySettings.VehicleStatsConnectionString").ConnectionString
        WorkingModule.LoggingCommandsAndActionsDictionary = WorkingModule.GetColumnMaxLengths("[LoggingCommandsAndActions]")
    End Sub

    ''' <summary>The program's connection string, as UseTestConfiguration set it.</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return VehicleStats.My.MySettings.Default.VehicleStatsConnectionString
        End Get
    End Property

    ''' <summary>Runs sql with the values as @p0, @p1 …</summary>
    Public Function Query(sql As String, ParamArray values As Object()) As DataTable
        Using Connection As New SqlConnection(ConnectionString), Command As New SqlCommand(sql, Connection)
            For i As Integer = 0 To values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim Result As New DataTable
            Connection.Open()
            Result.Load(Command.ExecuteReader())
            Return Result
        End Using
    End Function

    ''' <summary>Loads reformatted ministry lines ($-separated, as the import writes them) into DailyTax; returns their ImportedFromFile.</summary>
    Public Function ImportReformattedLines(fileName As String, ParamArray lines As String()) As String
        Dim FilePath As String = Path.Combine(Path.GetTempPath(), fileName)
        File.WriteAllLines(FilePath, lines, Encoding.GetEncoding(1253))
        Assert.True(WorkingModule.SqlBulkCopyDataToSQL("[DailyTax]", WorkingModule.LoadNewVehiclesFromCSV(FilePath)))
        Return fileName.ToUpper
    End Function
End Module

''' <summary>Reaches the forms' private members the way their own event handlers do.</summary>
Public Module FormAccess
    Private Const Members As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, Members).Invoke(target, args)
    End Function

    Public Sub SetPrivate(target As Object, name As String, value As Object)
        target.GetType().GetField(name, Members).SetValue(target, value)
    End Sub

    Public Function GetPrivateField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Public Function GetPrivateProperty(target As Object, name As String) As Object
        Return target.GetType().GetProperty(name, Members).GetValue(target)
    End Function

    ''' <summary>A left click at a point of the control, through its window messages as the toolkit delivers a user's click.</summary>
    Public Sub ClickAt(target As Control, at As Drawing.Point)
        For Each Msg As Integer In {&H201, &H202} ' WM_LBUTTONDOWN, WM_LBUTTONUP
            GetType(Control).GetMethod("WndProc", Members).Invoke(target, {Message.Create(target.Handle, Msg, New IntPtr(If(Msg = &H201, 1, 0)), New IntPtr((at.Y << 16) Or at.X))})
        Next
    End Sub

    ''' <summary>Clicks the middle of a grid cell; column -1 is the row's header.</summary>
    Public Sub ClickCell(grid As DataGridView, column As Integer, row As Integer)
        Dim Cell As Drawing.Rectangle = grid.GetCellDisplayRectangle(column, row, False)
        ClickAt(grid, New Drawing.Point(Cell.X + Cell.Width \ 2, Cell.Y + Cell.Height \ 2))
    End Sub
End Module

''' <summary>Answers the program's modal dialogs as a user would: OK/Yes on message boxes (Cancel/No once Cancel is set), the next of the given files in file dialogs; Seen keeps each box's title and each file dialog's folder.</summary>
Public NotInheritable Class UserAnswers
    Implements IDisposable
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Private ReadOnly Ticker As New System.Windows.Forms.Timer With {.Interval = 100}
    Private ReadOnly FilesToPick As Queue(Of String)
    Public Answered As Integer
    Public Cancel As Boolean
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ParamArray filesToPick As String())
        Me.FilesToPick = New Queue(Of String)(filesToPick)
        AddHandler Ticker.Tick, AddressOf Answer
        Ticker.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
            ' With no file left to pick, a file or folder dialog is answered by its first button, Cancel.
            If Dialog.GetType().Name = "DialogForm" AndAlso FilesToPick.Count > 0 Then
                Dim Picker As Object = Dialog.GetType().GetField("owner", Members).GetValue(Dialog)
                Seen.Add(CType(Picker, FileDialog).InitialDirectory)
                CType(GetType(FileDialog).GetField("fileNameComboBox", Members).GetValue(Picker), ComboBox).Text = FilesToPick.Dequeue()
                Dialog.AcceptButton.PerformClick()
            Else
                Seen.Add(Dialog.Text)
                Dim Buttons = Dialog.Controls.OfType(Of Button)()
                Dim Pressed As Button = If(Cancel, Buttons.Last(), Buttons.First())
                Pressed.PerformClick()
            End If
            Answered += 1
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
