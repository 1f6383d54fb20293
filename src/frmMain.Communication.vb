' Runs a serial data-logging session from the main form over one of two transports: an FTDI device
' reached through FT_* calls on FT_Handle, or an Rs232 object in moRS232. iInterface picks the
' transport, and the sending, break-signal and reading routines branch on it. The start/stop
' button's caption doubles as the session state. Starting picks a logging path, and
' ResetStartDataLogger then restores the UI and closes the log file, port and FTDI handle.
' Stopping only sets m_bCancelled, which the read loops poll between DoEvents calls. Each reply's
' second byte lands in m_intLastResponse, and CSV rows are appended through objLogFile.
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to FTDI when optFTDI is checked at start, and to ComPort by StartRS232Logger. Nothing
    ''' else here resets it, so the last choice carries into later sends and reads.
    ''' </summary>
    Dim iInterface As InterfaceType
    ''' <summary>
    ''' Nothing while file logging is off; WriteLogMain silently skips writing in that case, and
    ''' ResetStartDataLogger closes and clears it.
    ''' </summary>
    Dim objLogFile As System.IO.StreamWriter
    ''' <summary>
    ''' Row number for CSV rows. It is incremented before each write and not reset here, so
    ''' numbering continues across sessions.
    ''' </summary>
    Dim lCounter As Long
    Dim m_ByteRecvCount As Integer
    ''' <summary>
    ''' Set True by the stop click. Start paths clear it, and read loops end or return quietly when
    ''' they see it.
    ''' </summary>
    Dim m_bCancelled As Boolean
    ''' <summary>
    ''' Set by GetResponseB when its one-second wait runs out or a read throws, and by GetResponse
    ''' on a short read after cancellation.
    ''' </summary>
    Dim m_bInitTimeout As Boolean
    Dim m_sLastResponse As String
    Dim m_bytWideBandInput() As Byte
    ''' <summary>
    ''' Byte at index 1 of the latest reply; GetResponseB sets it to 0 after a timeout or cancel.
    ''' </summary>
    Dim m_intLastResponse As Integer
    ''' <summary>
    ''' Counts GetResponseB waits that ended by timeout or cancel; it goes back to 0 when a reply of
    ''' at least two bytes arrives.
    ''' </summary>
    Dim m_bTimeoutCount As Integer
    ''' <summary>
    ''' 1 or 2, chosen by the COM radio buttons.
    ''' </summary>
    Dim miComPort As Integer
    ''' <summary>
    ''' Performance-counter ticks per second, queried once on first use; 0 means not yet queried.
    ''' </summary>
    Dim m_liPerfFreq As Long

    ''' <summary>
    ''' Start of the interval that IsTimeout measures; only IsTimeout() without an argument restarts
    ''' it.
    ''' </summary>
    Dim m_StartTime As Date
    ''' <summary>
    ''' Written as the first line of every CSV file CreateLogFile opens.
    ''' </summary>
    Dim sbLogHeader As System.Text.StringBuilder

    Friend WithEvents optCom1 As System.Windows.Forms.RadioButton
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents txtBaudrate As System.Windows.Forms.TextBox
    Private WithEvents moRS232 As Rs232
    Friend WithEvents lbHex As System.Windows.Forms.ListBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents cmdStartStopDataLogger As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ListView1 As EvteTo.ListViewWithBackground
    Friend WithEvents cmdRefreshDTC As System.Windows.Forms.Button
    Friend WithEvents cboECU As System.Windows.Forms.ComboBox
    Friend WithEvents optFTDI As System.Windows.Forms.RadioButton

