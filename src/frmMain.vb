' Declares the controls of a Windows Forms main window as Friend WithEvents fields: labels, text
' boxes, a check box, picture boxes, buttons and many menu items. WithEvents lets any method of
' this class subscribe to a control's events with a Handles clause that names the field. Each
' field here is therefore the point that event handlers bind to. Option Strict Off allows implicit
' narrowing conversions and late binding anywhere in this file.
Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Friend makes these fields reachable from any code in the same assembly, not only from inside
    ''' this form.
    ''' </summary>
    Friend WithEvents lblEventLog As System.Windows.Forms.Label
    Friend WithEvents lblReceivedData As System.Windows.Forms.Label
    Friend WithEvents txtRequest As System.Windows.Forms.TextBox
    Friend WithEvents txtResponse As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    ''' <summary>
    ''' chkCont is a CheckBox, while chkLoggerFast is a MenuItem, so the shared prefix does not tell
    ''' the type; check the declaration before changing how either is read.
    ''' </summary>
    Friend WithEvents chkCont As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The cmd prefix covers both MenuItem and Button fields, such as cmdLogToFile and
    ''' cmdLogNoteToFile. A Handles clause binds to events of the declared type, so changing a
    ''' field's type can break the handlers attached to it.
    ''' </summary>
    Friend WithEvents cmdAddGauge As System.Windows.Forms.MenuItem
    Friend WithEvents cmdLogToFile As System.Windows.Forms.MenuItem
    Friend WithEvents cmdViewLogFiles As System.Windows.Forms.MenuItem
    Friend WithEvents cmdOptions As System.Windows.Forms.MenuItem
    Friend WithEvents cmdLogInfoToFile As System.Windows.Forms.MenuItem
    Friend WithEvents cmdRegister As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStartDataLogger As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents txtTroubleCodes As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picListViewBG As System.Windows.Forms.PictureBox
    Friend WithEvents mnuStopDataLogger As System.Windows.Forms.MenuItem
    Friend WithEvents cmdLogDataToScreen As System.Windows.Forms.MenuItem
    Friend WithEvents cmdAbout As System.Windows.Forms.MenuItem
    Friend WithEvents chkLoggerFast As System.Windows.Forms.MenuItem
    Friend WithEvents cmdRealTimeGraph As System.Windows.Forms.MenuItem
    Friend WithEvents txtLogNote As System.Windows.Forms.TextBox
    Friend WithEvents cmdLogNoteToFile As System.Windows.Forms.Button
    Friend WithEvents cmdPlaybackLog As System.Windows.Forms.MenuItem
    Friend WithEvents cmdStartPlayBack As System.Windows.Forms.Button
    ''' <summary>
    ''' wdCom1 through wdCom9 are nine separate fields, not an array, so code that acts on all of
    ''' them must name each one.
    ''' </summary>
    Friend WithEvents wdCom1 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom2 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom3 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom4 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom5 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom6 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom7 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom8 As System.Windows.Forms.MenuItem
    Friend WithEvents wdCom9 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWidgets As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoadLayout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveLayout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveLayoutAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGraphs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLogging As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWideBand As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The separator items are declared as ordinary MenuItem fields, exactly like the command
    ''' items.
    ''' </summary>
    Friend WithEvents mnuFileSeperator As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoggingSeperator1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoggingSeperator2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoggingSeperator3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWdComPort As System.Windows.Forms.MenuItem
    Friend WithEvents wdAEM As System.Windows.Forms.MenuItem
    Friend WithEvents wdLM1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWdSeperator As System.Windows.Forms.MenuItem
    Friend WithEvents wdZTX As System.Windows.Forms.MenuItem
End Class
