<TestFixture>
Public Class LoggingTests

    <Test>
    Public Sub FtdiSessionShowsAndWritesEachFormulasReadings()
        PlugEcu(EcuLines)
        Dim frm = NewMainWindow()
        TickOnly(frm, "Engine RPM", "Coolant Temp", "Throttle Position", "Timing Advance", "Engine Load")
        ' A formula the evaluator cannot work out gives no reading, and logging goes on.
        frm.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Timing Advance").SubItems(2).Text = "x-("
        LogSession(frm, 20)
        Assert.That(frm.txtLog.Text, Does.Contain("Info: Connection successful...").And.Contain("Info: Datalogger Ended."))
        Assert.That(frm.cmdStartStopDataLogger.Text, [Is].EqualTo("&Start DataLogger"))
        Assert.That(frm.lblReceivedData.Text, Does.StartWith("Received Data (" & Readings(frm)))

        Dim sLines = NewestLog()
        Assert.That(sLines(0), [Is].EqualTo("LogID,LogEntryDate,LogEntryTime,LogNotes,RPM,CoolantTemp,TPS,Timing,Load,Battery,KnockSum,AirTemp,Speed,WideBandAF,Custom"))
        ' 21 answers 20, 40 in turn (31.25x), 07 5A (x-40), 17 33 (x*100/255), 1C 50 (X/2).
        Dim sFields = sLines(1).Split(","c)
        ' Worked from the ECU lines: 0x20 is 32, and 32 times 31.25 gives 1000; 0x5A is 90, less
        ' 40 gives 50; 0x33 is 51, times 100/255 gives 20; 0x50 is 80, halved gives 40. Timing
        ' stays empty because its formula was broken above.
        Assert.That(sFields.Skip(4).Take(5), [Is].EqualTo({"1000", "50", "20", "", "40"}))
        ' The second row takes the next answer: 0x40 is 64, and 64 times 31.25 gives 2000.
        Assert.That(sLines(2).Split(","c)(4), [Is].EqualTo("2000"))
        Assert.That(sLines.Length, [Is].GreaterThanOrEqualTo(5))
        frm.Close()
    End Sub

    <Test>
    Public Sub CustomRequestShowsTheReplyOnceOrOnEveryPass()
        PlugEcu(EcuLines)
        Dim frm = NewMainWindow()
        TickOnly(frm, "Engine RPM")
        frm.txtRequest.Text = "3B"
        LogSession(frm, 6)
        Assert.That(frm.txtResponse.Text, [Is].EqualTo("0x05"))
        ' Without chkCont, the reply is written to a single row only.
        Assert.That(NewestLog.Count(Function(l) l.EndsWith(",3B: 5")), [Is].EqualTo(1))

        Threading.Thread.Sleep(1100)
        frm.chkCont.Checked = True
        LogSession(frm, 6)
        Dim sData = NewestLog.Skip(1).ToList
        ' With chkCont checked, the request is sent on every pass, so every data row carries the
        ' reply.
        Assert.That(sData.All(Function(l) l.EndsWith(",3B: 5")), [Is].True)
        frm.Close()
    End Sub

    <Test>
    Public Sub WithoutEcuNoDeviceIsFoundAndTheWindowReturnsToIdle()
        PlugEcu(Nothing)
        Dim frm = NewMainWindow()
        frm.cmdStartStopDataLogger.PerformClick()
        Assert.That(frm.txtLog.Text, Does.Contain("Error: No FTDI Devices Found"))
        Assert.That(frm.cmdStartStopDataLogger.Text, [Is].EqualTo("&Start DataLogger"))
        Assert.That(frm.Menu, [Is].SameAs(frm.MainMenu1))
        frm.Close()
    End Sub

    <Test>
    Public Sub EvaluatorFollowsPrecedenceParenthesesUnaryMinusAndNames()
        Dim objEval As New EvteTo.Evaluator
        AddHandler objEval.GetVariable, Sub(sName As String, ByRef objValue As Object) If sName = "X" Then objValue = 80
        ' Multiplication and division bind first: 2+12-2 gives 12.
        Assert.That(objEval.Eval("2+3*4-6/3"), [Is].EqualTo(12))
        Assert.That(objEval.Eval("(2+3)*4"), [Is].EqualTo(20))
        Assert.That(objEval.Eval("-3+5*-2"), [Is].EqualTo(-13))
        ' -(2)*80/2 gives -80, with X taken from the GetVariable handler.
        Assert.That(objEval.Eval("-(1.5+0.5)*X/2"), [Is].EqualTo(-80))
        ' The handler sets a value only for X, so Y is left unresolved.
        Assert.Throws(Of ArgumentException)(Sub() objEval.Eval("Y+1"))
        Assert.Throws(Of FormatException)(Sub() objEval.Eval("(1+2"))
    End Sub

End Class