#Region "Multiprotocol Functions"
#Region "ComPort Functions"

    ''' <summary>
    ''' Builds a fresh Rs232 from miComPort and the baud and timeout text boxes. Bad numbers or an
    ''' open failure are only shown in a message box, so callers continue with a port that may not
    ''' be open.
    ''' </summary>
    Private Sub OpenComPort()

        moRS232 = New Rs232

        Try
            ' Set port settings
            With moRS232
                .Port = miComPort
                .BaudRate = Integer.Parse(Me.txtBaudrate.Text)
                .DataBit = 8
                .StopBit = Rs232.DataStopBit.StopBit_1
                .Parity = Rs232.DataParity.Parity_None
                .Timeout = Integer.Parse(Me.txtTimeout.Text)
            End With

            ' Start monitoring the port
            moRS232.Open()

        Catch ex As Exception

            MessageBox.Show(ex.Message, "Connection Error", MessageBoxButtons.OK)

        Finally
        End Try

    End Sub
#End Region

    Private Sub StartStopDataLogger()

        Dim bFoundFTDICheckedBox As Boolean
        Dim oItem As ListViewItem

        Try
            ' The caption is the state flag, so this literal, including the access-key ampersand,
            ' must match what ResetStartDataLogger writes back.
            If cmdStartStopDataLogger.Text = "&Start DataLogger" Then
                cmdStartStopDataLogger.Text = "&Stop Datalogger"
                If mnuLoggingColor.Checked Then : SetLoggingStatusColour(System.Drawing.Color.Yellow) : End If
                ' The menu is removed for the session and restored in ResetStartDataLogger.
                Me.Menu = Nothing
                cmdRefreshDTC.Enabled = False
                Me.txtLog.Text = ""
                m_bCancelled = False

                lbHex.Items.Clear()

                If optFTDI.Checked Then : iInterface = InterfaceType.FTDI : End If

                ' Only a checked item whose Tag is not "WideBandAF" counts, so a checked wideband
                ' item alone takes the no-items branch below.
                For Each oItem In Me.ListView1.Items
                    If oItem.Checked = True And oItem.Tag <> "WideBandAF" Then
                        bFoundFTDICheckedBox = True
                        Exit For
                    End If
                Next


                If bFoundFTDICheckedBox = False Then
                    'This section is for where no PIDS have been checked and the datalogger
                    '  button has been pressed. This can logs default. 
                    CreateLogFile()
                    If mnuLoggingColor.Checked Then : SetLoggingStatusColour(System.Drawing.Color.FromArgb(68, 204, 68)) : End If
                    LogDataItems(True)
                ElseIf iInterface = InterfaceType.FTDI Then
                    StartFTDILogger(cboECU.Text)
                    CreateLogFile()
                    If mnuLoggingColor.Checked Then : SetLoggingStatusColour(System.Drawing.Color.FromArgb(68, 204, 68)) : End If
                    LogDataItems(False)
                Else
                    ' Blocks in StartRS232Logger's polling loop until the stop click sets
                    ' m_bCancelled.
                    Call StartRS232Logger()
                End If
                ' Reached when the chosen branch returns, restoring the UI and closing whatever
                ' was opened.
                ResetStartDataLogger()
            Else
                m_bCancelled = True
                cmdStartStopDataLogger.Text = "Closing DataLogger"
            End If

        Catch ex1 As System.InvalidOperationException
            WriteLog(ex1.Message, LogType.Err)
            MessageBox.Show(ex1.Message, "EvteTo DataLogger")
            ResetStartDataLogger()

        Catch ex As Exception
            WriteLog(ex.Message, LogType.Err)
            ResetStartDataLogger()
        End Try
    End Sub

    Private Sub SetLoggingStatusColour(ByVal c As System.Drawing.Color)

        lbHex.BackColor = c : txtLog.BackColor = c

    End Sub

    ''' <summary>
    ''' The button and both menu items share this toggle, so each one starts or stops depending on
    ''' the caption.
    ''' </summary>
    Private Sub cmdStartStopDataLogger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStartStopDataLogger.Click, mnuStartDataLogger.Click, mnuStopDataLogger.Click
        Call StartStopDataLogger()
    End Sub

    ''' <summary>
    ''' Creates a file only when cmdLogToFile is checked. The name carries a timestamp to the
    ''' second, and append mode means two starts within one second share a file.
    ''' </summary>
    Public Sub CreateLogFile()

        Dim sLogFileName As String


        If cmdLogToFile.Checked = True Then
            ' Open log file for writing
            sLogFileName = Application.StartupPath & "\SavedDataLogs\" & "EvteToDataLog_" & Format(Now, "yyyy.MM.dd_HH.mm.ss") & ".csv"
            objLogFile = New System.IO.StreamWriter(sLogFileName, True)
            ' Flushed at once so the header is on disk even if no rows follow.
            objLogFile.WriteLine(sbLogHeader.ToString)
            objLogFile.Flush()
        End If
    End Sub
    ''' <summary>
    ''' Each cleanup step has its own empty Try, so a missing log file or an unopened port does not
    ''' stop the later steps. It runs after both successful and failed starts.
    ''' </summary>
    Public Sub ResetStartDataLogger()

        cmdStartStopDataLogger.Text = "&Start DataLogger"
        SetLoggingStatusColour(System.Drawing.Color.FromName("Window"))
        Me.Menu = MainMenu1
        cmdRefreshDTC.Enabled = True
        Call WriteLog("Datalogger Ended.", LogType.Info)
        Call Application.DoEvents()

        Try : objLogFile.Close() : Catch ex As Exception : End Try
        objLogFile = Nothing

        Try : If moRS232 IsNot Nothing Then : If moRS232.IsOpen = True Then : moRS232.Close() : End If : End If : Catch ex As Exception : End Try

        ' FT_Close runs whichever transport was used, and any error is ignored.
        Try : FT_Status = FT_Close(FT_Handle) : Catch ex As Exception : End Try

    End Sub

    ''' <summary>
    ''' Sends exactly one character built from the hex text. For example, "1A" becomes 26 and is
    ''' written as Chr(26). Only the FTDI path checks the write status.
    ''' </summary>
    Public Sub SendHex(ByVal sHexString As String)
        Dim TxBytes As Integer

        If iInterface = InterfaceType.FTDI Then
            FT_Status = FT_Write_String(FT_Handle, CStr(Chr(HexToDec(sHexString))), 1, TxBytes)
            If FT_Status <> FT_OK Then
                Throw New System.ApplicationException("Write command error. FT_Status = " & FT_Status.ToString)
            End If
        Else
            moRS232.Write(CStr(Chr(HexToDec(sHexString))))
        End If

    End Sub

    ''' <summary>
    ''' During a running session the request is only placed in txtRequest, with continuous mode off
    ''' and the response box cleared. Otherwise a short FTDI session is opened, one byte is sent and
    ''' a two-byte reply is read. The Finally closes that session even if the send or read throws.
    ''' </summary>
    Public Sub SendSingleCommand(ByVal sHexString As String)
        If cmdStartStopDataLogger.Text <> "&Start DataLogger" Then
            chkCont.Checked = False
            txtRequest.Text = sHexString
            txtResponse.Text = ""

        Else
            m_bCancelled = False
            txtLog.Text = ""

            StartFTDILogger("EFI")
            Try
                SendHex(sHexString)
                WaitForResponse()
            Finally
                EndFTDIDataLogging("")
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Row layout is counter, date, time with five fractional digits, then sNotes, then the entry.
    ''' The default "," puts the entry in its own column, for example
    ''' "3,&lt;date&gt;,&lt;time&gt;,12,34".
    ''' </summary>
    Public Sub WriteLogMain(ByVal sLogEntry As String, Optional ByVal sNotes As String = ",")
        If objLogFile Is Nothing Then : Exit Sub : End If

        lCounter += 1

        objLogFile.WriteLine(lCounter & "," & Format(Now, "yyyy-MM-dd") & "," & Format(Now, "HH:mm:ss.fffff") & sNotes & sLogEntry)
        objLogFile.Flush()
    End Sub

    ''' <summary>
    ''' Debug entries are dropped before reaching the screen. The DoEvents below also lets a pending
    ''' stop click run, which is how the polling loops see m_bCancelled.
    ''' </summary>
    Public Sub WriteLog(ByVal sLogEntry As String, Optional ByVal lType As LogType = LogType.Info)
        Select Case lType
            Case LogType.Info : sLogEntry = "Info: " + sLogEntry
            Case LogType.Request : sLogEntry = "Request: " + sLogEntry
            Case LogType.Response : sLogEntry = "Response: " + sLogEntry
            Case LogType.Err : sLogEntry = "Error: " + sLogEntry
            Case LogType.Debug : Exit Sub
        End Select

        txtLog.Text &= sLogEntry & vbNewLine

        Call Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Holds the line in break state for 1800 ms, then releases it. The hex argument is only used
    ''' in the log message, and the received-byte count is cleared afterwards.
    ''' </summary>
    Private Sub SendInitAt5Baud(ByVal sHexString As String)
        WriteLog("Initialising At 5 baud 0x" & sHexString & "...", LogType.Info)
        TimerWait(1)

        If iInterface = InterfaceType.FTDI Then

            FT_SetBreakOn(FT_Handle)

            TimerWait(1800)
            FT_SetBreakOff(FT_Handle)

        Else

            moRS232.SetBreak()
            TimerWait(1800)
            moRS232.ClearBreak()

        End If

        m_ByteRecvCount = 0

        WriteLog("Initialisation Complete...", LogType.Info)

    End Sub

#End Region

    ''' <summary>
    ''' Opens the port if needed and purges both buffers. Events are disabled, so reads are polled
    ''' here rather than delivered to moRS232_CommEvent.
    ''' </summary>
    Private Sub StartRS232Logger()

        If moRS232 Is Nothing OrElse moRS232.IsOpen = False Then : OpenComPort() : End If

        moRS232.PurgeBuffer(Rs232.PurgeBuffers.RXClear Or Rs232.PurgeBuffers.TxClear)
        m_bCancelled = False
        Call moRS232.DisableEvents()

        iInterface = InterfaceType.ComPort


        ' Each pass pumps the UI and then asks for 4 bytes; only a processed stop click ends the
        ' loop.
        While m_bCancelled = False
            Call Application.DoEvents()
            GetResponseB(4)
        End While
        WriteLog("DataLogging Ended", LogType.Info)
        cmdStartStopDataLogger.Text = "&Start DataLogger"

    End Sub

    ''' <summary>
    ''' A fixed two-byte read; it goes through FT_Read_Bytes, so it only applies to the FTDI
    ''' transport.
    ''' </summary>
    Public Sub WaitForResponse()
        GetResponse(2)
    End Sub

    ''' <summary>
    ''' Reads digits from right to left, multiplying each by a growing power of 16. For example,
    ''' "1A" gives A=10×1, then 1×16, for a total of 26. Any non-hex character makes the whole
    ''' result 0, and an empty string also returns 0.
    ''' </summary>
    Public Function HexToDec(ByVal sHex As String) As Integer
        Dim sSingleDigit, sValue As String
        Dim i, iValue, iLen, iFactor, imax As Integer

        imax = 1
        iFactor = 0

        iLen = Len(sHex)

        For i = iLen To 1 Step -1
            sSingleDigit = UCase(Mid(sHex, i, 1))

            If sSingleDigit = "A" Then
                iValue = 10
            ElseIf sSingleDigit = "B" Then
                iValue = 11
            ElseIf sSingleDigit = "C" Then
                iValue = 12
            ElseIf sSingleDigit = "D" Then
                iValue = 13
            ElseIf sSingleDigit = "E" Then
                iValue = 14
            ElseIf sSingleDigit = "F" Then
                iValue = 15
            ElseIf (Asc(Mid(sHex, i, 1)) > 47) And (Asc(Mid(sHex, i, 1)) < 58) Then
                iValue = CInt(Mid(sHex, i, 1))
            Else
                HexToDec = 0
                Exit Function
            End If

            iValue = iValue * imax
            iFactor = iFactor + iValue
            imax = imax * 16
        Next i

        HexToDec = iFactor
    End Function

    Public Sub Sleep(ByVal milliseconds As Integer)
        Thread.Sleep(milliseconds)
    End Sub

    ''' <summary>
    ''' Converts milliseconds to counter ticks. For example, a frequency of 10,000,000 and 1800 ms
    ''' gives 18,000,000 ticks. It sleeps 1 ms per pass until fewer than 5 ticks remain, then spins.
    ''' If a counter query fails, it shows a message and returns without waiting.
    ''' </summary>
    Public Sub TimerWait(ByVal milliseconds As Long)

        Dim lCurrent, lStart, lNeeded As Long
        Dim bRet As Boolean

        If m_liPerfFreq = 0 Then
            bRet = QueryPerformanceFrequency(m_liPerfFreq)
            If bRet = False Then
                MessageBox.Show("TimerWait failed on call to QueryPerformanceFrequency")
                Exit Sub
            End If
        End If

        lNeeded = CLng(m_liPerfFreq * milliseconds)
        ' The division yields a Double that is rounded back into the Long.
        lNeeded = lNeeded / 1000
        bRet = QueryPerformanceCounter(lStart)

        If bRet = False Then
            MessageBox.Show("TimerWait failed on call to QueryPerformanceCounter")
            Exit Sub
        End If

        Dim lLast As Long
        lLast = 0

        While lLast < lNeeded
            If lNeeded - lLast < 5 Then
                ' Too tight a loop forces the app to a level that can hand the device driver 
                ' DPCs so we need to check our time let's get on with doing things.
            Else
                Thread.Sleep(1)
            End If

            bRet = QueryPerformanceCounter(lCurrent)
            If bRet = False Then
                MessageBox.Show("TimerWait failed on call to QueryPerformanceCounter")
                Exit Sub
            End If

            lLast = lCurrent - lStart

        End While
    End Sub

    ''' <summary>
    ''' With no argument it restarts the clock and returns False. With a count it returns True only
    ''' once the whole seconds DateDiff reports exceed that count, so IsTimeout(1) needs more than
    ''' one second.
    ''' </summary>
    Public Function IsTimeout(Optional ByVal iSeconds As Integer = -1) As Boolean
        If iSeconds = -1 Then
            m_StartTime = Date.Now
        Else
            If DateDiff(DateInterval.Second, m_StartTime, Date.Now()) > iSeconds Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Closes the port, then saves the window bounds and the logging-colour choice to the XML
    ''' settings file. Any error is swallowed so closing is never blocked.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Try
            If Not moRS232 Is Nothing Then
                moRS232.DisableEvents()
                If moRS232.IsOpen = True Then : moRS232.Close() : End If
            End If

            Dim objSettings As New XMLSettings(Application.StartupPath + "\SavedSettings\" & "EvteTo.xml")
            objSettings.SaveSetting("Forms", "EvteTo_Top", Me.Top)
            objSettings.SaveSetting("Forms", "EvteTo_Left", Me.Left)
            objSettings.SaveSetting("Forms", "EvteTo_Width", Me.Width)
            objSettings.SaveSetting("Forms", "EvteTo_Height", Me.Height)

            objSettings.SaveSetting("Settings", "LoggingColorChecked", mnuLoggingColor.Checked.ToString)
            If bIsErrorLog = True Then
                Dim strAppDir As String
                strAppDir = Application.StartupPath + "\" + "EvteToErrorLog_" & Format(Now, "yyyy.MM.dd") & ".csv"
            End If
        Catch ex As Exception

        End Try

    End Sub

#Region "FTDI"
    ''' <summary>
    ''' Drops and then raises DTR; FT_Status keeps only the result of the raise.
    ''' </summary>
    Public Function ToggleDTRLine()
        FT_Status = FT_ClrDtr(FT_Handle)
        FT_Status = FT_SetDtr(FT_Handle)
    End Function


    ''' <summary>
    ''' Waits in 10 ms event waits until the receive queue holds BytesToRead bytes. There is no time
    ''' limit or cancel check, so only enough bytes or a non-OK status ends the wait. The buffer
    ''' holds 256 bytes.
    ''' </summary>
    Private Sub GetResponseBB(ByVal BytesToRead As Integer)
        Dim BytesReceived As Integer
        Dim bytStringArray(255) As Byte
        Dim MaskEvent As Integer
        Dim i As Integer
        Dim hEvent As Integer
        Dim lpName As String = ""

        hEvent = CreateEvent(Nothing, Nothing, Nothing, lpName)

        MaskEvent = 1

        FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)

        If FT_Status <> FT_OK Then
            Throw New System.ApplicationException("FTDI bytes waiting to be read Error - " & FT_Status)
        End If
        If FT_RxQ_Bytes < BytesToRead Then
            Do
                FT_Status = FT_SetEventNotification(FT_Handle, MaskEvent, hEvent)
                WaitForSingleObject(hEvent, 10)
                FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)

                If FT_Status <> FT_OK Then
                    Throw New System.ApplicationException("FTDI bytes waiting to be read Error - " & FT_Status)
                End If
            Loop While (FT_RxQ_Bytes < BytesToRead)

        End If
        FT_Status = FT_Read_Bytes(FT_Handle, bytStringArray(0), BytesToRead, BytesReceived)

        If FT_Status = FT_OK Then
            If BytesReceived = BytesToRead Then
                Try
                    For i = 0 To (BytesReceived - 1)
                        ' Only the byte at index 1 is kept.
                        If i = 1 Then : m_intLastResponse = Convert.ToInt32(bytStringArray(i)) : End If
                    Next i
                Catch ex As Exception
                    WriteLog("LastResponse Error iBytesReceived: " & BytesReceived, LogType.Err)
                    m_bCancelled = True
                End Try
            Else
                Throw New System.ApplicationException("FTDI Read Timeout")
            End If
        Else
            Throw New System.ApplicationException("FTDI Read Error")
        End If
    End Sub

    ''' <summary>
    ''' Reads once and relies on the device's own read timeout. A short read or error throws, unless
    ''' the session was already cancelled, in which case it sets the flags and returns.
    ''' </summary>
    Private Sub GetResponse(ByVal BytesToRead As Integer)
        Dim BytesReceived As Integer
        Dim bytStringArray(255) As Byte
        Dim i As Integer

        FT_Status = FT_Read_Bytes(FT_Handle, bytStringArray(0), BytesToRead, BytesReceived)
        If FT_Status = FT_OK Then

            If BytesReceived = BytesToRead Then

                For i = 0 To (BytesReceived - 1)
                    ' Each pass overwrites the text, so only the last byte's two-digit hex
                    ' remains. For example, bytes 10 and AB leave "AB" and a last response of 171.
                    m_sLastResponse = bytStringArray(i).ToString("X2")
                    If i = 1 Then : m_intLastResponse = Convert.ToInt32(bytStringArray(i)) : End If
                Next i

            Else
                If m_bCancelled = False Then
                    Throw New System.ApplicationException("FTDI Read Timeout")
                Else
                    m_bCancelled = True
                    m_bInitTimeout = True
                    Exit Sub
                End If
            End If
        Else
            If m_bCancelled = False Then
                Throw New System.ApplicationException("FTDI Read Error")
            Else
                m_bCancelled = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' On FTDI it polls the queue until enough bytes arrive, a cancel is seen, or one second
    ''' passes. On RS232 it reads through Rs232 and takes its InputStream. Failures are logged as
    ''' Info and marked as a timeout instead of being rethrown.
    ''' </summary>
    Private Sub GetResponseB(ByVal BytesToRead As Integer)
        Dim BytesReceived As Integer
        Dim bytStringArray() As Byte
        Dim i As Integer

        WriteLog("GetResponse Start", LogType.Debug)

        Try

            If iInterface = InterfaceType.FTDI Then

                FT_RxQ_Bytes = 0 'reset bytes received count

                ' The loop below ends only on enough bytes, a cancel, or m_bInitTimeout, which is
                ' set once the timeout clock runs out.
                IsTimeout()
                Do

                    WriteLog("Response Get QueueStatus", LogType.Debug)
                    FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)
                    WriteLog("Response End QueueStatus RxBytes: " & FT_RxQ_Bytes, LogType.Debug)
                    If FT_Status <> FT_OK Then
                        Throw New System.ApplicationException("FTDI Read Error")
                    End If
                    WriteLog("Response End QueueStatus End StatusOK", LogType.Debug)

                    If FT_RxQ_Bytes >= BytesToRead Then
                        WriteLog("Response Enough Bytes found - " & FT_RxQ_Bytes, LogType.Debug)
                        Exit Do 'there should be enough control chars now
                    End If
                    ' Measured from the IsTimeout() call just before the loop.
                    If IsTimeout(1) Then m_bInitTimeout = True

                Loop Until FT_RxQ_Bytes >= BytesToRead Or m_bCancelled = True Or m_bInitTimeout = True

                ' Nothing is read here, so any partial reply stays queued for the next call.
                If m_bCancelled = True Or m_bInitTimeout = True Then
                    m_bTimeoutCount += 1 ' we want to timeout the ECU if m_bCancelled is true i.e. 2 successive ECU timeout
                    m_intLastResponse = 0

                    Exit Sub
                Else

                    ' The buffer is sized to everything queued, not just BytesToRead. For example,
                    ' asking for 4 with 6 queued reads all 6.
                    ReDim bytStringArray(FT_RxQ_Bytes - 1)
                    FT_Status = FT_Read_Bytes(FT_Handle, bytStringArray(0), bytStringArray.Length, BytesReceived)
                    If FT_Status <> FT_OK Then
                        Throw New System.ApplicationException("FTDI FT_Read_Bytes Error - " & FT_Status)
                    End If
                End If
            Else
                moRS232.Read(BytesToRead)
                bytStringArray = moRS232.InputStream
                BytesReceived = bytStringArray.Length

            End If

            ' A reply shorter than two bytes leaves both the last response and the timeout count
            ' unchanged.
            For i = 0 To (BytesReceived - 1)
                If i = 1 Then : m_intLastResponse = Convert.ToInt32(bytStringArray(i)) : m_bTimeoutCount = 0 : End If
            Next i
            WriteLog("Response End", LogType.Debug)
        Catch ex As Exception
            WriteLog(ex.Message, LogType.Info)
            m_bInitTimeout = True
            Exit Sub
        End Try

    End Sub

