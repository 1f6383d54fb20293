' Stand-in for the Dundas Chart control (Dundas.Charting.WinControl), a commercial library that no
' registry serves. It keeps its chart areas, series and their points, and draws every enabled
' series of its first chart area as a line, in point order, with a legend of series names.
' LoadTemplate reads a template of its own format: <Chart BackColor="#RRGGBB" />.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Dundas.Charting.WinControl

    Public Enum BorderSkinStyle
        None
        Emboss
    End Enum

    Public Enum ChartDashStyle
        Solid
        Dash
        Dot
    End Enum

    Public Enum LegendDocking
        Top
        Bottom
        Left
        Right
    End Enum

    Public Enum ChartColorPalette
        None
        EarthTones
    End Enum

    Public Enum SeriesChartType
        Line
        FastLine
    End Enum

    Public Enum ChartValueTypes
        Auto
        [Double]
        DateTime
    End Enum

    Public Class BorderSkin
        Public Property FrameBackColor As Color
        Public Property FrameBackGradientEndColor As Color
        Public Property PageColor As Color
        Public Property SkinStyle As BorderSkinStyle
    End Class

    Public Class ChartNamedCollection(Of T As Class)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each objElement As T In Me
                    If CallByName(objElement, "Name", CallType.Get) = name Then Return objElement
                Next
                Throw New ArgumentException("No element named '" & name & "'.")
            End Get
        End Property
    End Class

    Public Class LabelStyle
        Public Property Format As String
        Public Property FontAngle As Integer
        Public Property ShowEndLabels As Boolean = True
        Public Property Font As Font
        Public Property Enabled As Boolean = True
    End Class

    Public Class Grid
        Public Property Interval As Double
        Public Property Enabled As Boolean = True
        Public Property LineStyle As ChartDashStyle
    End Class

    Public Class TickMark
        Public Property Enabled As Boolean = True
    End Class

    Public Class Axis
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public ReadOnly Property MinorGrid As New Grid With {.Enabled = False}
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MajorTickMark As New TickMark
        Public Property LabelsAutoFit As Boolean = True
        Public Property StartFromZero As Boolean = True
        Public Property LineWidth As Integer = 1
    End Class

    ''' <summary>A rectangle in percent of the chart.</summary>
    Public Class ElementPosition
        Public Property X As Single
        Public Property Y As Single
        Public Property Width As Single = 100
        Public Property Height As Single = 100

        Public Sub FromRectangleF(ByVal rc As RectangleF)
            X = rc.X : Y = rc.Y : Width = rc.Width : Height = rc.Height
        End Sub

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(X, Y, Width, Height)
        End Function
    End Class

    Public Class ChartArea
        Public Property Name As String = "Default"
        Public Property BackColor As Color = Color.White
        Public Property BorderColor As Color
        Public Property ShadowOffset As Integer
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property Position As New ElementPosition
        Public ReadOnly Property InnerPlotPosition As New ElementPosition
    End Class

    Public Class ChartAreaCollection
        Inherits ChartNamedCollection(Of ChartArea)

        Public Overloads Function Add(ByVal name As String) As ChartArea
            Dim objArea As New ChartArea With {.Name = name}
            Add(objArea)
            Return objArea
        End Function
    End Class

    Public Class Legend
        Public Property Name As String = "Default"
        Public Property Alignment As StringAlignment
        Public Property BackColor As Color
        Public Property BorderColor As Color
        Public Property Docking As LegendDocking
        Public Property DockToChartArea As String
        Public Property ShadowOffset As Integer
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
        Public Property AxisLabel As String
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>
        ''' A number X is kept as XValue; any other X (a time label) becomes the point's AxisLabel
        ''' and its XValue is its place in the series. A DBNull Y is an empty point (not drawn).
        ''' </summary>
        Public Sub AddXY(ByVal xValue As Object, ByVal yValue As Object)
            Dim objPoint As New DataPoint With {.YValues = New Double() {If(IsDBNull(yValue) OrElse yValue Is Nothing, Double.NaN, CDbl(yValue))}}
            If TypeOf xValue Is String Then
                objPoint.AxisLabel = xValue
                objPoint.XValue = Count + 1
            Else
                objPoint.XValue = CDbl(xValue)
            End If
            Add(objPoint)
        End Sub
    End Class

    Public Class Series
        Public Property Name As String
        Public Property Type As SeriesChartType = SeriesChartType.Line
        Public Property XValueType As ChartValueTypes
        Public Property YValueType As ChartValueTypes
        Public Property Enabled As Boolean = True
        Public Property ShowInLegend As Boolean = True
        Public Property Color As Color = Color.Empty
        Public Property BorderColor As Color
        Public Property ChartArea As String = "Default"
        Public ReadOnly Property Points As New DataPointCollection

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits ChartNamedCollection(Of Series)

        Public Overloads Function Add(ByVal name As String) As Series
            Dim objSeries As New Series(name)
            Add(objSeries)
            Return objSeries
        End Function
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly m_clrPalette As Color() = {Color.SaddleBrown, Color.OliveDrab, Color.DarkOrange, Color.Teal, Color.Firebrick, Color.SlateBlue}
        ''' <summary>
        ''' Repaints every 200 ms from this timer whether or not anything has changed, while the
        ''' real control repaints when its series or settings change.
        ''' </summary>
        Private WithEvents m_tmrRefresh As New Timer With {.Interval = 200, .Enabled = True}

        Public Property BorderLineColor As Color
        Public Property Palette As ChartColorPalette
        Public ReadOnly Property BorderSkin As New BorderSkin
        Public ReadOnly Property ChartAreas As New ChartAreaCollection
        Public ReadOnly Property Legends As New ChartNamedCollection(Of Legend)
        Public ReadOnly Property Series As New SeriesCollection

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub LoadTemplate(ByVal sFileName As String)
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(sFileName)
            ' Only the root's BackColor attribute is applied, and every other setting in the file
            ' is ignored, while the real LoadTemplate applies the whole appearance a template
            ' holds.
            If xmlDoc.DocumentElement.HasAttribute("BackColor") Then BackColor = ColorTranslator.FromHtml(xmlDoc.DocumentElement.GetAttribute("BackColor"))
        End Sub

        Private Sub m_tmrRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrRefresh.Tick
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_tmrRefresh.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Only the first chart area is drawn, with every series as a line whatever its Type, in a
        ''' plot with fixed margins. Axis, grid, label style, legend and border skin settings are
        ''' kept but never drawn, unlike the real control.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If ChartAreas.Count = 0 Then Return
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim rcPlot As New Rectangle(40, 30, Math.Max(ClientSize.Width - 60, 1), Math.Max(ClientSize.Height - 60, 1))
            Using brArea As New SolidBrush(ChartAreas(0).BackColor)
                g.FillRectangle(brArea, rcPlot)
            End Using
            g.DrawRectangle(Pens.Gray, rcPlot)

            Dim lstDrawn As New List(Of Series)
            For Each objSeries As Series In Series
                If objSeries.Enabled AndAlso objSeries.ChartArea = ChartAreas(0).Name Then lstDrawn.Add(objSeries)
            Next
            Dim dValues = lstDrawn.SelectMany(Function(s) s.Points).Select(Function(p) p.YValues(0)).Where(Function(d) Not Double.IsNaN(d)).ToList
            ' The Y range runs from the data's own minimum to its maximum, so StartFromZero has no
            ' effect here; empty or flat data gets a range of one.
            Dim dMin As Double = If(dValues.Count > 0, dValues.Min, 0)
            Dim dMax As Double = If(dValues.Count > 0, dValues.Max, 1)
            If dMax = dMin Then dMax = dMin + 1
            g.DrawString(dMax.ToString("G4"), Font, Brushes.Black, 2, rcPlot.Top)
            g.DrawString(dMin.ToString("G4"), Font, Brushes.Black, 2, rcPlot.Bottom - Font.Height)

            Dim fLegendX As Single = rcPlot.Left
            For i As Integer = 0 To lstDrawn.Count - 1
                Dim objSeries As Series = lstDrawn(i)
                ' Colors come from this fixed list, never from the Palette property.
                Dim clrLine As Color = If(objSeries.Color.IsEmpty, m_clrPalette(i Mod m_clrPalette.Length), objSeries.Color)
                Using penLine As New Pen(clrLine, 2), brText As New SolidBrush(clrLine)
                    Dim ptLast As PointF? = Nothing
                    For j As Integer = 0 To objSeries.Points.Count - 1
                        Dim dY As Double = objSeries.Points(j).YValues(0)
                        If Double.IsNaN(dY) Then Continue For
                        ' X positions come from the point's index, evenly spaced across the plot,
                        ' and not from its XValue as in the real line chart.
                        Dim ptNext As New PointF(CSng(rcPlot.Left + rcPlot.Width * (j + 0.5) / objSeries.Points.Count), CSng(rcPlot.Bottom - rcPlot.Height * (dY - dMin) / (dMax - dMin)))
                        If ptLast.HasValue Then g.DrawLine(penLine, ptLast.Value, ptNext)
                        ptLast = ptNext
                    Next
                    If objSeries.ShowInLegend Then
                        g.DrawString(objSeries.Name, Font, brText, fLegendX, 8)
                        fLegendX += g.MeasureString(objSeries.Name, Font).Width + 12
                    End If
                End Using
            Next
        End Sub

    End Class

End Namespace
