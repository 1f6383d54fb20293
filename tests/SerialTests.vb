Imports System.IO.Ports

''' <summary>A pseudo-terminal pair (socat) stands in for the sensor's or ECU's serial line.</summary>
<TestFixture>
Public Class SerialTests

    ''' <summary>
    ''' The socat process behind the current port pair; Nothing once the pair is unplugged.
    ''' </summary>
    Private m_prcSocat As Process
    ''' <summary>
    ''' The port name whose two link files Unplug deletes.
    ''' </summary>
    Private m_sPort As String

    ''' <summary>
    ''' socat joins two raw pseudo-terminals and links them in the working directory as sPort and
    ''' sPort &amp; "feed". Bytes written to the returned feed end reach whatever opens sPort, which
    ''' is how the program's ComPort gets its input. The loop waits until socat has made both links,
    ''' because opening either one sooner would fail.
    ''' </summary>
    Private Function PlugPort(ByVal sPort As String) As SerialPort
        m_sPort = sPort
        m_prcSocat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & sPort & " pty,raw,echo=0,link=" & sPort & "feed") With {.UseShellExecute = False})
        Do Until File.Exists(sPort) AndAlso File.Exists(sPort & "feed")
            Threading.Thread.Sleep(20)
        Loop
        Dim objFeed As New SerialPort(sPort & "feed")
        objFeed.Open()
        Return objFeed
    End Function

    <TearDown>
    Public Sub Unplug()
        ' WideBandReadings unplugs the pair itself, so the later TearDown call finds Nothing here
        ' and returns. Clearing the field at the end stops a second call from killing or deleting
        ' again.
        If m_prcSocat Is Nothing Then Exit Sub
        If Not m_prcSocat.HasExited Then m_prcSocat.Kill()
        m_prcSocat.WaitForExit()
        File.Delete(m_sPort)
        File.Delete(m_sPort & "feed")
        m_prcSocat = Nothing
    End Sub

    ''' <summary>Logs the wideband item alone from ComPort iPort while feed sends each byte run in turn, waiting up to five seconds for each to show.</summary>
    Private Function WideBandReadings(ByVal frm As EvteTo.frmDataLogger, ByVal mnuSensor As Func(Of EvteTo.frmDataLogger, MenuItem), ByVal bytRuns As Byte()(), Optional ByVal iPort As Integer = 3) As List(Of String)
        Dim objFeed = PlugPort("COM" & iPort)
        TickOnly(frm, "WideBand AFR")
        mnuSensor(frm).PerformClick()
        frm.mnuWdComPort.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "ComPort " & iPort).PerformClick()
        Dim lstShown As New List(Of String)
        Dim sLast = Reading(frm, "WideBand AFR")
        ' One deadline, set five seconds from here, covers the whole session rather than each run.
        Dim dteGiveUp = Now.AddSeconds(5)
        Dim iRun As Integer = 0
        Dim tmr As New Timer With {.Interval = 50}
        ' Each tick first records a new, non-empty reading, once at least one run has been sent.
        ' It then sends the next run only when every earlier run has shown a reading, so runs and
        ' readings stay one to one. A run that leaves the reading unchanged is never recorded, and
        ' the session then ends at the deadline with fewer readings.
        AddHandler tmr.Tick, Sub()
                                 Dim sShown = Reading(frm, "WideBand AFR")
                                 If iRun > 0 AndAlso sShown <> sLast AndAlso sShown <> "" Then
                                     lstShown.Add(sShown)
                                     sLast = sShown
                                 End If
                                 If iRun = lstShown.Count AndAlso iRun < bytRuns.Length Then
                                     objFeed.Write(bytRuns(iRun), 0, bytRuns(iRun).Length)
                                     iRun += 1
                                 ElseIf lstShown.Count = bytRuns.Length OrElse Now > dteGiveUp Then
                                     tmr.Stop()
                                     frm.cmdStartStopDataLogger.PerformClick()
                                 End If
                             End Sub
        tmr.Start()
        ' This click runs the logger loop and returns only after the timer has stopped it; only
        ' then are the feed closed and the pair unplugged.
        frm.cmdStartStopDataLogger.PerformClick()
        objFeed.Close()
        Unplug()
        Return lstShown
    End Function

    <Test>
    Public Sub Lm1FramesShowAsTheirAirFuelRatio()
        Dim frm = NewMainWindow()
        Dim sShown = WideBandReadings(frm, Function(f) f.wdLM1, {New Byte() {&HB3, &H82, &H45, &H13}})
        ' The expected text comes from the form's own LM1 calculation rather than from a fixed
        ' number.
        Dim dExpected = frm.CalcLM1AFRatio(&HB3, &H82, &H45, &H13)
        Assert.That(sShown, [Is].EqualTo({CStr(dExpected)}))
        ' Field 13 is WideBandAF in the log header: LogID, date, time and notes come first, then
        ' RPM through Speed fill fields 4 to 12.
        Assert.That(NewestLog.Any(Function(l) l.Split(","c).ElementAtOrDefault(13) = CStr(dExpected)))
        ' The next session reads ComPort 4 once it is chosen, not the port the last one left open.
        sShown = WideBandReadings(frm, Function(f) f.wdLM1, {New Byte() {&HB3, &H82, &H45, &H0}}, 4)
        Assert.That(sShown, [Is].EqualTo({CStr(frm.CalcLM1AFRatio(&HB3, &H82, &H45, &H0))}))
        frm.Close()
    End Sub

    <Test>
    Public Sub AemLinesShowEachValueSent()
        Dim frm = NewMainWindow()
        ' The second run carries two lines in a single write, and only the later one, 13.1, is
        ' expected to show.
        Dim sShown = WideBandReadings(frm, Function(f) f.wdAEM, {Text.Encoding.ASCII.GetBytes(vbCrLf & "14.7" & vbCrLf), Text.Encoding.ASCII.GetBytes("12.9" & vbCrLf & "13.1" & vbCrLf)})
        Assert.That(sShown, [Is].EqualTo({"14.7", "13.1"}))
        frm.Close()
    End Sub

    <Test>
    Public Sub ZeitronixFramesShowTheirValueInTenths()
        Dim frm = NewMainWindow()
        ' 147 tenths gives the 14.7 expected below.
        Dim sShown = WideBandReadings(frm, Function(f) f.wdZTX, {New Byte() {9, 0, 1, 2, 147}})
        Assert.That(sShown, [Is].EqualTo({"14.7"}))
        frm.Close()
    End Sub

    <Test>
    Public Sub WideBandMenusAreRadioChoices()
        Dim frm = NewMainWindow()
        frm.wdAEM.PerformClick()
        frm.wdCom7.PerformClick()
        ' Each click checks its own item and clears the other items in the same menu.
        Assert.That({frm.wdAEM.Checked, frm.wdCom7.Checked}, [Is].All.True)
        Assert.That({frm.wdLM1.Checked, frm.wdZTX.Checked, frm.wdCom1.Checked, frm.wdCom3.Checked}, [Is].All.False)
        frm.Close()
    End Sub

    <Test>
    Public Sub ComLoggerOnAMissingPortReportsAConnectionError()
        Dim frm = NewMainWindow()
        ' This fixture makes no link named COM2, so opening that port fails and raises a message
        ' box.
        frm.optCom2.Checked = True
        Dim lstMessages = MessagesWhile(Sub() frm.cmdStartStopDataLogger.PerformClick())
        Assert.That(lstMessages.First, Does.StartWith("Connection Error: "))
        Assert.That(frm.cmdStartStopDataLogger.Text, [Is].EqualTo("&Start DataLogger"))

        ' Neither an earlier FTDI start nor a port left open by an earlier session stands in for the checked port.
        PlugEcu(Nothing)
        frm.optFTDI.Checked = True
        frm.cmdStartStopDataLogger.PerformClick()
        ' The returned feed end is not kept; TearDown removes the pair.
        PlugPort("COM1")
        frm.optCom1.Checked = True
        Dim tmrStop As New Timer With {.Interval = 300}
        ' Stops the logger once it is running. The timer keeps ticking through the COM2 attempt
        ' below, so a session wrongly started there would also end.
        AddHandler tmrStop.Tick, Sub() If frm.cmdStartStopDataLogger.Text = "&Stop Datalogger" Then frm.cmdStartStopDataLogger.PerformClick()
        tmrStop.Start()
        frm.cmdStartStopDataLogger.PerformClick()
        Assert.That(frm.txtLog.Text, Does.Contain("DataLogging Ended"))
        frm.optCom2.Checked = True
        ' The COM1 session before this must not leave its port standing in for COM2.
        Assert.That(MessagesWhile(Sub() frm.cmdStartStopDataLogger.PerformClick()), Has.Some.StartsWith("Connection Error: "))
        tmrStop.Stop()
        frm.Close()
    End Sub

End Class
