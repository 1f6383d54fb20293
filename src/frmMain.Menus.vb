' Declares menu item fields for this part of frmMain; with Option Strict Off, narrowing
' conversions and late-bound calls on them are checked only at run time.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	''' <summary>
	''' Being WithEvents, a field's events reach any method naming it in a Handles clause once the
	''' field is assigned.
	''' </summary>
	Friend WithEvents mnuRecordCom1 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuRecordFTDI As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuHotKey As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Friend access lets other code in this assembly use these items directly.
    ''' </summary>
    Friend WithEvents mnuStartStopDataLoggerHotKey As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowHideEvteTo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowHideGauges As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowHideGraphs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoggingColor As System.Windows.Forms.MenuItem
#End Region 
End Class
