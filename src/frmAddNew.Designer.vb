Partial Public Class frmAddNew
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
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboTemplates As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCreateNewTemplate As System.Windows.Forms.LinkLabel
    Friend WithEvents groupboxTemplatePreview As System.Windows.Forms.GroupBox
    Friend WithEvents cmdEditTemplate As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents txtZoom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdOpenFolder As System.Windows.Forms.LinkLabel
    Friend WithEvents GaugeContainer1 As Dundas.Gauges.WinControl.GaugeContainer
    Friend WithEvents txtRefreshRate As System.Windows.Forms.TextBox
    Friend WithEvents lblRefreshRate As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Input1 As Dundas.Gauges.WinControl.InputValue = New Dundas.Gauges.WinControl.InputValue
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAddNew))
        Me.cboTemplates = New System.Windows.Forms.ComboBox
        Me.lblTemplate = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdCreateNewTemplate = New System.Windows.Forms.LinkLabel
        Me.groupboxTemplatePreview = New System.Windows.Forms.GroupBox
        Me.GaugeContainer1 = New Dundas.Gauges.WinControl.GaugeContainer
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.cmdEditTemplate = New System.Windows.Forms.LinkLabel
        Me.cmdOpenFolder = New System.Windows.Forms.LinkLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtZoom = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtRefreshRate = New System.Windows.Forms.TextBox
        Me.lblRefreshRate = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.groupboxTemplatePreview.SuspendLayout()
        CType(Me.GaugeContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cboTemplates
        '
        Me.cboTemplates.ItemHeight = 13
        Me.cboTemplates.Location = New System.Drawing.Point(9, 24)
        Me.cboTemplates.MaxDropDownItems = 25
        Me.cboTemplates.Name = "cboTemplates"
        Me.cboTemplates.Size = New System.Drawing.Size(256, 21)
        Me.cboTemplates.TabIndex = 0
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(6, 6)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(139, 21)
        Me.lblTemplate.TabIndex = 3
        Me.lblTemplate.Text = "Select a Saved Template:"
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(6, 425)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(380, 24)
        Me.cmdAdd.TabIndex = 6
        Me.cmdAdd.Text = "Create &New Widget"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(390, 425)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 24)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Close"
        '
        'cmdCreateNewTemplate
        '
        Me.cmdCreateNewTemplate.Location = New System.Drawing.Point(137, 48)
        Me.cmdCreateNewTemplate.Name = "cmdCreateNewTemplate"
        Me.cmdCreateNewTemplate.Size = New System.Drawing.Size(129, 16)
        Me.cmdCreateNewTemplate.TabIndex = 8
        Me.cmdCreateNewTemplate.TabStop = True
        Me.cmdCreateNewTemplate.Text = "Create New Template"
        Me.cmdCreateNewTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'groupboxTemplatePreview
        '
        Me.groupboxTemplatePreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupboxTemplatePreview.BackColor = System.Drawing.SystemColors.Control
        Me.groupboxTemplatePreview.Controls.Add(Me.GaugeContainer1)
        Me.groupboxTemplatePreview.Location = New System.Drawing.Point(7, 68)
        Me.groupboxTemplatePreview.Name = "groupboxTemplatePreview"
        Me.groupboxTemplatePreview.Size = New System.Drawing.Size(479, 352)
        Me.groupboxTemplatePreview.TabIndex = 9
        Me.groupboxTemplatePreview.TabStop = False
        Me.groupboxTemplatePreview.Text = "Template Preview - Right-click to set Data Items:"
        '
        'GaugeContainer1
        '
        Me.GaugeContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GaugeContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.GaugeContainer1.BackFrame.Shape = CType(1, Dundas.Gauges.WinControl.BackFrameShape)
        Me.GaugeContainer1.BackFrame.Style = CType(0, Dundas.Gauges.WinControl.BackFrameStyle)
        Me.GaugeContainer1.ContextMenu = Me.ContextMenu1
        Me.GaugeContainer1.Location = New System.Drawing.Point(6, 15)
        Me.GaugeContainer1.Name = "GaugeContainer1"
        Me.GaugeContainer1.Size = New System.Drawing.Size(462, 327)
        Me.GaugeContainer1.TabIndex = 1
        Input1.Name = "Default"
        Me.GaugeContainer1.Values.Add(Input1)
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Select a Template first..."
        '
        'cmdEditTemplate
        '
        Me.cmdEditTemplate.Location = New System.Drawing.Point(72, 48)
        Me.cmdEditTemplate.Name = "cmdEditTemplate"
        Me.cmdEditTemplate.Size = New System.Drawing.Size(76, 15)
        Me.cmdEditTemplate.TabIndex = 10
        Me.cmdEditTemplate.TabStop = True
        Me.cmdEditTemplate.Text = "Edit Template"
        Me.cmdEditTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdOpenFolder
        '
        Me.cmdOpenFolder.Location = New System.Drawing.Point(8, 49)
        Me.cmdOpenFolder.Name = "cmdOpenFolder"
        Me.cmdOpenFolder.Size = New System.Drawing.Size(69, 13)
        Me.cmdOpenFolder.TabIndex = 12
        Me.cmdOpenFolder.TabStop = True
        Me.cmdOpenFolder.Text = "Open Folder"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(401, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 17)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Zoom"
        Me.Label1.Visible = False
        '
        'txtZoom
        '
        Me.txtZoom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtZoom.Location = New System.Drawing.Point(404, 17)
        Me.txtZoom.Name = "txtZoom"
        Me.txtZoom.Size = New System.Drawing.Size(38, 20)
        Me.txtZoom.TabIndex = 18
        Me.txtZoom.Text = "100"
        Me.txtZoom.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(448, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 17)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "%"
        Me.Label2.Visible = False
        '
        'txtRefreshRate
        '
        Me.txtRefreshRate.Location = New System.Drawing.Point(288, 26)
        Me.txtRefreshRate.Name = "txtRefreshRate"
        Me.txtRefreshRate.Size = New System.Drawing.Size(32, 20)
        Me.txtRefreshRate.TabIndex = 22
        Me.txtRefreshRate.Text = "0.0"
        '
        'lblRefreshRate
        '
        Me.lblRefreshRate.Location = New System.Drawing.Point(285, 6)
        Me.lblRefreshRate.Name = "lblRefreshRate"
        Me.lblRefreshRate.Size = New System.Drawing.Size(113, 15)
        Me.lblRefreshRate.TabIndex = 23
        Me.lblRefreshRate.Text = "Gauge Refresh Rate:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(324, 31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 28)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "sec. (0 is realtime)"
        '
        'frmAddNew
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(492, 454)
        Me.Controls.Add(Me.lblRefreshRate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtRefreshRate)
        Me.Controls.Add(Me.txtZoom)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOpenFolder)
        Me.Controls.Add(Me.cmdEditTemplate)
        Me.Controls.Add(Me.groupboxTemplatePreview)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cboTemplates)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.cmdCreateNewTemplate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddNew"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Gauge Widget - Resize the form to adjust Gauge Widget size"
        Me.groupboxTemplatePreview.ResumeLayout(False)
        CType(Me.GaugeContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
