' Declares the data logger form's controls, its logging and connection state fields, hotkey
' modifier flags and Windows API imports. Construction only builds the controls, and Dispose
' releases the designer's component container before handing off to the base form.
Imports System.Text
Imports System.Windows

Partial Public Class frmDataLogger
	Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

	''' <summary>
	''' Construction consists solely of the InitializeComponent call; no state fields are set here
	''' beyond their declared initializers.
	''' </summary>
	Public Sub New()
		InitializeComponent()
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' The container is disposed only on an explicit Dispose (disposing True) and only if it
		' was created; the base form's Dispose runs in every case.
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	Friend WithEvents optFTDI As System.Windows.Forms.RadioButton
	Friend WithEvents cboECU As System.Windows.Forms.ComboBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents cmdClearDTC As System.Windows.Forms.Button
	Friend WithEvents cmdRefreshDTC As System.Windows.Forms.Button
	Friend WithEvents ListView1 As ListViewWithBackground
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents cmdStartStopDataLogger As System.Windows.Forms.Button
	Friend WithEvents txtLog As System.Windows.Forms.TextBox
	Friend WithEvents lbHex As System.Windows.Forms.ListBox
	Private WithEvents WideBandRS232 As Rs232
	''' <summary>
	''' Evaluator1 and TimerSpeed are created by their field initializers, so they exist before the
	''' constructor body runs, and their WithEvents handlers attach at that point.
	''' </summary>
	Private WithEvents Evaluator1 As New Evaluator
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents txtBaudrate As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
	Friend WithEvents optCom1 As System.Windows.Forms.RadioButton
	Friend WithEvents optCom2 As System.Windows.Forms.RadioButton
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Private WithEvents moRS232 As Rs232
	Private WithEvents TimerSpeed As New System.Windows.Forms.Timer()
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label

#End Region

	Public bCan As Boolean
	Private iInterface As InterfaceType
	Private frmDash As frmGauge
	Private objLogFile As System.IO.StreamWriter
	Private m_bConnectedSometime As Boolean
	Private m_sWidgetLayoutFile As String = ""
	Private lCounter As Long
	Private mlTicks As Long
	Private m_ByteRecvCount As Integer
	Private m_bCancelled As Boolean
	Private m_bInitTimeout As Boolean
	Private m_sLastResponse As String
	Private m_bytWideBandInput() As Byte
	Private m_intLastResponse As Integer
	Private m_lDataCount As Integer
	Private m_bTimeoutCount As Integer
	Private m_bPlayBackData As Boolean
	Private miComPort As Integer = 1
	Private m_liPerfFreq As Long
	Private m_StartTime As DateTime
	Private iLastCount As Integer
	Private iCurrentSpeed As Integer
	''' <summary>
	''' Both builders are allocated once per form instance rather than per log line.
	''' </summary>
	Private sbLogHeader As New StringBuilder()
	Private sbLogEntry As New StringBuilder()

	''' <summary>
	''' These are bit flags and can be combined with Or, for example MOD_ALT Or MOD_SHIFT gives 5,
	''' for RegisterHotKey's fsModifiers argument.
	''' </summary>
	Private Const MOD_ALT As Integer = 1
	Private Const MOD_CONTROL As Integer = 2
	Private Const MOD_SHIFT As Integer = 4
	Private Const MOD_WIN As Integer = 8

	''' <summary>
	''' Short matches the atom type that GlobalAddAtom and GlobalDeleteAtom return and take.
	''' </summary>
	Private hotkeyID As Short
	Private HotKeyStartStopID As Short
	Private HotKeyStartStop As System.Windows.Forms.Keys
	Private HotKeyStartStopModifiers As Integer

	''' <summary>
	''' RegisterHotKey and UnregisterHotKey return nonzero on success and zero on failure.
	''' </summary>
	Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
	Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer) As Integer
	Private Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
	Private Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Short) As Short
End Class
