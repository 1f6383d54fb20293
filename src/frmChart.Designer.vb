Partial Class frmChart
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

    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Chart2 As Dundas.Charting.WinControl.Chart
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Chart1 As Dundas.Charting.WinControl.Chart

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim ChartArea1 As Dundas.Charting.WinControl.ChartArea = New Dundas.Charting.WinControl.ChartArea
        Dim ChartArea2 As Dundas.Charting.WinControl.ChartArea
        Dim Legend1 As Dundas.Charting.WinControl.Legend = New Dundas.Charting.WinControl.Legend
        ChartArea2 = New Dundas.Charting.WinControl.ChartArea
        Dim Legend2 As Dundas.Charting.WinControl.Legend = New Dundas.Charting.WinControl.Legend
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmChart))
        Me.Chart1 = New Dundas.Charting.WinControl.Chart
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.Chart2 = New Dundas.Charting.WinControl.Chart
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Chart2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Chart1
        '
        Me.Chart1.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.Chart1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Chart1.BorderLineColor = System.Drawing.Color.LightSlateGray
        Me.Chart1.BorderSkin.FrameBackColor = System.Drawing.Color.SteelBlue
        Me.Chart1.BorderSkin.FrameBackGradientEndColor = System.Drawing.Color.LightBlue
        Me.Chart1.BorderSkin.PageColor = System.Drawing.SystemColors.Control
        Me.Chart1.BorderSkin.SkinStyle = Dundas.Charting.WinControl.BorderSkinStyle.Emboss
        ChartArea1.BackColor = System.Drawing.Color.Lavender
        ChartArea1.BorderColor = System.Drawing.Color.Empty
        ChartArea1.Name = "Default"
        ChartArea1.ShadowOffset = 2
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Me.Chart1.ContextMenu = Me.ContextMenu1
        Legend1.Alignment = System.Drawing.StringAlignment.Far
        Legend1.BackColor = System.Drawing.Color.Lavender
        Legend1.BorderColor = System.Drawing.Color.Gray
        Legend1.Docking = Dundas.Charting.WinControl.LegendDocking.Top
        Legend1.DockToChartArea = "Default"
        Legend1.Name = "Default"
        Legend1.ShadowOffset = 2
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Palette = Dundas.Charting.WinControl.ChartColorPalette.EarthTones
        Me.Chart1.Size = New System.Drawing.Size(742, 516)
        Me.Chart1.TabIndex = 0
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem3})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Select DataItems..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'Chart2
        '
        Me.Chart2.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.Chart2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Chart2.BorderLineColor = System.Drawing.Color.LightSlateGray
        Me.Chart2.BorderSkin.FrameBackColor = System.Drawing.Color.SteelBlue
        Me.Chart2.BorderSkin.FrameBackGradientEndColor = System.Drawing.Color.LightBlue
        Me.Chart2.BorderSkin.PageColor = System.Drawing.SystemColors.Control
        Me.Chart2.BorderSkin.SkinStyle = Dundas.Charting.WinControl.BorderSkinStyle.Emboss
        ChartArea2.BackColor = System.Drawing.Color.Lavender
        ChartArea2.BorderColor = System.Drawing.Color.Empty
        ChartArea2.Name = "Default"
        ChartArea2.ShadowOffset = 2
        Me.Chart2.ChartAreas.Add(ChartArea2)
        Me.Chart2.ContextMenu = Me.ContextMenu1
        Legend2.Alignment = System.Drawing.StringAlignment.Far
        Legend2.BackColor = System.Drawing.Color.Lavender
        Legend2.BorderColor = System.Drawing.Color.Gray
        Legend2.Docking = Dundas.Charting.WinControl.LegendDocking.Top
        Legend2.DockToChartArea = "Default"
        Legend2.Name = "Default"
        Legend2.ShadowOffset = 2
        Me.Chart2.Legends.Add(Legend2)
        Me.Chart2.Location = New System.Drawing.Point(0, 0)
        Me.Chart2.Name = "Chart2"
        Me.Chart2.Palette = Dundas.Charting.WinControl.ChartColorPalette.EarthTones
        Me.Chart2.Size = New System.Drawing.Size(582, 516)
        Me.Chart2.TabIndex = 0
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "New:"
        '
        'frmChart
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(742, 516)
        Me.Controls.Add(Me.Chart1)
        Me.Controls.Add(Me.Chart2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChart"
        Me.Text = "EvteTo Graph (In Development) - Right-click the graph to add or remove data it" & _
        "ems."
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Chart2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
