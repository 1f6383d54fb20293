<TestFixture>
Public Class MainWindowTests

    <SetUp>
    Public Sub PlugIn()
        PlugEcu(EcuLines)
    End Sub

    <Test>
    Public Sub LoadListsTheEfiDataItems()
        Dim frm = NewMainWindow()
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(Path.Combine(Application.StartupPath, "DataSettings", "Data.xml"))
        ' The expected order is the document order of the EFI ecu's Mode2 items, and the list must
        ' match it item for item.
        Dim sExpected = xmlDoc.SelectNodes("//ecu[@name='EFI']/Mode2/DataListItem").Cast(Of Xml.XmlNode).Select(Function(n) n.Attributes("Display").Value).ToList
        Assert.That(frm.cboECU.Text, [Is].EqualTo("EFI"))
        Assert.That(frm.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList, [Is].EqualTo(sExpected))
        ' The second column of the first item shows 21, the request that EcuLines answers with the
        ' RPM bytes.
        Assert.That(frm.ListView1.Items(0).SubItems(1).Text, [Is].EqualTo("21"))
        frm.Close()
    End Sub

    <Test>
    Public Sub SettingsAreSavedOnClosingAndRestoredOnLoad()
        Dim frm = NewMainWindow()
        frm.Location = New Drawing.Point(33, 44)
        frm.Size = New Drawing.Size(700, 520)
        ' The flag is read first, so the check below holds whichever state the saved settings
        ' started in.
        Dim bColor As Boolean = frm.mnuLoggingColor.Checked
        frm.mnuLoggingColor.PerformClick()
        ' Exiting through the menu closes the window, and the next window reads back the location,
        ' size and menu state.
        frm.mnuExit.PerformClick()

        frm = NewMainWindow()
        Assert.That(frm.Location, [Is].EqualTo(New Drawing.Point(33, 44)))
        Assert.That(frm.Size, [Is].EqualTo(New Drawing.Size(700, 520)))
        Assert.That(frm.mnuLoggingColor.Checked, [Is].EqualTo(Not bColor))
        frm.Close()
    End Sub

    <Test>
    Public Sub ChoosingAnEcuReloadsTheList()
        Dim frm = NewMainWindow()
        ' Index 1 is the second ECU in the list; choosing it also rebuilds the log table's
        ' columns, as AYCLateralG shows.
        frm.cboECU.SelectedIndex = 1
        Assert.That(frm.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text), [Is].EqualTo({"AYC Steering Angle", "AYC Lateral G", "AYC Pump Pressure"}))
        Assert.That(EvteTo.dsLogData.Tables(0).Columns.Contains("AYCLateralG"))
        frm.Close()
    End Sub

    <Test>
    Public Sub NoteLandsInTheRunningLogFile()
        Dim frm = NewMainWindow()
        LogSession(frm, 8, Sub()
                               frm.txtLogNote.Text = "turbo spooled"
                               frm.cmdLogNoteToFile.PerformClick()
                           End Sub)
        Assert.That(frm.txtLogNote.Text, [Is].Empty)
        ' A note row carries only the four leading columns, LogID through LogNotes, so it splits
        ' into exactly four fields.
        Assert.That(NewestLog.Any(Function(l) l.Split(","c).Length = 4 AndAlso l.EndsWith(",turbo spooled")))

        ' The next session writes no file, so its note goes nowhere, without an error.
        frm.cmdLogToFile.PerformClick()
        LogSession(frm, 8, Sub()
                               frm.txtLogNote.Text = "no file"
                               frm.cmdLogNoteToFile.PerformClick()
                           End Sub)
        Assert.That(frm.txtLog.Text, Does.Not.Contain("Error:"))
        frm.cmdLogToFile.PerformClick()
        frm.Close()
    End Sub

    <Test>
    Public Sub LoggingOptionsChangeWhatTheLoggerWritesAndShows()
        Dim frm = NewMainWindow()
        If Not frm.mnuLoggingColor.Checked Then frm.mnuLoggingColor.PerformClick()
        frm.cmdLogToFile.PerformClick()
        frm.cmdLogDataToScreen.PerformClick()
        frm.chkLoggerFast.PerformClick()
        ' All three options start switched on, since each click here turns one off.
        Assert.That({frm.cmdLogToFile.Checked, frm.cmdLogDataToScreen.Checked, frm.chkLoggerFast.Checked}, [Is].All.False)

        Dim iFiles As Integer = LogFiles.Length
        Dim clrLogging As Drawing.Color
        ' The colour is read while the session runs, because the logging colour is what gets
        ' checked.
        LogSession(frm, 8, Sub() clrLogging = frm.txtLog.BackColor)
        Assert.That(clrLogging.ToArgb, [Is].EqualTo(Drawing.Color.FromArgb(68, 204, 68).ToArgb))
        Assert.That(LogFiles.Length, [Is].EqualTo(iFiles))
        ' With the screen option off, the reading column stays empty.
        Assert.That(Reading(frm, "Engine RPM"), [Is].Empty)

        frm.cmdLogToFile.PerformClick()
        frm.cmdLogDataToScreen.PerformClick()
        Threading.Thread.Sleep(1100)
        LogSession(frm, 8)
        Assert.That(LogFiles.Length, [Is].EqualTo(iFiles + 1))
        ' RPM alternates between 1000 and 2000, so either value may be the last one shown.
        Assert.That(Reading(frm, "Engine RPM"), [Is].EqualTo("1000").Or.EqualTo("2000"))
        frm.Close()
    End Sub

    <Test>
    Public Sub RecordFtdiStartsTheLoggerOverFtdi()
        Dim frm = NewMainWindow()
        frm.optCom1.Checked = True
        AfterReadings(frm, 4, Sub() frm.cmdStartStopDataLogger.PerformClick())
        ' The click returns only after the AfterReadings timer has stopped the logger at four
        ' readings. The checks below therefore see a finished session, which ran over FTDI even
        ' though COM1 had been checked.
        frm.mnuRecordFTDI.PerformClick()
        Assert.That(frm.optFTDI.Checked)
        Assert.That(frm.txtLog.Text, Does.Contain("Connection successful"))
        Assert.That(Reading(frm, "Coolant Temp"), [Is].EqualTo("50"))
        frm.Close()
    End Sub

    <Test>
    Public Sub HotKeyFailureIsReportedWhereUser32IsMissing()
        Dim frm = NewMainWindow()
        frm.mnuStartStopDataLoggerHotKey.PerformClick()
        Assert.That(frm.txtLog.Text, Does.Contain("Error: HotKey:"))
        ' A failed hotkey registration leaves the menu item unchecked.
        Assert.That(frm.mnuStartStopDataLoggerHotKey.Checked, [Is].False)
        frm.Close()
    End Sub

End Class
