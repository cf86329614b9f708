' Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's throws NotImplementedException
' as soon as a ChartArea is added). Only the members the form uses; it draws by handing on to
' ZedGraph: each visible area is a pane, stacked, its series drawn as lines.
Imports System.Collections.ObjectModel
Imports ZedGraph

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum IntervalAutoMode
        FixedCount
        VariableCount
    End Enum

    Public Enum ScrollBarButtonStyles
        None
        All
    End Enum

    ''' <summary>
    ''' A part of a chart; a change to what it shows repaints the chart that holds it.
    ''' </summary>
    Public Class ChartElement
        Friend Owner As Object

        Friend Sub Changed()
            If TypeOf Owner Is Chart Then
                DirectCast(Owner, Chart).Invalidate()
            ElseIf Owner IsNot Nothing Then
                DirectCast(Owner, ChartElement).Changed()
            End If
        End Sub
    End Class

    Public Class Grid
        Inherits ChartElement
        Private _enabled As Boolean

        Friend Sub New(owner As ChartElement, enabled As Boolean)
            Me.Owner = owner
            _enabled = enabled
        End Sub

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value : Changed()
            End Set
        End Property
    End Class

    Public Class AxisScrollBar
        Public Property ButtonStyle As ScrollBarButtonStyles
    End Class

    Public Class Cursor
        ''' <summary>
        ''' Both flags are only stored in this stub, so no cursor or range selection ever appears,
        ''' unlike the library's Cursor, which lets the user place a cursor or select a range when
        ''' they are set.
        ''' </summary>
        Public Property IsUserEnabled As Boolean
        Public Property IsUserSelectionEnabled As Boolean
    End Class

    Public Class Axis
        Inherits ChartElement
        Private _minimum As Double = Double.NaN
        Private _maximum As Double = Double.NaN
        Private _interval As Double

        Public ReadOnly Property MajorGrid As Grid
        Public ReadOnly Property MinorGrid As Grid
        ' The axis labels are shown while LabelStyle.Enabled is True.
        Public ReadOnly Property LabelStyle As Grid
        Public ReadOnly Property ScrollBar As New AxisScrollBar
        ''' <summary>
        ''' Stored but never read when drawing in this stub, unlike the library, where it changes
        ''' how automatic axis intervals are chosen.
        ''' </summary>
        Public Property IntervalAutoMode As IntervalAutoMode

        Friend Sub New(owner As ChartElement)
            Me.Owner = owner
            MajorGrid = New Grid(Me, True)
            MinorGrid = New Grid(Me, False)
            LabelStyle = New Grid(Me, True)
        End Sub

        ''' <summary>NaN, the default, lets the limit follow the data.</summary>
        Public Property Minimum As Double
            Get
                Return _minimum
            End Get
            Set(value As Double)
                _minimum = value : Changed()
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return _maximum
            End Get
            Set(value As Double)
                _maximum = value : Changed()
            End Set
        End Property

        ''' <summary>0, the default, lets the step follow the data.</summary>
        Public Property Interval As Double
            Get
                Return _interval
            End Get
            Set(value As Double)
                _interval = value : Changed()
            End Set
        End Property

        Friend Sub ApplyTo(target As ZedGraph.Axis)
            If Not Double.IsNaN(_minimum) Then target.Scale.Min = _minimum
            If Not Double.IsNaN(_maximum) Then target.Scale.Max = _maximum
            If _interval > 0 Then target.Scale.MajorStep = _interval
            target.MajorGrid.IsVisible = MajorGrid.Enabled
            target.MinorGrid.IsVisible = MinorGrid.Enabled
            target.Scale.IsVisible = LabelStyle.Enabled
            target.Title.IsVisible = False
        End Sub
    End Class

    Public Class ChartArea
        Inherits ChartElement
        Private _visible As Boolean = True

        Public Property Name As String
        Public ReadOnly Property AxisX As Axis
        Public ReadOnly Property AxisY As Axis
        Public ReadOnly Property CursorX As New Cursor

        Public Sub New(name As String)
            Me.Name = name
            AxisX = New Axis(Me)
            AxisY = New Axis(Me)
        End Sub

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : Changed()
            End Set
        End Property
    End Class

    Public Class DataPointCollection
        Inherits ChartElement
        Friend ReadOnly List As New PointPairList

        Friend Sub New(owner As ChartElement)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Sub AddXY(xValue As Object, yValue As Object)
            List.Add(CDbl(xValue), CDbl(yValue))
            Changed()
        End Sub

        Public Sub Clear()
            List.Clear()
            Changed()
        End Sub
    End Class

    Public Class Series
        Inherits ChartElement

        Public Property Name As String
        ''' <summary>The name of the area the series is drawn in.</summary>
        Public Property ChartArea As String
        ''' <summary>
        ''' Kept but never shown in this stub, unlike the library, which shows it as a tooltip over
        ''' each point with keywords such as #VALX filled in.
        ''' </summary>
        Public Property ToolTip As String
        Public ReadOnly Property Points As DataPointCollection

        Public Sub New(name As String)
            Me.Name = name
            Points = New DataPointCollection(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The areas or series of a chart, looked up by name as well as by index.
    ''' </summary>
    Public Class NamedCollection(Of T As ChartElement)
        Inherits Collection(Of T)
        Private ReadOnly _chart As Chart

        Friend Sub New(chart As Chart)
            _chart = chart
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each element As Object In Me
                    If element.Name = name Then Return element
                Next
                Throw New ArgumentException("No chart element is named " & name)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            item.Owner = _chart
            MyBase.InsertItem(index, item)
            _chart.Invalidate()
        End Sub
    End Class

    Public Class Chart
        Inherits Control
        Private Shared ReadOnly Colors As Color() = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Brown, Color.Teal, Color.Black}

        Public ReadOnly Property ChartAreas As NamedCollection(Of ChartArea)
        Public ReadOnly Property Series As NamedCollection(Of Series)

        Public Sub New()
            ChartAreas = New NamedCollection(Of ChartArea)(Me)
            Series = New NamedCollection(Of Series)(Me)
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim master As New MasterPane()
            master.Rect = New RectangleF(0, 0, Width, Height)
            master.Title.IsVisible = False
            master.Margin.All = 0
            master.PaneList.Clear()
            For Each area In ChartAreas
                If area.Visible Then
                    Dim pane As New GraphPane()
                    pane.Title.IsVisible = False
                    pane.Legend.IsVisible = False
                    pane.IsFontsScaled = False
                    area.AxisX.ApplyTo(pane.XAxis)
                    area.AxisY.ApplyTo(pane.YAxis)
                    For i = 0 To Series.Count - 1
                        If Series(i).ChartArea = area.Name Then
                            ' Every series is drawn as a plain line without markers, colored by
                            ' its index, whereas the library draws each series by its own chart
                            ' type and color.
                            pane.AddCurve(Series(i).Name, Series(i).Points.List, Colors(i Mod Colors.Length), SymbolType.None)
                        End If
                    Next
                    master.Add(pane)
                End If
            Next
            If master.PaneList.Count = 0 Then Return
            master.SetLayout(e.Graphics, PaneLayout.SingleColumn)
            master.AxisChange(e.Graphics)
            master.Draw(e.Graphics)
        End Sub
    End Class

End Namespace
