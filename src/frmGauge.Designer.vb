Imports System.ComponentModel

Partial Class frmGauge
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmGauge))
        Me.GaugeContainer1 = New Dundas.Gauges.WinControl.GaugeContainer
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuResizeGauge = New System.Windows.Forms.MenuItem
        Me.mnuCloseGauge = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        CType(Me.GaugeContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GaugeContainer1
        '
        Me.GaugeContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GaugeContainer1.BackColor = System.Drawing.Color.White
        Me.GaugeContainer1.BackFrame.Shape = Dundas.Gauges.WinControl.BackFrameShape.Style0
        Me.GaugeContainer1.BackFrame.Style = Dundas.Gauges.WinControl.BackFrameStyle.FlatBorderless
        Me.GaugeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GaugeContainer1.Name = "GaugeContainer1"
        Me.GaugeContainer1.TabIndex = 0
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuResizeGauge, Me.mnuCloseGauge, Me.MenuItem1})
        '
        'mnuResizeGauge
        '
        Me.mnuResizeGauge.Index = 0
        Me.mnuResizeGauge.Text = "&Resize Gauge"
        '
        'mnuCloseGauge
        '
        Me.mnuCloseGauge.Index = 1
        Me.mnuCloseGauge.Text = "&Close Gauge"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Text = "-"
        '
        'frmGauge
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(703, 315)
        Me.ContextMenu = Me.ContextMenu1
        Me.Controls.Add(Me.GaugeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmGauge"
        Me.ShowInTaskbar = False
        Me.Text = "Gauge - Data "
        CType(Me.GaugeContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCloseGauge As System.Windows.Forms.MenuItem
    Friend WithEvents GaugeContainer1 As Dundas.Gauges.WinControl.GaugeContainer
    Friend WithEvents mnuResizeGauge As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
End Class