#End Region

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checked is not tested, so this runs for both buttons on every change; any sender other than
    ''' optCom1 gives port 2.
    ''' </summary>
    Private Sub optCom1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCom2.CheckedChanged, optCom1.CheckedChanged
        If sender Is optCom1 Then : miComPort = 1 : Else : miComPort = 2 : End If
    End Sub

    ''' <summary>
    ''' Returns True when it opened the port, either because none was open or because the open one
    ''' ran at another baud rate. For example, an open port at 9600 asked for 19200 is closed,
    ''' reopened and returns True. It returns False when nothing changed.
    ''' </summary>
    Public Function WideBandComPortOpen(ByVal iBaudRate As Integer) As Boolean

        If moRS232 Is Nothing OrElse moRS232.IsOpen = False Then
            OpenWideBandComPort(iBaudRate)
            Return True
        Else
            If moRS232.BaudRate <> iBaudRate Then
                moRS232.Close()
                OpenWideBandComPort(iBaudRate)
                Return True
            Else
                Return False

            End If
        End If

    End Function

    ''' <summary>
    ''' Uses the first checked wdCom option; if none is checked, Port keeps whatever Rs232 sets by
    ''' default. Assigning a new object to the WithEvents field moves the CommEvent handler to it.
    ''' </summary>
    Private Sub OpenWideBandComPort(ByVal iBaudRate As Integer)

        moRS232 = New Rs232

        With moRS232

            If wdCom1.Checked Then
                .Port = 1
            ElseIf wdCom2.Checked Then
                .Port = 2
            ElseIf wdCom3.Checked Then
                .Port = 3
            ElseIf wdCom4.Checked Then
                .Port = 4
            ElseIf wdCom5.Checked Then
                .Port = 5
            ElseIf wdCom6.Checked Then
                .Port = 6
            ElseIf wdCom7.Checked Then
                .Port = 7
            ElseIf wdCom8.Checked Then
                .Port = 8
            ElseIf wdCom9.Checked Then
                .Port = 9

            End If
            .BaudRate = iBaudRate
            .DataBit = 8
            .StopBit = Rs232.DataStopBit.StopBit_1
            .Parity = Rs232.DataParity.Parity_None
            .Timeout = Integer.Parse(Me.txtTimeout.Text)
        End With

        moRS232.Open()
        ' Discards bytes left from before the open.
        moRS232.ClearInputBuffer()

    End Sub

    ''' <summary>
    ''' Reacts only when the RxChar bit is set, passing the stored bytes and the new InputStream to
    ''' ConcatBytes and keeping the result.
    ''' </summary>
    Private Sub moRS232_CommEvent(ByVal source As Rs232, ByVal Mask As Rs232.EventMasks) Handles moRS232.CommEvent

        If (Mask And Rs232.EventMasks.RxChar) > 0 Then 'Data has been added to the input buffer
            m_bytWideBandInput = ConcatBytes(m_bytWideBandInput, moRS232.InputStream)
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the hex list empties it.
    ''' </summary>
    Private Sub lbHex_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbHex.DoubleClick
        lbHex.Items.Clear()

    End Sub
End Class
