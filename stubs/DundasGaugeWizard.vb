' Stand-in for the Dundas gauge wizard (Dundas.Gauges.Wizard), a commercial library that no
' registry serves. It edits the gauge container it is handed: the user adds circular or linear
' gauges, each with a 0-100 scale and one pointer, and closes the wizard.
Imports Dundas.Gauges.WinControl

Namespace Dundas.Gauges.Wizard

    Public Class DundasGaugeWizardForm
        Inherits Form

        Private m_objContainer As GaugeContainer
        Private ReadOnly lstGauges As New ListBox With {.Left = 10, .Top = 10, .Width = 260, .Height = 120}
        Private WithEvents cmdAddCircular As New Button With {.Text = "Add &Circular Gauge", .Left = 10, .Top = 140, .Width = 125}
        Private WithEvents cmdAddLinear As New Button With {.Text = "Add &Linear Gauge", .Left = 145, .Top = 140, .Width = 125}
        Private WithEvents cmdFinish As New Button With {.Text = "&Finish", .Left = 145, .Top = 175, .Width = 125}

        Public Sub New()
            Text = "Gauge Wizard"
            ClientSize = New Size(280, 210)
            FormBorderStyle = FormBorderStyle.FixedDialog
            Controls.AddRange(New Control() {lstGauges, cmdAddCircular, cmdAddLinear, cmdFinish})
        End Sub

        ''' <summary>A new template (bEditing False) starts from an empty container.</summary>
        Public Sub SetGaugeControl(ByVal objContainer As GaugeContainer, ByVal bEditing As Boolean)
            m_objContainer = objContainer
            If Not bEditing Then
                objContainer.CircularGauges.Clear()
                objContainer.LinearGauges.Clear()
            End If
            ListGauges()
        End Sub

        Private Sub ListGauges()
            lstGauges.Items.Clear()
            For Each objGauge As CircularGauge In m_objContainer.CircularGauges
                lstGauges.Items.Add("Circular: " & objGauge.Name)
            Next
            For Each objGauge As LinearGauge In m_objContainer.LinearGauges
                lstGauges.Items.Add("Linear: " & objGauge.Name)
            Next
            m_objContainer.Invalidate()
        End Sub

        Private Sub cmdAddCircular_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddCircular.Click
            Dim objGauge As New CircularGauge With {.Name = "Circular" & (m_objContainer.CircularGauges.Count + 1)}
            ' Every added gauge gets one default 0 to 100 scale and one pointer, with no choice of
            ' look or range.
            objGauge.Scales.Add(New GaugeScale)
            objGauge.Pointers.Add(New CircularPointer)
            m_objContainer.CircularGauges.Add(objGauge)
            ListGauges()
        End Sub

        Private Sub cmdAddLinear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddLinear.Click
            Dim objGauge As New LinearGauge With {.Name = "Linear" & (m_objContainer.LinearGauges.Count + 1)}
            objGauge.Scales.Add(New GaugeScale)
            objGauge.Pointers.Add(New LinearPointer)
            m_objContainer.LinearGauges.Add(objGauge)
            ListGauges()
        End Sub

        Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFinish.Click
            Close()
        End Sub

    End Class

End Namespace
