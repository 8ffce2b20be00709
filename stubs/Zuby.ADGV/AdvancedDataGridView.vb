' Stand-in for Zuby.ADGV.AdvancedDataGridView of the ADGV package (not the real ADGV): header drop-downs filter and sort the bound DataView.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

Namespace Global.Zuby.ADGV

    ''' <summary>
    ''' A DataGridView whose column headers open a menu: sort ascending or descending, clear the sort or
    ''' the column's filter, and tick the column's distinct values to keep. The filter goes to the bound
    ''' BindingSource's Filter (or DataView's RowFilter), the sort to the DataView's Sort.
    ''' </summary>
    Public Class AdvancedDataGridView
        Inherits DataGridView

        ''' <summary>Raised with the new filter; a handler may change FilterString or set Cancel.</summary>
        Public Class FilterEventArgs
            Inherits EventArgs
            Public Property FilterString As String
            ''' <summary>True: the data source is not updated (only honoured when raised before the update).</summary>
            Public Property Cancel As Boolean
            Public Sub New(filterString As String)
                Me.FilterString = filterString
            End Sub
        End Class

        Public Event FilterStringChanged As EventHandler(Of FilterEventArgs)

        Private Const BlankText As String = "(Blanks)"
        Private ReadOnly _filters As New Dictionary(Of String, HashSet(Of String)) ' column -> values kept (Nothing = blank)
        Private _filterString As String = "", _sortString As String = "", _sortColumn As String, _sortDescending As Boolean
        Private _enabled, _keepOpen, _bound, _rowHeaderClicked As Boolean, _menuAt As Point
        Private ReadOnly _menu As New ContextMenuStrip()

        Public Sub New()
            ' Ticking a value keeps the menu open: its closing is cancelled, and where the toolkit hides it
            ' all the same (Mono), it is shown again.
            AddHandler _menu.ItemClicked, Sub(s, e)
                                              _keepOpen = TypeOf e.ClickedItem Is ToolStripMenuItem AndAlso DirectCast(e.ClickedItem, ToolStripMenuItem).CheckOnClick
                                              If _keepOpen Then BeginInvoke(New Action(Sub() If Not _menu.Visible Then _menu.Show(Me, _menuAt)))
                                          End Sub
            AddHandler _menu.Closing, Sub(s, e)
                                          If e.CloseReason = ToolStripDropDownCloseReason.ItemClicked AndAlso _keepOpen Then e.Cancel = True
                                          _keepOpen = False
                                      End Sub
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _menu.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        <DefaultValue(False)>
        Public Property FilterAndSortEnabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                For Each c As DataGridViewColumn In Columns
                    PrepareColumn(c)
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>True: FilterStringChanged comes before the data source gets the filter, so a handler can cancel it.</summary>
        Public Property FilterStringChangedInvokeBeforeDatasourceUpdate As Boolean = True
        ''' <summary>Kept for the designer: this stand-in raises no sort event, so the order it sets is not observable.</summary>
        Public Property SortStringChangedInvokeBeforeDatasourceUpdate As Boolean = True
        ''' <summary>Upper bound of the height of the drop-down button drawn in each header.</summary>
        Public Property MaxFilterButtonImageHeight As Integer = 23

        Public ReadOnly Property FilterString As String
            Get
                Return _filterString
            End Get
        End Property

        Public ReadOnly Property SortString As String
            Get
                Return _sortString
            End Get
        End Property

        ' ---- data source ----
        Private Function BoundView() As DataView
            Dim bs = TryCast(DataSource, BindingSource)
            If bs IsNot Nothing Then Return TryCast(bs.List, DataView)
            If TypeOf DataSource Is DataTable Then Return DirectCast(DataSource, DataTable).DefaultView
            Return TryCast(DataSource, DataView)
        End Function

        ' The filter goes to the BindingSource (or DataView), the sort to the DataView itself: Mono's
        ' BindingSource.Sort rejects bracketed names and names with spaces. Where the toolkit raises no
        ' DataBindingComplete for the reset (Mono), it is raised here so handlers restyle the rows.
        Private Sub SetSource(filter As String, sort As String)
            Dim bs = TryCast(DataSource, BindingSource), dv = BoundView()
            _bound = False
            If filter IsNot Nothing AndAlso bs IsNot Nothing Then
                bs.Filter = filter
            ElseIf filter IsNot Nothing AndAlso dv IsNot Nothing Then
                dv.RowFilter = filter
            End If
            If sort IsNot Nothing AndAlso dv IsNot Nothing Then dv.Sort = sort
            If Not _bound Then OnDataBindingComplete(New DataGridViewBindingCompleteEventArgs(ListChangedType.Reset))
        End Sub

        ' A new source keeps this grid's filter and sort only if it still carries them.
        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            Dim bs = TryCast(DataSource, BindingSource), dv = BoundView()
            If dv IsNot Nothing Then
                If If(bs IsNot Nothing, bs.Filter, dv.RowFilter) & "" <> _filterString Then _filters.Clear() : _filterString = ""
                If dv.Sort & "" <> _sortString Then _sortColumn = Nothing : _sortString = ""
            End If
            MyBase.OnDataSourceChanged(e)
        End Sub

        Private Shared Function Bracket(col As String) As String
            Return "[" & col.Replace("\", "\\").Replace("]", "\]") & "]"
        End Function

        ' The text a value is listed and filtered by; Nothing for a blank.
        Private Shared Function KeyOf(v As Object, culture As CultureInfo) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return Nothing
            Dim s = Convert.ToString(v, culture)
            Return If(s = "", Nothing, s)
        End Function

        ' e.g. ([Make] IN ('A', 'B')) AND ([Range] IS NULL OR [Range] = ''); one column can be left out.
        Private Function BuildFilter(table As DataTable, except As String) As String
            Dim parts As New List(Of String)
            For Each kv In _filters
                If kv.Key = except OrElse Not table.Columns.Contains(kv.Key) Then Continue For
                Dim col = Bracket(kv.Key), isText = table.Columns(kv.Key).DataType Is GetType(String)
                Dim ors As New List(Of String)
                Dim vals = kv.Value.Where(Function(v) v IsNot Nothing).Select(Function(v) "'" & v.Replace("'", "''") & "'").ToList()
                If vals.Count > 0 Then ors.Add(If(isText, col, "Convert(" & col & ", 'System.String')") & " IN (" & String.Join(", ", vals) & ")")
                If kv.Value.Contains(Nothing) Then ors.Add(col & " IS NULL" & If(isText, " OR " & col & " = ''", ""))
                parts.Add("(" & If(ors.Count = 0, "1 = 0", String.Join(" OR ", ors)) & ")")
            Next
            Return String.Join(" AND ", parts)
        End Function

        Private Sub ApplyFilter(table As DataTable)
            Dim e As New FilterEventArgs(BuildFilter(table, Nothing))
            Dim before = FilterStringChangedInvokeBeforeDatasourceUpdate
            _filterString = e.FilterString
            If before Then RaiseEvent FilterStringChanged(Me, e) : _filterString = If(e.FilterString, "")
            If Not (before AndAlso e.Cancel) Then SetSource(_filterString, Nothing)
            If Not before Then RaiseEvent FilterStringChanged(Me, e)
            Invalidate()
        End Sub

        Private Sub ApplySort(col As String, descending As Boolean)
            _sortColumn = col : _sortDescending = descending
            _sortString = If(col Is Nothing, "", Bracket(col) & If(descending, " DESC", " ASC"))
            SetSource(Nothing, _sortString)
            Invalidate()
        End Sub

        ' ---- columns, header button and menu ----
        Private Function ButtonSize() As Integer
            Return Math.Max(8, Math.Min(MaxFilterButtonImageHeight, ColumnHeadersHeight - 6))
        End Function

        Private Sub PrepareColumn(c As DataGridViewColumn)
            c.SortMode = If(_enabled, DataGridViewColumnSortMode.Programmatic, DataGridViewColumnSortMode.Automatic)
            c.HeaderCell.Style.Padding = New Padding(0, 0, If(_enabled, ButtonSize() + 14, 0), 0)
        End Sub

        Protected Overrides Sub OnColumnAdded(e As DataGridViewColumnEventArgs)
            MyBase.OnColumnAdded(e)
            PrepareColumn(e.Column)
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            _bound = True
        End Sub

        ' Where the toolkit raises no RowHeaderMouseClick for a click on a row header (Mono), it is raised here.
        Protected Overrides Sub OnRowHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            _rowHeaderClicked = True
            MyBase.OnRowHeaderMouseClick(e)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            _rowHeaderClicked = False
            MyBase.OnMouseClick(e)
            Dim hit = HitTest(e.X, e.Y)
            If Not _rowHeaderClicked AndAlso hit.Type = DataGridViewHitTestType.RowHeader Then OnRowHeaderMouseClick(New DataGridViewCellMouseEventArgs(-1, hit.RowIndex, e.X, e.Y, e))
        End Sub

        ' Where the toolkit keeps no dirty state for the current cell (Mono: IsCurrentCellDirty stays False and
        ' CurrentCellDirtyStateChanged never comes), a check box click sets it and raises the event, as Windows does,
        ' so a handler can commit the tick; then the cell is clean again, as Mono has it.
        Public Overrides Sub NotifyCurrentCellDirty(dirty As Boolean)
            MyBase.NotifyCurrentCellDirty(dirty)
            Dim flag = GetType(DataGridView).GetField("isCurrentCellDirty", BindingFlags.Instance Or BindingFlags.NonPublic)
            If flag Is Nothing OrElse CBool(flag.GetValue(Me)) = dirty Then Return
            flag.SetValue(Me, dirty)
            OnCurrentCellDirtyStateChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            If Not TypeOf CurrentCell Is DataGridViewCheckBoxCell OrElse IsCurrentCellDirty OrElse Equals(CurrentCell.EditedFormattedValue, CurrentCell.FormattedValue) Then Return
            NotifyCurrentCellDirty(True)
            NotifyCurrentCellDirty(False)
        End Sub

        Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If Not _enabled OrElse e.Handled OrElse e.RowIndex <> -1 OrElse e.ColumnIndex < 0 Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim n = ButtonSize(), b = e.CellBounds
            Dim box As New Rectangle(b.Right - n - 3, b.Top + (b.Height - n) \ 2, n, n)
            Dim filtered = _filters.ContainsKey(Columns(e.ColumnIndex).DataPropertyName)
            e.Graphics.FillRectangle(If(filtered, Brushes.LightSkyBlue, Brushes.WhiteSmoke), box)
            e.Graphics.DrawRectangle(Pens.Gray, box)
            e.Graphics.FillPolygon(Brushes.Black, {New Point(box.Left + n \ 4, box.Top + n \ 3), New Point(box.Right - n \ 4, box.Top + n \ 3), New Point(box.Left + n \ 2, box.Bottom - n \ 3)})
            If _sortColumn IsNot Nothing AndAlso Columns(e.ColumnIndex).DataPropertyName = _sortColumn Then ' sort arrow left of the button
                Dim x = box.Left - 10, y = box.Top + n \ 2, d = If(_sortDescending, 3, -3)
                e.Graphics.FillPolygon(Brushes.DimGray, {New Point(x, y - d), New Point(x + 8, y - d), New Point(x + 4, y + d)})
            End If
            e.Handled = True
        End Sub

        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            Dim dv = BoundView()
            If Not _enabled OrElse dv Is Nothing OrElse e.ColumnIndex < 0 Then Return
            Dim col = Columns(e.ColumnIndex).DataPropertyName
            If String.IsNullOrEmpty(col) OrElse Not dv.Table.Columns.Contains(col) Then Return
            Dim cell = GetCellDisplayRectangle(e.ColumnIndex, -1, False)
            ShowMenu(dv.Table, col, New Point(cell.Left, cell.Bottom))
        End Sub

        Private Sub ShowMenu(table As DataTable, col As String, at As Point)
            For Each old In _menu.Items.Cast(Of ToolStripItem)().ToList()
                old.Dispose()
            Next
            _menu.Items.Clear()
            _menu.Items.Add("Sort ascending", Nothing, Sub() ApplySort(col, False))
            _menu.Items.Add("Sort descending", Nothing, Sub() ApplySort(col, True))
            _menu.Items.Add("Clear sort", Nothing, Sub() ApplySort(Nothing, False)).Enabled = _sortColumn IsNot Nothing
            _menu.Items.Add("Clear filter", Nothing, Sub()
                                                         _filters.Remove(col)
                                                         ApplyFilter(table)
                                                     End Sub).Enabled = _filters.ContainsKey(col)
            _menu.Items.Add(New ToolStripSeparator())

            ' Distinct values among the rows that the other columns' filters let through, in value order, blanks last.
            Dim firsts As New Dictionary(Of String, Object), hasBlank = False
            For Each r As DataRowView In New DataView(table, BuildFilter(table, col), "", DataViewRowState.CurrentRows)
                Dim k = KeyOf(r(col), table.Locale)
                If k Is Nothing Then
                    hasBlank = True
                ElseIf Not firsts.ContainsKey(k) Then
                    firsts.Add(k, r(col))
                End If
            Next
            Dim keys = firsts.Keys.ToList()
            keys.Sort(Function(a, b) Comparer.Default.Compare(firsts(a), firsts(b)))
            If hasBlank Then keys.Add(Nothing)

            Dim kept As HashSet(Of String) = Nothing
            _filters.TryGetValue(col, kept)
            Dim all As New ToolStripMenuItem("(Select all)") With {.CheckOnClick = True, .Checked = kept Is Nothing}
            Dim items = keys.Select(Function(k) New ToolStripMenuItem(If(k, BlankText)) With {
                .CheckOnClick = True, .Tag = k, .Checked = kept Is Nothing OrElse kept.Contains(k)}).ToList()
            AddHandler all.Click, Sub() items.ForEach(Sub(i) i.Checked = all.Checked)
            items.ForEach(Sub(i) AddHandler i.Click, Sub() all.Checked = items.All(Function(x) x.Checked))
            _menu.Items.Add(all)
            _menu.Items.AddRange(items.ToArray())
            _menu.Items.Add(New ToolStripSeparator())
            _menu.Items.Add("OK", Nothing, Sub()
                                               If items.All(Function(i) i.Checked) Then
                                                   _filters.Remove(col)
                                               Else
                                                   _filters(col) = New HashSet(Of String)(items.Where(Function(i) i.Checked).Select(Function(i) CStr(i.Tag)))
                                               End If
                                               ApplyFilter(table)
                                           End Sub)
            _menuAt = at
            _menu.Show(Me, at)
        End Sub

    End Class

End Namespace
