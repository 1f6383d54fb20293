Imports System.Reflection

''' <summary>Starts the program's windows as the program does and drives them as a user would.</summary>
Module Helpers

    Public ReadOnly EcuLines As String() = {"INIT 00 00 00 00", "FE 01", "FF 02", "FD 03", "17 33", "21 20 40", "07 5A", "06 28", "1C 50", "3B 05", "3C 02", "82 32", "CLEAR CA 3B 3C", "CA 00"}

    ''' <summary>The main window, shown so that its Load runs.</summary>
    Function NewMainWindow() As EvteTo.frmDataLogger
        Dim frm As New EvteTo.frmDataLogger
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>Writes an ECU file for the FTDI stand-in and points it there; Nothing unplugs it.</summary>
    Sub PlugEcu(ByVal sLines As String())
        Dim sFile As String = Nothing
        If sLines IsNot Nothing Then
            sFile = Path.GetTempFileName()
            File.WriteAllLines(sFile, sLines)
        End If
        Environment.SetEnvironmentVariable("EVTETO_ECU_FILE", sFile)
    End Sub

    ''' <summary>Runs actDo once iReadings more readings have been counted, while the logger's loop runs.</summary>
    Sub AfterReadings(ByVal frm As EvteTo.frmDataLogger, ByVal iReadings As Integer, ByVal actDo As Action)
        Dim iStart As Integer = Readings(frm)
        Dim tmr As New Timer With {.Interval = 20}
        AddHandler tmr.Tick, Sub()
                                 If Readings(frm) >= iStart + iReadings Then
                                     tmr.Stop()
                                     actDo()
                                 End If
                             End Sub
        tmr.Start()
    End Sub

    Function Readings(ByVal frm As EvteTo.frmDataLogger) As Integer
        Return CInt(Field(frm, "m_lDataCount"))
    End Function

    ''' <summary>Logs over the FTDI stand-in until iReadings readings came, running actDuring first.</summary>
    Sub LogSession(ByVal frm As EvteTo.frmDataLogger, ByVal iReadings As Integer, Optional ByVal actDuring As Action = Nothing)
        AfterReadings(frm, iReadings, Sub()
                                          If actDuring IsNot Nothing Then actDuring()
                                          frm.cmdStartStopDataLogger.PerformClick()
                                      End Sub)
        frm.cmdStartStopDataLogger.PerformClick()
    End Sub

    Function Field(ByVal obj As Object, ByVal sName As String) As Object
        Return obj.GetType.GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function

    ''' <summary>Closes every message box and other dialog shown while actDo runs and returns "caption: text" of each message box.</summary>
    Function MessagesWhile(ByVal actDo As Action) As List(Of String)
        Dim lstMessages As New List(Of String)
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList
                                     If frmOpen.GetType.Name = "MessageBoxForm" Then
                                         lstMessages.Add(frmOpen.Text & ": " & Field(frmOpen, "msgbox_text"))
                                         frmOpen.Close()
                                     ElseIf frmOpen.Modal Then
                                         frmOpen.Close()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        actDo()
        tmr.Stop()
        Return lstMessages
    End Function

    ''' <summary>The lines of the newest log file under SavedDataLogs.</summary>
    Function NewestLog() As String()
        Return File.ReadAllLines(LogFiles.Last)
    End Function

    Function LogFiles() As String()
        Return Directory.GetFiles(Path.Combine(Application.StartupPath, "SavedDataLogs"), "*.csv").OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).ToArray
    End Function

    Function Reading(ByVal frm As EvteTo.frmDataLogger, ByVal sDisplay As String) As String
        Return frm.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = sDisplay).SubItems(3).Text
    End Function

    Sub TickOnly(ByVal frm As EvteTo.frmDataLogger, ByVal ParamArray sDisplays As String())
        For Each lstItem As ListViewItem In frm.ListView1.Items
            lstItem.Checked = sDisplays.Contains(lstItem.Text)
        Next
    End Sub

End Module
