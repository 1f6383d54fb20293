Imports Microsoft.Win32


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdStartStopDataLogger = New System.Windows.Forms.Button
        Me.txtTimeout = New System.Windows.Forms.TextBox
        Me.txtBaudrate = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.optCom1 = New System.Windows.Forms.RadioButton
        Me.optCom2 = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optFTDI = New System.Windows.Forms.RadioButton
        Me.lbHex = New System.Windows.Forms.ListBox
        Me.lblReceivedData = New System.Windows.Forms.Label
        Me.txtLog = New System.Windows.Forms.TextBox
        Me.lblEventLog = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuStartDataLogger = New System.Windows.Forms.MenuItem
        Me.mnuStopDataLogger = New System.Windows.Forms.MenuItem
        Me.mnuFileSeperator = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuWidgets = New System.Windows.Forms.MenuItem
        Me.cmdAddGauge = New System.Windows.Forms.MenuItem
        Me.mnuLoadLayout = New System.Windows.Forms.MenuItem
        Me.mnuSaveLayout = New System.Windows.Forms.MenuItem
        Me.mnuSaveLayoutAs = New System.Windows.Forms.MenuItem
        Me.mnuGraphs = New System.Windows.Forms.MenuItem
        Me.cmdRealTimeGraph = New System.Windows.Forms.MenuItem
        Me.mnuLogging = New System.Windows.Forms.MenuItem
        Me.cmdPlaybackLog = New System.Windows.Forms.MenuItem
        Me.mnuLoggingSeperator1 = New System.Windows.Forms.MenuItem
        Me.chkLoggerFast = New System.Windows.Forms.MenuItem
        Me.cmdLogToFile = New System.Windows.Forms.MenuItem
        Me.cmdLogDataToScreen = New System.Windows.Forms.MenuItem
        Me.cmdLogInfoToFile = New System.Windows.Forms.MenuItem
        Me.mnuLoggingSeperator2 = New System.Windows.Forms.MenuItem
        Me.cmdViewLogFiles = New System.Windows.Forms.MenuItem
        Me.mnuLoggingSeperator3 = New System.Windows.Forms.MenuItem
        Me.mnuLoggingColor = New System.Windows.Forms.MenuItem
        Me.mnuWideBand = New System.Windows.Forms.MenuItem
        Me.mnuWdComPort = New System.Windows.Forms.MenuItem
        Me.wdCom1 = New System.Windows.Forms.MenuItem
        Me.wdCom2 = New System.Windows.Forms.MenuItem
        Me.wdCom3 = New System.Windows.Forms.MenuItem
        Me.wdCom4 = New System.Windows.Forms.MenuItem
        Me.wdCom5 = New System.Windows.Forms.MenuItem
        Me.wdCom6 = New System.Windows.Forms.MenuItem
        Me.wdCom7 = New System.Windows.Forms.MenuItem
        Me.wdCom8 = New System.Windows.Forms.MenuItem
        Me.wdCom9 = New System.Windows.Forms.MenuItem
        Me.mnuWdSeperator = New System.Windows.Forms.MenuItem
        Me.wdLM1 = New System.Windows.Forms.MenuItem
        Me.wdAEM = New System.Windows.Forms.MenuItem
        Me.wdZTX = New System.Windows.Forms.MenuItem
        Me.mnuTools = New System.Windows.Forms.MenuItem
        Me.cmdOptions = New System.Windows.Forms.MenuItem
        Me.mnuRecordCom1 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuRecordFTDI = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuHotKey = New System.Windows.Forms.MenuItem
        Me.mnuStartStopDataLoggerHotKey = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuWindow = New System.Windows.Forms.MenuItem
        Me.mnuShowHideEvteTo = New System.Windows.Forms.MenuItem
        Me.mnuShowHideGauges = New System.Windows.Forms.MenuItem
        Me.mnuShowHideGraphs = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.cmdRegister = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.cmdAbout = New System.Windows.Forms.MenuItem
        Me.cmdRefreshDTC = New System.Windows.Forms.Button
        Me.cmdClearDTC = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.ListView1 = New ListViewWithBackground
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cboECU = New System.Windows.Forms.ComboBox
        Me.txtRequest = New System.Windows.Forms.TextBox
        Me.txtResponse = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkCont = New System.Windows.Forms.CheckBox
        Me.txtTroubleCodes = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.picListViewBG = New System.Windows.Forms.PictureBox
        Me.txtLogNote = New System.Windows.Forms.TextBox
        Me.cmdLogNoteToFile = New System.Windows.Forms.Button
        Me.cmdStartPlayBack = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdStartStopDataLogger
        '
        Me.cmdStartStopDataLogger.Location = New System.Drawing.Point(208, 16)
        Me.cmdStartStopDataLogger.Name = "cmdStartStopDataLogger"
        Me.cmdStartStopDataLogger.Size = New System.Drawing.Size(113, 31)
        Me.cmdStartStopDataLogger.TabIndex = 7
        Me.cmdStartStopDataLogger.Text = "&Start DataLogger"
        Me.ToolTip1.SetToolTip(Me.cmdStartStopDataLogger, "Start OBDII DataLogger")
        '
        'txtTimeout
        '
        Me.txtTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTimeout.Location = New System.Drawing.Point(146, 20)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(44, 21)
        Me.txtTimeout.TabIndex = 3
        Me.txtTimeout.Text = "500"
        Me.ToolTip1.SetToolTip(Me.txtTimeout, "COM Port timeout in ms")
        '
        'txtBaudrate
        '
        Me.txtBaudrate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBaudrate.Location = New System.Drawing.Point(146, 46)
        Me.txtBaudrate.Name = "txtBaudrate"
        Me.txtBaudrate.Size = New System.Drawing.Size(44, 21)
        Me.txtBaudrate.TabIndex = 5
        Me.txtBaudrate.Text = "15625"
        Me.ToolTip1.SetToolTip(Me.txtBaudrate, "COM Port Baudrate")
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(80, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Timeout (ms)"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(92, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "BaudRate"
        '
        'optCom1
        '
        Me.optCom1.Location = New System.Drawing.Point(10, 18)
        Me.optCom1.Name = "optCom1"
        Me.optCom1.Size = New System.Drawing.Size(64, 26)
        Me.optCom1.TabIndex = 0
        Me.optCom1.Text = "COM &1"
        '
        'optCom2
        '
        Me.optCom2.Location = New System.Drawing.Point(10, 42)
        Me.optCom2.Name = "optCom2"
        Me.optCom2.Size = New System.Drawing.Size(66, 26)
        Me.optCom2.TabIndex = 1
        Me.optCom2.Text = "COM &2"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optFTDI)
        Me.GroupBox1.Controls.Add(Me.txtTimeout)
        Me.GroupBox1.Controls.Add(Me.txtBaudrate)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.optCom2)
        Me.GroupBox1.Controls.Add(Me.optCom1)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(198, 99)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Device Setup"
        '
        'optFTDI
        '
        Me.optFTDI.Checked = True
        Me.optFTDI.Location = New System.Drawing.Point(10, 66)
        Me.optFTDI.Name = "optFTDI"
        Me.optFTDI.Size = New System.Drawing.Size(99, 26)
        Me.optFTDI.TabIndex = 42
        Me.optFTDI.TabStop = True
        Me.optFTDI.Text = "FTDI FT232"
        '
        'lbHex
        '
        Me.lbHex.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbHex.Location = New System.Drawing.Point(497, 138)
        Me.lbHex.Name = "lbHex"
        Me.lbHex.Size = New System.Drawing.Size(235, 82)
        Me.lbHex.TabIndex = 16
        '
        'lblReceivedData
        '
        Me.lblReceivedData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReceivedData.Location = New System.Drawing.Point(497, 122)
        Me.lblReceivedData.Name = "lblReceivedData"
        Me.lblReceivedData.Size = New System.Drawing.Size(235, 14)
        Me.lblReceivedData.TabIndex = 17
        Me.lblReceivedData.Text = "Received Data:"
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.Location = New System.Drawing.Point(497, 246)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(235, 94)
        Me.txtLog.TabIndex = 34
        Me.txtLog.Text = ""
        '
        'lblEventLog
        '
        Me.lblEventLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEventLog.Location = New System.Drawing.Point(497, 231)
        Me.lblEventLog.Name = "lblEventLog"
        Me.lblEventLog.Size = New System.Drawing.Size(114, 14)
        Me.lblEventLog.TabIndex = 35
        Me.lblEventLog.Text = "Event Log:"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuWidgets, Me.mnuGraphs, Me.mnuLogging, Me.mnuWideBand, Me.mnuTools, Me.MenuItem5, Me.mnuWindow, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStartDataLogger, Me.mnuStopDataLogger, Me.mnuFileSeperator, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuStartDataLogger
        '
        Me.mnuStartDataLogger.Index = 0
        Me.mnuStartDataLogger.Text = "&Start DataLogger"
        '
        'mnuStopDataLogger
        '
        Me.mnuStopDataLogger.Index = 1
        Me.mnuStopDataLogger.Text = "&Stop DataLogger"
        '
        'mnuFileSeperator
        '
        Me.mnuFileSeperator.Index = 2
        Me.mnuFileSeperator.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 3
        Me.mnuExit.Text = "E&xit"
        '
        'mnuWidgets
        '
        Me.mnuWidgets.Index = 1
        Me.mnuWidgets.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmdAddGauge, Me.mnuLoadLayout, Me.mnuSaveLayout, Me.mnuSaveLayoutAs})
        Me.mnuWidgets.Text = "&Gauges"
        '
        'cmdAddGauge
        '
        Me.cmdAddGauge.Index = 0
        Me.cmdAddGauge.Text = "Add &New Gauge Widget"
        '
        'mnuLoadLayout
        '
        Me.mnuLoadLayout.Index = 1
        Me.mnuLoadLayout.Text = "&Load Gauge Layout"
        '
        'mnuSaveLayout
        '
        Me.mnuSaveLayout.Index = 2
        Me.mnuSaveLayout.Text = "&Save Gauge Layout"
        '
        'mnuSaveLayoutAs
        '
        Me.mnuSaveLayoutAs.Index = 3
        Me.mnuSaveLayoutAs.Text = "Save Gauge Layout &As..."
        '
        'mnuGraphs
        '
        Me.mnuGraphs.Index = 2
        Me.mnuGraphs.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmdRealTimeGraph})
        Me.mnuGraphs.Text = "&Graphs"
        '
        'cmdRealTimeGraph
        '
        Me.cmdRealTimeGraph.Index = 0
        Me.cmdRealTimeGraph.Text = "&Display RealTime Graph"
        '
        'mnuLogging
        '
        Me.mnuLogging.Index = 3
        Me.mnuLogging.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmdPlaybackLog, Me.mnuLoggingSeperator1, Me.chkLoggerFast, Me.cmdLogToFile, Me.cmdLogDataToScreen, Me.cmdLogInfoToFile, Me.mnuLoggingSeperator2, Me.cmdViewLogFiles, Me.mnuLoggingSeperator3, Me.mnuLoggingColor})
        Me.mnuLogging.Text = "&Logging"
        '
        'cmdPlaybackLog
        '
        Me.cmdPlaybackLog.Index = 0
        Me.cmdPlaybackLog.Text = "&Playback Saved Log File..."
        '
        'mnuLoggingSeperator1
        '
        Me.mnuLoggingSeperator1.Index = 1
        Me.mnuLoggingSeperator1.Text = "-"
        '
        'chkLoggerFast
        '
        Me.chkLoggerFast.Checked = True
        Me.chkLoggerFast.Index = 2
        Me.chkLoggerFast.Text = "Logger &SuperSpeed"
        '
        'cmdLogToFile
        '
        Me.cmdLogToFile.Checked = True
        Me.cmdLogToFile.Index = 3
        Me.cmdLogToFile.Text = "Log Data To &File"
        '
        'cmdLogDataToScreen
        '
        Me.cmdLogDataToScreen.Checked = True
        Me.cmdLogDataToScreen.Index = 4
        Me.cmdLogDataToScreen.Text = "Log Data To &Screen"
        '
        'cmdLogInfoToFile
        '
        Me.cmdLogInfoToFile.Checked = True
        Me.cmdLogInfoToFile.Index = 5
        Me.cmdLogInfoToFile.Text = "Log &Events To File"
        Me.cmdLogInfoToFile.Visible = False
        '
        'mnuLoggingSeperator2
        '
        Me.mnuLoggingSeperator2.Index = 6
        Me.mnuLoggingSeperator2.Text = "-"
        '
        'cmdViewLogFiles
        '
        Me.cmdViewLogFiles.Index = 7
        Me.cmdViewLogFiles.Text = "&View Log Files"
        '
        'mnuLoggingSeperator3
        '
        Me.mnuLoggingSeperator3.Index = 8
        Me.mnuLoggingSeperator3.Text = "-"
        '
        'mnuLoggingColor
        '
        Me.mnuLoggingColor.Index = 9
        Me.mnuLoggingColor.Text = "&Enable Logging Status Color"
        '
        'mnuWideBand
        '
        Me.mnuWideBand.Index = 4
        Me.mnuWideBand.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuWdComPort, Me.mnuWdSeperator, Me.wdLM1, Me.wdAEM, Me.wdZTX})
        Me.mnuWideBand.Text = "&WideBand"
        '
        'mnuWdComPort
        '
        Me.mnuWdComPort.Index = 0
        Me.mnuWdComPort.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.wdCom1, Me.wdCom2, Me.wdCom3, Me.wdCom4, Me.wdCom5, Me.wdCom6, Me.wdCom7, Me.wdCom8, Me.wdCom9})
        Me.mnuWdComPort.Text = "ComPort"
        '
        'wdCom1
        '
        Me.wdCom1.Checked = True
        Me.wdCom1.Index = 0
        Me.wdCom1.RadioCheck = True
        Me.wdCom1.Text = "ComPort 1"
        '
        'wdCom2
        '
        Me.wdCom2.Index = 1
        Me.wdCom2.RadioCheck = True
        Me.wdCom2.Text = "ComPort 2"
        '
        'wdCom3
        '
        Me.wdCom3.Index = 2
        Me.wdCom3.RadioCheck = True
        Me.wdCom3.Text = "ComPort 3"
        '
        'wdCom4
        '
        Me.wdCom4.Index = 3
        Me.wdCom4.RadioCheck = True
        Me.wdCom4.Text = "ComPort 4"
        '
        'wdCom5
        '
        Me.wdCom5.Index = 4
        Me.wdCom5.RadioCheck = True
        Me.wdCom5.Text = "ComPort 5"
        '
        'wdCom6
        '
        Me.wdCom6.Index = 5
        Me.wdCom6.RadioCheck = True
        Me.wdCom6.Text = "ComPort 6"
        '
        'wdCom7
        '
        Me.wdCom7.Index = 6
        Me.wdCom7.RadioCheck = True
        Me.wdCom7.Text = "ComPort 7"
        '
        'wdCom8
        '
        Me.wdCom8.Index = 7
        Me.wdCom8.RadioCheck = True
        Me.wdCom8.Text = "ComPort 8"
        '
        'wdCom9
        '
        Me.wdCom9.Index = 8
        Me.wdCom9.RadioCheck = True
        Me.wdCom9.Text = "ComPort 9"
        '
        'mnuWdSeperator
        '
        Me.mnuWdSeperator.Index = 1
        Me.mnuWdSeperator.Text = "-"
        '
        'wdLM1
        '
        Me.wdLM1.Checked = True
        Me.wdLM1.Index = 2
        Me.wdLM1.RadioCheck = True
        Me.wdLM1.Text = "Innovate LM1/LC1"
        '
        'wdAEM
        '
        Me.wdAEM.Index = 3
        Me.wdAEM.RadioCheck = True
        Me.wdAEM.Text = "AEM UEGO"
        '
        'wdZTX
        '
        Me.wdZTX.Index = 4
        Me.wdZTX.RadioCheck = True
        Me.wdZTX.Text = "Zeitronix"
        '
        'mnuTools
        '
        Me.mnuTools.Index = 5
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmdOptions, Me.mnuRecordCom1, Me.mnuRecordFTDI})
        Me.mnuTools.Text = "&Tools"
        '
        'cmdOptions
        '
        Me.cmdOptions.Enabled = False
        Me.cmdOptions.Index = 0
        Me.cmdOptions.Text = "&Options"
        '
        'mnuRecordCom1
        '
        Me.mnuRecordCom1.Index = 1
        Me.mnuRecordCom1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem3, Me.MenuItem4})
        Me.mnuRecordCom1.Text = "Record COM Port"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Record COM1"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "Record COM2"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "Record COM3"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "Record COM4"
        '
        'mnuRecordFTDI
        '
        Me.mnuRecordFTDI.Index = 2
        Me.mnuRecordFTDI.Text = "Record FTDI"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 6
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHotKey, Me.mnuStartStopDataLoggerHotKey, Me.MenuItem11, Me.MenuItem9, Me.MenuItem8})
        Me.MenuItem5.Text = "&Hot Keys"
        '
        'mnuHotKey
        '
        Me.mnuHotKey.Index = 0
        Me.mnuHotKey.Text = "Register HotKey"
        Me.mnuHotKey.Visible = False
        '
        'mnuStartStopDataLoggerHotKey
        '
        Me.mnuStartStopDataLoggerHotKey.Index = 1
        Me.mnuStartStopDataLoggerHotKey.Text = "&Start/Stop DataLogger HotKey (CTRL-SPACE)"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.Text = "Set Show/Hide &EvteTo HotKey (CTRL-SHIFT-F1)"
        Me.MenuItem11.Visible = False
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 3
        Me.MenuItem9.Text = "Set Show/Hide &Gauges HotKey (CTRL-SHIFT-F1)"
        Me.MenuItem9.Visible = False
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 4
        Me.MenuItem8.Text = "Set Show/Hide &Charts HotKey (CTRL-SHIFT-F1)"
        Me.MenuItem8.Visible = False
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 7
        Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuShowHideEvteTo, Me.mnuShowHideGauges, Me.mnuShowHideGraphs})
        Me.mnuWindow.Text = "&Window"
        '
        'mnuShowHideEvteTo
        '
        Me.mnuShowHideEvteTo.Index = 0
        Me.mnuShowHideEvteTo.Text = "Minimize/Restore &EvteTo (CTRL-SHIFT-F1)"
        '
        'mnuShowHideGauges
        '
        Me.mnuShowHideGauges.Index = 1
        Me.mnuShowHideGauges.Text = "Show/Hide &Gauges (CTRL-SHIFT-F2)"
        '
        'mnuShowHideGraphs
        '
        Me.mnuShowHideGraphs.Index = 2
        Me.mnuShowHideGraphs.Text = "Show/Hide &Graphs (CTRL-SHIFT-F3)"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 8
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmdRegister, Me.MenuItem15, Me.cmdAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'cmdRegister
        '
        Me.cmdRegister.Index = 0
        Me.cmdRegister.Text = "Register"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 1
        Me.MenuItem15.Text = "-"
        '
        'cmdAbout
        '
        Me.cmdAbout.Index = 2
        Me.cmdAbout.Text = "&About"
        '
        'cmdRefreshDTC
        '
        Me.cmdRefreshDTC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefreshDTC.Location = New System.Drawing.Point(499, 479)
        Me.cmdRefreshDTC.Name = "cmdRefreshDTC"
        Me.cmdRefreshDTC.Size = New System.Drawing.Size(114, 23)
        Me.cmdRefreshDTC.TabIndex = 45
        Me.cmdRefreshDTC.Text = "Check DTCs Present"
        '
        'cmdClearDTC
        '
        Me.cmdClearDTC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearDTC.Location = New System.Drawing.Point(619, 479)
        Me.cmdClearDTC.Name = "cmdClearDTC"
        Me.cmdClearDTC.Size = New System.Drawing.Size(114, 23)
        Me.cmdClearDTC.TabIndex = 46
        Me.cmdClearDTC.Text = "Clear DTCs"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(11, 118)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(167, 15)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Items to Data Log:"
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.AutoArrange = False
        Me.ListView1.CheckBoxes = True
        Me.ListView1.GridLines = True
        Me.ListView1.Location = New System.Drawing.Point(9, 137)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(474, 308)
        Me.ListView1.TabIndex = 48
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(497, 347)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(241, 14)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Evo4 Stored Diagnostic Trouble Codes (DTCs):"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(208, 92)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 14)
        Me.Label5.TabIndex = 50
        Me.Label5.Text = "Select ECU: "
        '
        'cboECU
        '
        Me.cboECU.Items.AddRange(New Object() {"EFI", "AYC", "ABS"})
        Me.cboECU.Location = New System.Drawing.Point(208, 109)
        Me.cboECU.Name = "cboECU"
        Me.cboECU.Size = New System.Drawing.Size(106, 21)
        Me.cboECU.TabIndex = 51
        '
        'txtRequest
        '
        Me.txtRequest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtRequest.Location = New System.Drawing.Point(101, 479)
        Me.txtRequest.Name = "txtRequest"
        Me.txtRequest.Size = New System.Drawing.Size(24, 21)
        Me.txtRequest.TabIndex = 52
        Me.txtRequest.Text = "17"
        '
        'txtResponse
        '
        Me.txtResponse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtResponse.Location = New System.Drawing.Point(195, 479)
        Me.txtResponse.Name = "txtResponse"
        Me.txtResponse.Size = New System.Drawing.Size(37, 21)
        Me.txtResponse.TabIndex = 53
        Me.txtResponse.Text = ""
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.Location = New System.Drawing.Point(138, 481)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 19)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "Response:"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.Location = New System.Drawing.Point(14, 482)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 18)
        Me.Label8.TabIndex = 55
        Me.Label8.Text = "Custom Request:"
        '
        'chkCont
        '
        Me.chkCont.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkCont.Location = New System.Drawing.Point(235, 483)
        Me.chkCont.Name = "chkCont"
        Me.chkCont.Size = New System.Drawing.Size(139, 18)
        Me.chkCont.TabIndex = 56
        Me.chkCont.Text = "Repeat custom request"
        '
        'txtTroubleCodes
        '
        Me.txtTroubleCodes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTroubleCodes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTroubleCodes.Location = New System.Drawing.Point(497, 365)
        Me.txtTroubleCodes.Multiline = True
        Me.txtTroubleCodes.Name = "txtTroubleCodes"
        Me.txtTroubleCodes.Size = New System.Drawing.Size(235, 109)
        Me.txtTroubleCodes.TabIndex = 44
        Me.txtTroubleCodes.Text = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(326, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(399, 94)
        Me.PictureBox1.TabIndex = 57
        Me.PictureBox1.TabStop = False
        '
        'picListViewBG
        '
        Me.picListViewBG.Image = CType(resources.GetObject("picListViewBG.Image"), System.Drawing.Image)
        Me.picListViewBG.Location = New System.Drawing.Point(325, 116)
        Me.picListViewBG.Name = "picListViewBG"
        Me.picListViewBG.Size = New System.Drawing.Size(21, 15)
        Me.picListViewBG.TabIndex = 59
        Me.picListViewBG.TabStop = False
        Me.picListViewBG.Visible = False
        '
        'txtLogNote
        '
        Me.txtLogNote.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogNote.Location = New System.Drawing.Point(9, 452)
        Me.txtLogNote.Name = "txtLogNote"
        Me.txtLogNote.Size = New System.Drawing.Size(401, 21)
        Me.txtLogNote.TabIndex = 60
        Me.txtLogNote.Text = ""
        '
        'cmdLogNoteToFile
        '
        Me.cmdLogNoteToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLogNoteToFile.Location = New System.Drawing.Point(417, 452)
        Me.cmdLogNoteToFile.Name = "cmdLogNoteToFile"
        Me.cmdLogNoteToFile.Size = New System.Drawing.Size(67, 22)
        Me.cmdLogNoteToFile.TabIndex = 61
        Me.cmdLogNoteToFile.Text = "Log Note"
        '
        'cmdStartPlayBack
        '
        Me.cmdStartPlayBack.Location = New System.Drawing.Point(208, 54)
        Me.cmdStartPlayBack.Name = "cmdStartPlayBack"
        Me.cmdStartPlayBack.Size = New System.Drawing.Size(113, 29)
        Me.cmdStartPlayBack.TabIndex = 62
        Me.cmdStartPlayBack.Text = "Start &Playback"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(740, 505)
        Me.Controls.Add(Me.cmdStartPlayBack)
        Me.Controls.Add(Me.cmdStartStopDataLogger)
        Me.Controls.Add(Me.cmdLogNoteToFile)
        Me.Controls.Add(Me.txtLogNote)
        Me.Controls.Add(Me.txtResponse)
        Me.Controls.Add(Me.txtRequest)
        Me.Controls.Add(Me.txtTroubleCodes)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkCont)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cboECU)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdClearDTC)
        Me.Controls.Add(Me.cmdRefreshDTC)
        Me.Controls.Add(Me.lblEventLog)
        Me.Controls.Add(Me.lblReceivedData)
        Me.Controls.Add(Me.lbHex)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.picListViewBG)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EvteTo - Mitsubishi OBDII DataLogger - Version 0.9 (pre-release) - www.datalogger" & _
            ".example/evteto"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
