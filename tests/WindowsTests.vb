''' <summary>Gauges, graphs, playback and DTCs, each driven from the main window.</summary>
<TestFixture>
Public Class WindowsTests

    <SetUp>
    Public Sub PlugIn()
        PlugEcu(EcuLines)
        ' The gauge and graph lists are shared beyond any one window. Clearing them makes index 0
        ' this test's first gauge or graph.
        EvteTo.lstGauges.Clear()
        EvteTo.lstGraphs.Clear()
    End Sub

    ''' <summary>Add New Gauge Widget with the given data item on the template's pointer.</summary>
    Private Function AddGauge(ByVal frm As EvteTo.frmDataLogger, ByVal sDataItem As String, Optional ByVal sRefresh As String = "0.0") As List(Of String)
        ' The Add New window opens as a form owned by the main window, and the last owned one is
        ' the window just opened.
        frm.cmdAddGauge.PerformClick()
        Dim frmAdd = frm.OwnedForms.OfType(Of EvteTo.frmAddNew).Last
        Assert.That(frmAdd.cboTemplates.Text, [Is].EqualTo("BlueData"))
        ' An empty sDataItem picks nothing, which lets the refusal for a missing data item be
        ' tested.
        If sDataItem <> "" Then DataItemMenu(frmAdd.ContextMenu1, "Gauge: Default / Pointer: Default", sDataItem).PerformClick()
        frmAdd.txtRefreshRate.Text = sRefresh
        ' Messages raised by Add are collected and closed, so that the click can return.
        Dim lstMessages = MessagesWhile(Sub() frmAdd.cmdAdd.PerformClick())
        frmAdd.Close()
        Return lstMessages
    End Function

    Private Function DataItemMenu(ByVal mnuContext As ContextMenu, ByVal sPointer As String, ByVal sDataItem As String) As MenuItem
        ' The lookup has two levels: the pointer's submenu, then the data item within it. First
        ' throws if either is missing.
        Return mnuContext.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = sPointer).MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = sDataItem)
    End Function

    ''' <summary>Logs AYC Lateral G, whose rows have no column for an EFI item; logging must go on.</summary>
    Private Sub LogAycSession(ByVal frm As EvteTo.frmDataLogger)
        ' Index 1 switches to the AYC list, whose rows have no EFI columns.
        frm.cboECU.SelectedIndex = 1
        TickOnly(frm, "AYC Lateral G")
        LogSession(frm, 3)
        Assert.That(frm.txtLog.Text, Does.Not.Contain("Error:"))
    End Sub

    <Test>
    Public Sub GaugeTakesTheItemsScaleAndFollowsTheLog()
        Dim frm = NewMainWindow()
        Assert.That(AddGauge(frm, "Engine RPM"), [Is].Empty)
        Dim frmGauge As EvteTo.frmGauge = EvteTo.lstGauges(0)
        Dim objDial = frmGauge.GaugeContainer1.CircularGauges("Default")
        ' The scale comes from the data item: 0 to 8000 for Engine RPM.
        Assert.That({objDial.Scales(0).Minimum, objDial.Scales(0).Maximum}, [Is].EqualTo({0, 8000}))
        LogSession(frm, 12)
        ' The pointer holds the same value as the list's last reading.
        Assert.That(objDial.Pointers("Default").Value, [Is].EqualTo(CDbl(Reading(frm, "Engine RPM"))))
        ' Another ECU's rows have no Engine RPM, so the pointer keeps its value.
        Dim dRpm = objDial.Pointers("Default").Value
        LogAycSession(frm)
        Assert.That(objDial.Pointers("Default").Value, [Is].EqualTo(dRpm))
        ' Choosing the pointer's data item again clears it.
        DataItemMenu(frmGauge.ContextMenu1, "Gauge: Default / Pointer: Default", "Engine RPM").PerformClick()
        Assert.That(frmGauge.DataRequestItems, [Is].Empty)
        ' Closing the gauge also removes it from the shared lstGauges.
        frmGauge.mnuCloseGauge.PerformClick()
        Assert.That(EvteTo.lstGauges, [Is].Empty)
        frm.Close()
    End Sub

    <Test>
    Public Sub AddGaugeRefusesNoDataItemAndABadRefreshRate()
        Dim frm = NewMainWindow()
        ' Each refusal shows exactly one message and adds no gauge.
        Assert.That(AddGauge(frm, ""), Has.One.Contains("Please select at least one data item"))
        Assert.That(AddGauge(frm, "Coolant Temp", "fast"), Has.One.Contains("Refresh Rate must be a number"))
        Assert.That(EvteTo.lstGauges, [Is].Empty)
        frm.Close()
    End Sub

    <Test>
    Public Sub NewTemplateLeftUnsavedOffersItsPointersDataItems()
        Dim frm = NewMainWindow()
        frm.cmdAddGauge.PerformClick()
        Dim frmAdd = frm.OwnedForms.OfType(Of EvteTo.frmAddNew).Last
        ' The link handler is private, so it is invoked by reflection with no sender and no
        ' arguments.
        frmAdd.GetType.GetMethod("cmdCreateNewTemplate_LinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmAdd, {Nothing, Nothing})
        Dim frmWizard = Application.OpenForms.OfType(Of Dundas.Gauges.Wizard.DundasGaugeWizardForm).Last
        frmWizard.Controls.OfType(Of Button).First(Function(b) b.Text = "Add &Linear Gauge").PerformClick()
        ' Finish on an unsaved template raises a cancel confirmation, which MessagesWhile closes.
        Dim lstMessages = MessagesWhile(Sub() frmWizard.Controls.OfType(Of Button).First(Function(b) b.Text = "&Finish").PerformClick())
        Assert.That(lstMessages, Has.One.Contains("Are you sure you wish to cancel this template?"))

        ' Even though it is unsaved, the new template's Linear1 gauge is offered in the data item
        ' menu.
        DataItemMenu(frmAdd.ContextMenu1, "Gauge: Linear1 / Pointer: Default", "Coolant Temp").PerformClick()
        ' Coolant Temp's scale maximum is 140, the same value checked again after the layout is
        ' reloaded.
        Assert.That(frmAdd.GaugeContainer1.LinearGauges("Linear1").Scales(0).Maximum, [Is].EqualTo(140))
        frmAdd.Close()
        frm.Close()
    End Sub

    <Test>
    Public Sub GaugeLayoutIsSavedAndLoadedBackAndShownOrHidden()
        Dim frm = NewMainWindow()
        AddGauge(frm, "Engine RPM")
        AddGauge(frm, "Coolant Temp")
        EvteTo.lstGauges(0).Location = New Drawing.Point(10, 20)
        EvteTo.lstGauges(1).Location = New Drawing.Point(300, 40)
        Dim sLayout = Path.GetTempFileName()
        ' The layout file path is private, so reflection points it at a temporary file before
        ' saving.
        frm.GetType.GetField("m_sWidgetLayoutFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, sLayout)
        frm.mnuSaveLayout.PerformClick()
        ' ToArray copies the list first, because closing a gauge removes it from lstGauges while
        ' the loop runs.
        For Each frmGauge As EvteTo.frmGauge In EvteTo.lstGauges.ToArray
            frmGauge.mnuCloseGauge.PerformClick()
        Next
        frm.Close()

        frm = NewMainWindow()
        ' Gauges come back in saved order, each with its position and data key.
        frm.LoadGaugeLayout(sLayout)
        Dim frmGauges = EvteTo.lstGauges.Cast(Of EvteTo.frmGauge).ToList
        Assert.That(frmGauges.Select(Function(g) g.Location), [Is].EqualTo({New Drawing.Point(10, 20), New Drawing.Point(300, 40)}))
        ' DataKey holds the item's log column name: RPM and CoolantTemp.
        Assert.That(frmGauges.Select(Function(g) CType(g.DataRequestItems(0), EvteTo.GaugeDataItem).DataKey), [Is].EqualTo({"RPM", "CoolantTemp"}))
        Assert.That(frmGauges(1).GaugeContainer1.CircularGauges(0).Scales(0).Maximum, [Is].EqualTo(140))

        ' The menu toggles: one click hides every gauge, and the next click shows them all again.
        frm.mnuShowHideGauges.PerformClick()
        Assert.That(frmGauges.Select(Function(g) g.Visible), [Is].All.False)
        frm.mnuShowHideGauges.PerformClick()
        Assert.That(frmGauges.Select(Function(g) g.Visible), [Is].All.True)
        frm.Close()
    End Sub

    <Test>
    Public Sub GraphSeriesFollowTheLogAndAreRemovedWhenChosenAgain()
        Dim frm = NewMainWindow()
        frm.cmdRealTimeGraph.PerformClick()
        Dim frmChart As EvteTo.frmChart = EvteTo.lstGraphs(0)
        ' The chart's context menu lists the data items. Clicking an item adds its series, and
        ' clicking it again removes the series.
        Dim mnuItems = frmChart.ContextMenu1.MenuItems.Cast(Of MenuItem).ToList
        Assert.That(mnuItems.Select(Function(m) m.Text), Has.Member("Engine RPM").And.Member("Coolant Temp"))
        mnuItems.First(Function(m) m.Text = "Engine RPM").PerformClick()
        mnuItems.First(Function(m) m.Text = "Coolant Temp").PerformClick()
        LogSession(frm, 12)
        Dim objRpm = frmChart.Chart1.Series("Engine RPM")
        ' One point is added for each logged row.
        Assert.That(objRpm.Points.Count, [Is].EqualTo(EvteTo.dsLogData.Tables(0).Rows.Count))
        ' RPM alternates between 1000 and 2000.
        Assert.That(objRpm.Points.Select(Function(p) p.YValues(0)).Distinct, [Is].EquivalentTo({1000, 2000}))
        Assert.That(frmChart.Chart1.Series("Coolant Temp").Points.Last.YValues(0), [Is].EqualTo(50))

        mnuItems.First(Function(m) m.Text = "Engine RPM").PerformClick()
        Assert.That(frmChart.Chart1.Series.Select(Function(s) s.Name), [Is].EqualTo({"Coolant Temp"}))
        frm.mnuShowHideGraphs.PerformClick()
        Assert.That(frmChart.Visible, [Is].False)
        ' Another ECU's rows have no Coolant Temp, so its series, hidden or not, gets no points.
        Dim iPoints = frmChart.Chart1.Series("Coolant Temp").Points.Count
        LogAycSession(frm)
        ' A hidden chart still follows the log, but AYC rows add nothing to Coolant Temp.
        Assert.That(frmChart.Chart1.Series("Coolant Temp").Points.Count, [Is].EqualTo(iPoints))
        frm.Close()
    End Sub

    <Test>
    Public Sub PlaybackReplaysALoggedFileAndEndsWithItsMessage()
        Dim frm = NewMainWindow()
        ' Over a second passes first, so this session's file is newer by write time than any file
        ' from an earlier test.
        Threading.Thread.Sleep(1100)
        LogSession(frm, 12)
        Dim sLog = LogFiles.Last
        ' Field 4 is RPM; the header line is left out of the row count below.
        Dim sLastRpm = File.ReadAllLines(sLog).Last.Split(","c)(4)
        Dim iRows = File.ReadAllLines(sLog).Length - 1
        frm.Close()

        frm = NewMainWindow()
        frm.LoadPlaybackFile(sLog)
        ' The click plays the whole file before it returns, so the display ends on the file's last
        ' row.
        frm.cmdStartPlayBack.PerformClick()
        Assert.That(Reading(frm, "Engine RPM"), [Is].EqualTo(sLastRpm))
        Assert.That(EvteTo.dsLogData.Tables(0).Rows.Count, [Is].EqualTo(iRows))
        Assert.That(frm.txtLog.Text.TrimEnd, Does.EndWith("Info: PlayBack File complete."))
        Assert.That(frm.cmdStartPlayBack.Text, [Is].EqualTo("Start &Playback"))

        ' With no playback data loaded, the start click still ends with the completion message.
        EvteTo.dsPlayback = Nothing
        frm.cmdStartPlayBack.PerformClick()
        Assert.That(frm.txtLog.Text.TrimEnd, Does.EndWith("Info: PlayBack File complete."))
        frm.Close()
    End Sub

    <Test>
    Public Sub DtcCheckListsFlaggedCodesAndNoneAfterAClear()
        Dim frm = NewMainWindow()
        frm.cmdRefreshDTC.PerformClick()
        ' 3B answers 05 (bits 0 and 2), 3C answers 02 (bit 1).
        Assert.That(frm.txtTroubleCodes.Lines.Where(Function(l) l <> ""), [Is].EqualTo({"P0130 Oxygen Sensor Circuit", "P0105 Barometric Pressure Sensor Circuit", "P0500 Vehicle Speed Sensor"}))
        ' A clear followed by a fresh refresh, which must now report no codes.
        frm.cmdClearDTC.PerformClick()
        frm.cmdRefreshDTC.PerformClick()
        Assert.That(frm.txtTroubleCodes.Text, [Is].EqualTo("No DTCs stored."))

        PlugEcu(Nothing)
        frm.cmdRefreshDTC.PerformClick()
        Assert.That(frm.txtLog.Text, Does.Contain("Error: No FTDI Devices Found"))
        frm.Close()
    End Sub

End Class
