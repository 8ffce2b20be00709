' Stand-in for the System.Windows.Forms.DataVisualization chart elements (not the real ones): only the members VehicleStats uses.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Globalization

Namespace Global.System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartColorPalette
        None
        Bright
        BrightPastel
    End Enum

    ''' <summary>Every series is drawn as columns.</summary>
    Public Enum SeriesChartType
        Column
    End Enum

    Public Enum ChartValueType
        Auto
        Int32
        [String]
    End Enum

    Public Enum Docking
        Top
        Right
        Bottom
        Left
    End Enum

    Public Enum ChartDashStyle
        NotSet
        Dash
        DashDot
        DashDotDot
        Dot
        Solid
    End Enum

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    ''' <summary>A list of elements that also finds an element by its name and repaints its chart when changed.</summary>
    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)
        Private ReadOnly _owner As Control

        Friend Sub New(owner As Control)
            _owner = owner
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each e As T In Me
                    If e.Name = name Then Return e
                Next
                Throw New ArgumentException("No chart element named '" & name & "'.", NameOf(name))
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            _owner.Invalidate()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            _owner.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _owner.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _owner.Invalidate()
        End Sub
    End Class

    Public Class Title
        Inherits ChartNamedElement
        Public Property Text As String = ""

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class Legend
        Inherits ChartNamedElement
        Public Property Docking As Docking = Docking.Right
        Public Property Alignment As StringAlignment = StringAlignment.Near
        Public Property IsDockedInsideChartArea As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>Position of a chart area in percent of the plotting space; Auto until a value is set.</summary>
    Public Class ElementPosition
        Private _x, _y, _width, _height As Single
        Public Property Auto As Boolean = True

        Public Property X As Single
            Get
                Return _x
            End Get
            Set(value As Single)
                _x = value : Auto = False
            End Set
        End Property

        Public Property Y As Single
            Get
                Return _y
            End Get
            Set(value As Single)
                _y = value : Auto = False
            End Set
        End Property

        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                _width = value : Auto = False
            End Set
        End Property

        Public Property Height As Single
            Get
                Return _height
            End Get
            Set(value As Single)
                _height = value : Auto = False
            End Set
        End Property
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineDashStyle As ChartDashStyle = ChartDashStyle.Solid
    End Class

    Public Class LabelStyle
        Public Property Angle As Integer
    End Class

    Public Class Axis
        ''' <summary>Label step in categories (0 = as room allows).</summary>
        Public Property Interval As Double
        Public Property Title As String = ""
        Public Property TitleForeColor As Color = Color.Black
        Public ReadOnly Property MajorGrid As New Grid()
        Public ReadOnly Property LabelStyle As New LabelStyle()
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        Public ReadOnly Property Position As New ElementPosition()
        ''' <summary>Name of the area whose plot left and width this one copies.</summary>
        Public Property AlignWithChartArea As String = ""

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        ''' <summary>
        ''' YValues starts as Nothing here, whereas a new real DataPoint already holds one Y value
        ''' of 0. The painting code reads YValues.Length, so a point added by hand must get its
        ''' values before the chart paints; AddXY always sets them.
        ''' </summary>
        Public Property YValues As Double()
        Public Property AxisLabel As String = ""
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>A String X becomes the point's axis label (a category); other X values are numbers.</summary>
        Public Function AddXY(xValue As Object, ParamArray yValue As Object()) As Integer
            Dim p As New DataPoint With {.YValues = Array.ConvertAll(yValue, Function(v) Convert.ToDouble(v, CultureInfo.InvariantCulture))}
            If TypeOf xValue Is String Then
                p.AxisLabel = CStr(xValue)
                p.XValue = Count + 1
            Else
                p.XValue = Convert.ToDouble(xValue, CultureInfo.InvariantCulture)
            End If
            Add(p)
            Return Count - 1
        End Function
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property IsValueShownAsLabel As Boolean
        ''' <summary>
        ''' XValueType and YValueType are only stored, and the painting code never reads them: AddXY
        ''' alone decides whether an X value is a category label or a number. The real Series uses
        ''' these properties to interpret and format its values.
        ''' </summary>
        Public Property XValueType As ChartValueType
        Public Property YValueType As ChartValueType
        ''' <summary>Kept only; no tooltips are shown.</summary>
        Public Property ToolTip As String = ""
        Public ReadOnly Property Points As New DataPointCollection()

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
