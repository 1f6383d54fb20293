' Stand-in for the Dundas Gauge control (Dundas.Gauges.WinControl), a commercial library that no
' registry serves. It keeps the gauges, pointers and scales it is given, draws each circular gauge
' as a dial and each linear gauge as a bar with its pointers' values, and reads and writes
' templates in a format of its own:
'   <GaugeContainer BackColor="#RRGGBB">
'     <CircularGauge Name="..."><Scale Name="Default" Minimum="0" Maximum="100" /><Pointer Name="Default" /></CircularGauge>
'     <LinearGauge Name="...">...</LinearGauge>
'   </GaugeContainer>
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Dundas.Gauges.WinControl

    Public Enum BackFrameShape
        Style0
        Style1
    End Enum

    Public Enum BackFrameStyle
        None
        FlatBorderless
    End Enum

    Public Class BackFrame
        Public Property Shape As BackFrameShape
        Public Property Style As BackFrameStyle
    End Class

    Public Class NamedElement
        Public Property Name As String = "Default"
    End Class

    ''' <summary>Elements found by index or by name; an unknown name throws.</summary>
    Public Class NamedCollection(Of T As NamedElement)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each objElement As T In Me
                    If objElement.Name = name Then Return objElement
                Next
                Throw New ArgumentException("No element named '" & name & "'.")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Input values hold only a name here: they carry no value and move no pointer, unlike the real
    ''' control, where a pointer can follow an input value.
    ''' </summary>
    Public Class InputValue
        Inherits NamedElement
    End Class

    Public Class GaugeScale
        Inherits NamedElement
        Public Property Minimum As Double = 0
        Public Property Maximum As Double = 100
    End Class

    Public Class LinearPointer
        Inherits NamedElement
        Public Property Value As Double
    End Class

    Public Class CircularPointer
        Inherits NamedElement
        Public Property Value As Double
    End Class

    Public Class StateIndicator
        Inherits NamedElement
        Public Property Value As Double
    End Class

    Public Class NumericIndicator
        Inherits NamedElement
        Public Property Value As Double
    End Class

    Public Class LinearGauge
        Inherits NamedElement
        Public ReadOnly Property Scales As New NamedCollection(Of GaugeScale)
        Public ReadOnly Property Pointers As New NamedCollection(Of LinearPointer)
    End Class

    Public Class CircularGauge
        Inherits NamedElement
        Public ReadOnly Property Scales As New NamedCollection(Of GaugeScale)
        Public ReadOnly Property Pointers As New NamedCollection(Of CircularPointer)
    End Class

    Public Class GaugeSerializer
        Private ReadOnly m_objContainer As GaugeContainer

        Friend Sub New(ByVal objContainer As GaugeContainer)
            m_objContainer = objContainer
        End Sub

        ''' <summary>
        ''' Reads only the container's back color, each gauge's name, each scale's name and range,
        ''' and each pointer's name. Any other setting in the file is ignored, where the real
        ''' serializer restores the whole saved appearance.
        ''' </summary>
        Public Sub Load(ByVal sFileName As String)
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(sFileName)
            With m_objContainer
                .CircularGauges.Clear()
                .LinearGauges.Clear()
                If xmlDoc.DocumentElement.HasAttribute("BackColor") Then .BackColor = ColorTranslator.FromHtml(xmlDoc.DocumentElement.GetAttribute("BackColor"))
                For Each xmlGauge As XmlElement In xmlDoc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                    If xmlGauge.Name = "CircularGauge" Then
                        Dim objGauge As New CircularGauge With {.Name = xmlGauge.GetAttribute("Name")}
                        ReadScales(xmlGauge, objGauge.Scales)
                        For Each xmlPointer As XmlElement In xmlGauge.GetElementsByTagName("Pointer")
                            objGauge.Pointers.Add(New CircularPointer With {.Name = xmlPointer.GetAttribute("Name")})
                        Next
                        .CircularGauges.Add(objGauge)
                    ElseIf xmlGauge.Name = "LinearGauge" Then
                        Dim objGauge As New LinearGauge With {.Name = xmlGauge.GetAttribute("Name")}
                        ReadScales(xmlGauge, objGauge.Scales)
                        For Each xmlPointer As XmlElement In xmlGauge.GetElementsByTagName("Pointer")
                            objGauge.Pointers.Add(New LinearPointer With {.Name = xmlPointer.GetAttribute("Name")})
                        Next
                        .LinearGauges.Add(objGauge)
                    End If
                Next
                .Invalidate()
            End With
        End Sub

        Private Shared Sub ReadScales(ByVal xmlGauge As XmlElement, ByVal colScales As NamedCollection(Of GaugeScale))
            For Each xmlScale As XmlElement In xmlGauge.GetElementsByTagName("Scale")
                colScales.Add(New GaugeScale With {.Name = xmlScale.GetAttribute("Name"),
                    .Minimum = Double.Parse(xmlScale.GetAttribute("Minimum"), Globalization.CultureInfo.InvariantCulture),
                    .Maximum = Double.Parse(xmlScale.GetAttribute("Maximum"), Globalization.CultureInfo.InvariantCulture)})
            Next
        End Sub

        ''' <summary>
        ''' Writes only those same few settings, so pointer values and all other appearance are not
        ''' saved, unlike the real serializer.
        ''' </summary>
        Public Sub Save(ByVal sFileName As String)
            Dim xmlDoc As New XmlDocument
            Dim xmlRoot As XmlElement = xmlDoc.AppendChild(xmlDoc.CreateElement("GaugeContainer"))
            xmlRoot.SetAttribute("BackColor", ColorTranslator.ToHtml(m_objContainer.BackColor))
            For Each objGauge As CircularGauge In m_objContainer.CircularGauges
                WriteGauge(xmlRoot, "CircularGauge", objGauge.Name, objGauge.Scales, objGauge.Pointers)
            Next
            For Each objGauge As LinearGauge In m_objContainer.LinearGauges
                WriteGauge(xmlRoot, "LinearGauge", objGauge.Name, objGauge.Scales, objGauge.Pointers)
            Next
            xmlDoc.Save(sFileName)
        End Sub

        Private Shared Sub WriteGauge(ByVal xmlRoot As XmlElement, ByVal sKind As String, ByVal sName As String, ByVal colScales As IEnumerable(Of GaugeScale), ByVal colPointers As IEnumerable(Of NamedElement))
            Dim xmlGauge As XmlElement = xmlRoot.AppendChild(xmlRoot.OwnerDocument.CreateElement(sKind))
            xmlGauge.SetAttribute("Name", sName)
            For Each objScale As GaugeScale In colScales
                Dim xmlScale As XmlElement = xmlGauge.AppendChild(xmlRoot.OwnerDocument.CreateElement("Scale"))
                xmlScale.SetAttribute("Name", objScale.Name)
                xmlScale.SetAttribute("Minimum", objScale.Minimum.ToString(Globalization.CultureInfo.InvariantCulture))
                xmlScale.SetAttribute("Maximum", objScale.Maximum.ToString(Globalization.CultureInfo.InvariantCulture))
            Next
            For Each objPointer As NamedElement In colPointers
                Dim xmlPointer As XmlElement = xmlGauge.AppendChild(xmlRoot.OwnerDocument.CreateElement("Pointer"))
                xmlPointer.SetAttribute("Name", objPointer.Name)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Draws its gauges side by side. It repaints every RefreshRate seconds, or ten times a second
    ''' when RefreshRate is 0 (realtime), so pointer values set by the program show.
    ''' </summary>
    Public Class GaugeContainer
        Inherits Control
        Implements ISupportInitialize

        Private WithEvents m_tmrRefresh As New Timer With {.Interval = 100, .Enabled = True}
        Private m_dRefreshRate As Double

        ''' <summary>
        ''' The back frame, state indicators and numeric indicators are kept but never drawn here;
        ''' the real control draws them.
        ''' </summary>
        Public ReadOnly Property BackFrame As New BackFrame
        Public ReadOnly Property Values As New NamedCollection(Of InputValue)
        Public ReadOnly Property CircularGauges As New NamedCollection(Of CircularGauge)
        Public ReadOnly Property LinearGauges As New NamedCollection(Of LinearGauge)
        Public ReadOnly Property StateIndicators As New NamedCollection(Of StateIndicator)
        Public ReadOnly Property NumericIndicators As New NamedCollection(Of NumericIndicator)
        Public ReadOnly Property Serializer As GaugeSerializer

        Public Sub New()
            Serializer = New GaugeSerializer(Me)
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property RefreshRate As Double
            Get
                Return m_dRefreshRate
            End Get
            Set(ByVal value As Double)
                m_dRefreshRate = value
                m_tmrRefresh.Interval = If(value > 0, CInt(value * 1000), 100)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Sub m_tmrRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrRefresh.Tick
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_tmrRefresh.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Gauges are laid out side by side in equal-width cells with a fixed look, while the real
        ''' control places and styles each gauge by its own settings.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim iCount As Integer = CircularGauges.Count + LinearGauges.Count
            If iCount = 0 Then Return
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Dim iCell As Integer = Math.Max(ClientSize.Width \ iCount, 1)
            Dim iIndex As Integer = 0
            For Each objGauge As CircularGauge In CircularGauges
                DrawDial(e.Graphics, New Rectangle(iIndex * iCell, 0, iCell, ClientSize.Height), objGauge)
                iIndex += 1
            Next
            For Each objGauge As LinearGauge In LinearGauges
                DrawBar(e.Graphics, New Rectangle(iIndex * iCell, 0, iCell, ClientSize.Height), objGauge)
                iIndex += 1
            Next
        End Sub

        ''' <summary>The share of the first scale's range that dValue reaches, 0 to 1.</summary>
        Private Shared Function Fraction(ByVal colScales As NamedCollection(Of GaugeScale), ByVal dValue As Double) As Double
            ' Every pointer is measured against the gauge's first scale, where the real control
            ' uses the scale that each pointer names.
            If colScales.Count = 0 OrElse colScales(0).Maximum = colScales(0).Minimum Then Return 0
            Return Math.Max(0, Math.Min(1, (dValue - colScales(0).Minimum) / (colScales(0).Maximum - colScales(0).Minimum)))
        End Function

        Private Shared Function Caption(ByVal sGauge As String, ByVal colScales As NamedCollection(Of GaugeScale), ByVal colPointerLines As IEnumerable(Of String)) As String
            Dim sText As String = sGauge
            If colScales.Count > 0 Then sText &= " (" & colScales(0).Minimum & " - " & colScales(0).Maximum & ")"
            Return sText & vbCrLf & String.Join(vbCrLf, colPointerLines)
        End Function

        Private Sub DrawDial(ByVal g As Graphics, ByVal rcCell As Rectangle, ByVal objGauge As CircularGauge)
            Dim iSize As Integer = Math.Max(Math.Min(rcCell.Width, rcCell.Height - 40) - 10, 10)
            Dim rcDial As New Rectangle(rcCell.X + (rcCell.Width - iSize) \ 2, rcCell.Y + 5, iSize, iSize)
            g.FillEllipse(Brushes.WhiteSmoke, rcDial)
            g.DrawEllipse(Pens.DimGray, rcDial)
            Dim ptCentre As New PointF(rcDial.X + iSize / 2.0F, rcDial.Y + iSize / 2.0F)
            Using penScale As New Pen(Color.SteelBlue, 3)
                g.DrawArc(penScale, Rectangle.Inflate(rcDial, -8, -8), 135, 270)
            End Using
            For Each objPointer As CircularPointer In objGauge.Pointers
                Dim dAngle As Double = (135 + 270 * Fraction(objGauge.Scales, objPointer.Value)) * Math.PI / 180
                Using penNeedle As New Pen(Color.Firebrick, 3)
                    g.DrawLine(penNeedle, ptCentre, New PointF(CSng(ptCentre.X + Math.Cos(dAngle) * iSize * 0.42), CSng(ptCentre.Y + Math.Sin(dAngle) * iSize * 0.42)))
                End Using
            Next
            g.DrawString(Caption(objGauge.Name, objGauge.Scales, objGauge.Pointers.Select(Function(p) p.Name & ": " & p.Value)), Font, Brushes.Black, New RectangleF(rcCell.X, rcDial.Bottom, rcCell.Width, rcCell.Bottom - rcDial.Bottom), New StringFormat With {.Alignment = StringAlignment.Center})
        End Sub

        Private Sub DrawBar(ByVal g As Graphics, ByVal rcCell As Rectangle, ByVal objGauge As LinearGauge)
            Dim rcBar As New Rectangle(rcCell.X + 10, rcCell.Y + 10, Math.Max(rcCell.Width - 20, 1), 24)
            g.FillRectangle(Brushes.WhiteSmoke, rcBar)
            For Each objPointer As LinearPointer In objGauge.Pointers
                g.FillRectangle(Brushes.SteelBlue, New RectangleF(rcBar.X, rcBar.Y, CSng(rcBar.Width * Fraction(objGauge.Scales, objPointer.Value)), rcBar.Height))
            Next
            g.DrawRectangle(Pens.DimGray, rcBar)
            g.DrawString(Caption(objGauge.Name, objGauge.Scales, objGauge.Pointers.Select(Function(p) p.Name & ": " & p.Value)), Font, Brushes.Black, New RectangleF(rcCell.X, rcBar.Bottom + 4, rcCell.Width, rcCell.Bottom - rcBar.Bottom - 4), New StringFormat With {.Alignment = StringAlignment.Center})
        End Sub

    End Class

End Namespace
