Partial Class frmDataLogger
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuRecordCom1 As MenuItem
    Friend WithEvents mnuRecordFTDI As MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHotKey As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStartStopDataLoggerHotKey As MenuItem
    Friend WithEvents mnuShowHideEvteTo As MenuItem
    Friend WithEvents mnuShowHideGauges As MenuItem
    Friend WithEvents mnuShowHideGraphs As MenuItem
    Friend WithEvents mnuLoggingColor As MenuItem
End Class
