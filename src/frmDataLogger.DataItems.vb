' Runs an FTDI USB serial link to a vehicle ECU and records samples from it, from a wideband
' sensor, or from a replayed file. LoadDataItemsListView comes first: it builds the list rows from
' XML, the CSV header and dsLogData, whose columns LogDataItems fills by each item's Tag.
' StartFTDILogger opens and configures the device and brings up the ECU link. LogDataItems then
' loops until m_bCancelled is set, sending each pass to the list, the DataTable, an optional log
' file, charts and gauges. Eval turns each ECU reply held in m_intLastResponse into a value,
' TimerSpeed_Tick derives a rate from m_lDataCount, EndFTDIDataLogging closes the handle, and two
' helpers read and write registry settings.
Imports System.Threading
Imports System.Text
Imports System.Xml
Imports System.IO
Imports Microsoft.Win32


Partial Public Class frmDataLogger

  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Opens the first FTDI device, configures it from the baud and timeout text boxes, then brings
  ''' the ECU link up. Every driver call here that does not return FT_OK raises an exception with a
  ''' step-specific message. sInitECU picks the extra handshake bytes sent at the end.
  ''' </summary>
  Public Sub StartFTDILogger(ByVal sInitECU As String)
    Dim lngDevcount As Integer
    Dim lngIndex As Integer
    Dim strSerBuffer As String
    Dim bytLatency As Byte
    Dim strDataBuffer As String
    Dim intAttempt As Integer
    Dim ex As Exception
    Dim bInitECU As Boolean

    ' Check how many devices are connected, and if the FTDI device is present.

    strSerBuffer = Chr(0)
    FT_STATUS = FT_GetNumberOfDevices(lngDevcount, strSerBuffer, &H80000000)

    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("No FTDI Devices Found")
    End If

    ' If found, Get the serial number of the first FTDI device (0)

    strDataBuffer = Space(16)
    lngIndex = 0

    FT_STATUS = FT_GetDeviceString(lngIndex, strDataBuffer, FT_LIST_BY_SERIAL_NUMBER)
    If FT_STATUS <> FT_OK Then
      Throw New InvalidOperationException("USB Cable Device Not Responding")
    End If
    ' The driver writes a null-terminated string into the space-padded buffer, and only the text
    ' before the first Chr(0) is kept, e.g. "A1B2\0   " gives "A1B2". With no Chr(0) in the
    ' buffer, InStr returns 0 and Strings.Left raises an ArgumentException for length -1.
    FT_Serial_Number = Strings.Left(strDataBuffer, InStr(1, strDataBuffer, Chr(0)) - 1)

    ' Found a device - Get the device description

    strDataBuffer = Space(64)
    FT_STATUS = FT_GetDeviceString(lngIndex, strDataBuffer, FT_LIST_BY_DESCRIPTION)

    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Description Not Found")
    Else
      FT_Description = Strings.Left(strDataBuffer, InStr(1, strDataBuffer, Chr(0)) - 1)
    End If

    ' Open the FTDI device by Description (there can be many USB devices with the same name, but we know we have just 1)
    FT_STATUS = FT_OpenByDescription(FT_Description, FT_OPEN_BY_DESCRIPTION, FT_Handle)

    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found but Failed to open.")
    End If

    FT_STATUS = FT_ResetDevice(FT_Handle)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found but failed to reset")
    End If

    FT_STATUS = FT_Purge(FT_Handle, 3)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found but failed to purge")
    End If

    ' CInt raises an exception for non-numeric text before the driver is called; Integer.Parse on
    ' txtTimeout below behaves the same way.
    FT_STATUS = FT_SetBaudRate(FT_Handle, CInt(txtBaudrate.Text))
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to set baudrate - " & txtBaudrate.Text)
    End If

    FT_STATUS = FT_SetDataCharacteristics(FT_Handle, 8, 0, 0)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to set Data Characteristics")
    End If

    FT_STATUS = FT_SetFlowControl(FT_Handle, 0, 0, 0)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to set Flow Control")
    End If

    FT_STATUS = FT_SetTimeouts(FT_Handle, Integer.Parse(txtTimeout.Text), Integer.Parse(txtTimeout.Text))
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to set Timeouts")
    End If

    FT_STATUS = FT_GetLatencyTimer(FT_Handle, bytLatency)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to get latency timer")
    End If

    FT_STATUS = FT_SetLatencyTimer(FT_Handle, 1)
    If FT_STATUS <> FT_OK Then
      Throw New ApplicationException("FTDI Device Found, but failed to set latency timer")
    End If

    intAttempt = 1
    bInitECU = True

    ' After any earlier successful init (m_bConnectedSometime), a single "17" request is tried
    ' first. If GetResponse(2) returns without throwing, the slow initialisation is skipped. Any
    ' exception is swallowed and the full init below runs instead.
    If m_bConnectedSometime Then
      Try
        SendHex("17")
        GetResponse(2)
        WriteLog("Connection successful...", LogType.Info)
        bInitECU = False
      Catch ex
      End Try
    End If

    If bInitECU Then
      ' Allows up to four init attempts: intAttempt runs 1, 2, 3, 4, and a timeout on attempt 4
      ' fails the intAttempt <= 3 test, so the loop exits with m_bInitTimeout still True. Clearing
      ' the flag before each attempt makes the test after GetResponse(4) reflect only that
      ' attempt.
      Do
        m_bInitTimeout = False
        SendInitAt5Baud("00")
        If intAttempt = 1 Then
          WriteLog("Waiting for INIT Response...", LogType.Info)
        Else
          WriteLog("Waiting for INIT Response... Retry " & intAttempt.ToString, LogType.Info)
        End If
        GetResponse(4)
        If m_bInitTimeout And intAttempt <= 3 Then
          intAttempt += 1
          Sleep(150)
        Else
          Exit Do
        End If
      Loop

      If m_bInitTimeout = False Then
        WriteLog("Connection successful...", LogType.Info)
        m_bConnectedSometime = True
        txtLogNote.Focus()
      Else
        ' On a final timeout m_bCancelled is set, which keeps LogDataItems' While loop from
        ' running, and the sub returns before the handshake below.
        MsgBox("Initialisation Timed Out, Turn the car off/on and try again.")
        m_bCancelled = True
        Exit Sub
      End If
      Sleep(150)
    End If

    If m_bCancelled = False Then

      ' EFI and AYC both send the FE/FF pair twice, each followed by WaitForResponse. Any other
      ' sInitECU value goes straight to the three FD requests, which every path reaching this
      ' point sends.
      Select Case sInitECU
        Case "EFI"
          SendHex("FE")
          WaitForResponse()
          SendHex("FF")
          WaitForResponse()

          SendHex("FE")
          WaitForResponse()
          SendHex("FF")
          WaitForResponse()

        Case "AYC"
          SendHex("FE")
          WaitForResponse()
          SendHex("FF")
          WaitForResponse()

          SendHex("FE")
          WaitForResponse()
          SendHex("FF")
          WaitForResponse()
      End Select

      SendHex("FD")
      WaitForResponse()
      SendHex("FD")
      WaitForResponse()

      SendHex("FD")
      WaitForResponse()

    End If

  End Sub

  ''' <summary>
  ''' Main sampling loop. It leaves the While loop only when m_bCancelled becomes True; playback
  ''' ends instead by throwing ArgumentOutOfRangeException once the rows run out. Each pass yields
  ''' one DataRow, one optional CSV line and one chart and gauge update, and -999 marks "no value"
  ''' throughout.
  ''' </summary>
  Public Sub LogDataItems(Optional ByVal IsWideBandOnly As Boolean = False)
    Dim lstItem As ListViewItem

    Dim sAFR As String
    Dim dRetVal As Double

    Dim dtNowTime As DateTime
    Dim dtFileTime As DateTime
    Dim dtStartTime As DateTime

    Dim drPB As DataRow
    Dim drLog As DataRow

    Dim iStartPos As Integer
    Dim iEndPos As Integer

    Dim ex As Exception

    Dim iRow As Integer

    Dim sDate As String
    Dim sTime As String

    Dim objChart As frmChart
    Dim objGauge As frmGauge

    ' lCounter numbers the file lines and restarts at 0 on every call.
    lCounter = 0

    If m_bPlayBackData Then
      dtStartTime = Now
    End If

    While Not m_bCancelled

      sbLogEntry = New System.Text.StringBuilder

      drLog = dsLogData.Tables(0).NewRow

      If m_bPlayBackData Then
        Try
          ' Rows(iRow) past the end raises an exception, which is caught and turned into drPB =
          ' Nothing so the throw below ends playback.
          drPB = dsPlayback.Tables(0).Rows(iRow)
          iRow += 1
        Catch ex
          drPB = Nothing
        End Try
        If drPB Is Nothing Then
          Throw New System.ArgumentOutOfRangeException(Nothing, "PlayBack File complete.")
        End If

        ' dtFileTime starts at the Date default, which equals #12:00:00 AM#, so the first row read
        ' seeds it with that row's LogEntryTime.
        If dtFileTime = #12:00:00 AM# Then
          dtFileTime = CDate(drPB.Item("LogEntryTime"))
        End If

        ' Replays with the recorded spacing: target = playback start + (row time − first row
        ' time). Example: first row 10:00:00.0, this row 10:00:02.5, playback began 14:00:00, so
        ' the loop below waits until 14:00:02.5.
        dtNowTime = DateTime.FromOADate(dtStartTime.ToOADate + CDate(drPB.Item("LogEntryTime")).ToOADate - dtFileTime.ToOADate)

        Do While dtNowTime > Now
          Thread.Sleep(1)
        Loop
      End If

      For Each lstItem In ListView1.Items
        If lstItem.Checked And m_bCancelled = False Then
          dRetVal = -999

          If m_bPlayBackData Then
            'get values from values log
            If drPB Is Nothing Then
              Throw New System.ArgumentOutOfRangeException(Nothing, "PlayBack File complete.")
            Else
              Try
                ' Values are looked up by the item's Tag, the same LogReference name used for the
                ' DataTable column; a missing column or a non-numeric value yields -999.
                If Not IsDBNull(drPB.Item(lstItem.Tag)) Then
                  dRetVal = CDbl(drPB.Item(lstItem.Tag))
                Else
                  dRetVal = -999
                End If
              Catch ex
                dRetVal = -999
              End Try
            End If
          Else
            ' Items whose request code is "WDB" read a wideband sensor instead of the ECU; the
            ' checked option picks the byte format and the COM baud rate.
            If lstItem.SubItems.Item(1).Text = "WDB" Then
              If wdAEM.Checked = True Then
                Try
                  EnsureWideBandComPortOpen(9600)
                  ' AEM input is ASCII text with readings separated by Chr(10), and the last
                  ' complete reading lies between the last two line feeds. Example: "14.7\n14.8\n"
                  ' gives start 4 and end 9, and Substring(4, 5) = "\n14.8" parses as 14.8 because
                  ' leading whitespace is allowed. With only one line feed the start is -1, so
                  ' Substring throws and the catch records -999.
                  sAFR = System.Text.Encoding.ASCII.GetString(If(m_bytWideBandInput, New Byte() {}))
                  If sAFR.IndexOf(Chr(10)) > 0 Then
                    iStartPos = sAFR.LastIndexOf(Chr(10), sAFR.LastIndexOf(Chr(10)) - 1)
                    iEndPos = sAFR.LastIndexOf(Chr(10))
                    dRetVal = Double.Parse(sAFR.Substring(iStartPos, iEndPos - iStartPos))
                    ' The buffer is cleared only after a successful parse; otherwise it is left as
                    ' is for the next pass.
                    m_bytWideBandInput = Nothing
                  Else
                    dRetVal = -999
                  End If
                Catch ex
                  WriteLogMain("", ",AEM Error: " & ex.Message & " InputStream:" & sAFR)
                  dRetVal = -999
                End Try
              ElseIf wdLM1.Checked = True Then
                Try
                  EnsureWideBandComPortOpen(19200)

                  If Not (m_bytWideBandInput Is Nothing) Then
                    ' Scans backwards so the newest frame wins. A byte with bit 0 set is taken as
                    ' a frame start and is used only if at least three bytes follow it; otherwise
                    ' the scan moves on to earlier bytes.
                    For i As Integer = UBound(m_bytWideBandInput) To 0 Step -1
                      If (m_bytWideBandInput(i) And &H1) Then
                        ' Check if the message is complete 
                        If UBound(m_bytWideBandInput) - i >= 3 Then
                          ' Converting message to components
                          dRetVal = CalcLM1AFRatio(m_bytWideBandInput(i), m_bytWideBandInput(i + 1), m_bytWideBandInput(i + 2), m_bytWideBandInput(i + 3))
                          m_bytWideBandInput = Nothing
                          Exit For
                        End If
                      End If
                    Next
                  End If
                Catch ex
                  WriteLogMain("", ",LM1 Error: " & ex.Message)
                  dRetVal = -999
                End Try
              ElseIf wdZTX.Checked = True Then
                Try
                  EnsureWideBandComPortOpen(9600)

                  If Not (m_bytWideBandInput Is Nothing) Then
                    For i As Integer = UBound(m_bytWideBandInput) To 0 Step -1

                      ' A ZTX frame is recognised as 00 01 02 followed by one data byte, and that
                      ' byte divided by 10 is the reading, e.g. 0x93 = 147 gives 14.7. The i + 3
                      ' <= UBound test keeps the data byte inside the array.
                      If m_bytWideBandInput(i) = &H0 And i + 3 <= UBound(m_bytWideBandInput) Then
                        If m_bytWideBandInput(i + 1) = &H1 And m_bytWideBandInput(i + 2) = &H2 Then
                          ' Converting message to components
                          dRetVal = m_bytWideBandInput(i + 3) / 10
                          m_bytWideBandInput = Nothing
                          Exit For
                        End If
                      End If
                    Next
                  End If

                Catch ex
                  WriteLogMain("", ",ZTX Error: " & ex.Message)
                  dRetVal = -999
                End Try
              End If
            Else
              ' For ECU items the RequestID hex is sent, and after WaitForResponse the item's
              ' formula is applied to m_intLastResponse. Eval returns a String, so an "Err" result
              ' throws when converted to Double, and the catch turns that into -999.
              SendHex(lstItem.SubItems.Item(1).Text)
              WaitForResponse()
              Try
                dRetVal = Eval(lstItem.SubItems.Item(2).Text)
              Catch ex
                dRetVal = -999
              End Try
            End If
          End If

          If Not m_bCancelled Then
            If cmdLogDataToScreen.Checked = True Then
              ' A missing value blanks an ECU reading, but WDB items keep their previous reading
              ' on screen, since a pass without a complete sensor frame yields -999.
              If dRetVal <> -999 Then
                lstItem.SubItems.Item(3).Text = CStr(dRetVal)
              Else
                If lstItem.SubItems.Item(1).Text <> "WDB" Then
                  lstItem.SubItems.Item(3).Text = ""
                End If
              End If
            End If
            m_lDataCount += 1
            ' iCurrentSpeed comes from TimerSpeed_Tick, which works from m_lDataCount; that count
            ' rises by one per checked item read.
            If iCurrentSpeed > 0 Then
              lblReceivedData.Text = "Received Data (" & m_lDataCount & "@" & iCurrentSpeed & "/sec)"
            Else
              lblReceivedData.Text = "Received Data (" & m_lDataCount & ")"
            End If

            If chkLoggerFast.Checked = False Then
              Application.DoEvents()
            End If

          End If
        End If

        ' Only real values go into the DataRow; unchecked or failed items stay DBNull there.
        If lstItem.Checked And Not dRetVal = -999 Then
          drLog.Item(lstItem.Tag) = dRetVal
        End If

        ' One field is appended per list item, checked or not, so the CSV fields line up with the
        ' header built in LoadDataItemsListView in the same item order.
        If cmdLogToFile.Checked Then
          If lstItem.Checked And Not m_bCancelled And dRetVal <> -999 Then
            sbLogEntry.Append("," & dRetVal.ToString)
          Else
            sbLogEntry.Append(",")
          End If
        End If

      Next

      'Log manual requests
      If txtRequest.Text.Length = 2 And Not m_bPlayBackData And Not IsWideBandOnly Then
        ' A two-character request is sent on every pass when chkCont is checked; otherwise it is
        ' sent once, because the filled txtResponse blocks repeats until txtRequest_TextChanged
        ' clears it. For example, a response of 171 shows as 0xAB.
        If chkCont.Checked Or txtResponse.Text.Length = 0 Then
          SendHex(txtRequest.Text)
          WaitForResponse()
          sbLogEntry.Append("," & txtRequest.Text & ": " & m_intLastResponse.ToString())

          txtResponse.Text = String.Format("0x{0}", m_intLastResponse.ToString("X2"))
        End If
      Else
        sbLogEntry.Append(",")
      End If

      sDate = Format(Now, "yyyy-MM-dd")
      sTime = Format(Now, "HH:mm:ss.fffff")

      ' Row timestamps come from the current clock, in playback as well as live logging.
      drLog.Item("LogID") = lCounter
      drLog.Item("LogEntryDate") = sDate
      drLog.Item("LogEntryTime") = sTime

      dsLogData.Tables(0).Rows.Add(drLog)

      If cmdLogToFile.Checked Then
        lCounter += 1

        ' After the time field, the joining comma and the first item's leading comma leave the
        ' LogNotes field empty, matching the header order LogID, LogEntryDate, LogEntryTime,
        ' LogNotes, items, Custom. Flushing pushes each line out without waiting for the file to
        ' close.
        objLogFile.WriteLine(lCounter & "," & sDate & "," & sTime & "," & sbLogEntry.ToString)
        objLogFile.Flush()

      End If

      'Update Charts
      For Each objChart In lstGraphs
        ' Charts and gauges receive the same DataRow that was added to the log table.
        objChart.UpdateValues(drLog)
      Next

      ' Update Gauges
      For Each objGauge In lstGauges
        objGauge.UpdateValues(drLog)
      Next

      ' Layout is resumed and pending messages are processed once per sample, then layout is
      ' suspended again while the next pass updates the items. This DoEvents runs even when
      ' chkLoggerFast skips the per-item one.
      ListView1.ResumeLayout()
      Application.DoEvents()
      ListView1.SuspendLayout()
    End While
  End Sub

  ''' <summary>
  ''' Decodes four LM1 frame bytes. The multiplier puts bit 0 of byte 1 above the 7 low bits of byte
  ''' 2, lambda puts 6 bits of byte 3 above the 7 low bits of byte 4, and the ratio is (lambda +
  ''' 500) × multiplier / 10000. Example: bytes 01 13 03 68 give multiplier 128 + 19 = 147 and
  ''' lambda 384 + 104 = 488, so the ratio is 988 × 147 / 10000 = 14.5236.
  ''' </summary>
  Public Function CalcLM1AFRatio(ByVal byt1 As Byte, ByVal byt2 As Byte, ByVal byt3 As Byte, ByVal byt4 As Byte) As Double
    Dim dAFMultiplier As Double
    Dim dLambda As Double

    dAFMultiplier = (byt1 And &H1) * 128 + (byt2 And &H7F)
    dLambda = (byt3 And &H3F) * 128 + (byt4 And &H7F)
    CalcLM1AFRatio = (dLambda + 500) * dAFMultiplier / 10000
  End Function

  ''' <summary>
  ''' Logs sLogText if one is given, resets the start/stop caption and closes FT_Handle; a failed
  ''' close is not reported.
  ''' </summary>
  Public Sub EndFTDIDataLogging(Optional ByVal sLogText As String = "")
    ' Need to close the ports when exiting the function
    If Not sLogText = "" Then
      WriteLog(sLogText, LogType.Info)
    End If

    cmdStartStopDataLogger.Text = "&Start DataLogger"

    FT_STATUS = FT_Close(FT_Handle)
    If FT_STATUS <> FT_OK Then
      Return
    End If
  End Sub

  ''' <summary>
  ''' Evaluates an item's formula with x standing for the last ECU response. Spaces are removed, and
  ''' an empty formula returns the raw response. Unless the formula starts with x or X, each
  ''' lowercase x becomes *x, and then every lowercase x is replaced by the number. With a response
  ''' of 100, "0.5x" becomes "0.5*100" and "x-40" becomes "100-40". Any failure returns "Err".
  ''' </summary>
  Private Function Eval(ByVal sEvalStringX As String) As String
    Try
      sEvalStringX = Replace(sEvalStringX, " ", "")
      If sEvalStringX = "" Then
        Return m_intLastResponse.ToString
      End If
      If Strings.Left(sEvalStringX, 1).ToUpper <> "X" Then
        sEvalStringX = Replace(sEvalStringX, "x", "*x")
      End If
      sEvalStringX = Replace(sEvalStringX, "x", m_intLastResponse.ToString)
      Return Evaluator1.Eval(sEvalStringX).ToString
    Catch ex As Exception
      Return "Err"
    End Try
  End Function

  ''' <summary>
  ''' Supplies m_intLastResponse for either x or X when Evaluator1 asks for a variable; other names
  ''' leave value unchanged.
  ''' </summary>
  Private Sub Evaluator1_GetVariable(ByVal name As String, ByRef value As Object) Handles Evaluator1.GetVariable
    Select Case name
      Case "x"
        value = m_intLastResponse
      Case "X"
        value = m_intLastResponse
    End Select
  End Sub

  Private Sub TimerSpeed_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSpeed.Tick
    ' Speed is the count of values read since the previous tick; while iLastCount is still 0 or
    ' below, a tick only records the baseline.
    If Not iLastCount <= 0 Then
      iCurrentSpeed = m_lDataCount - iLastCount
    End If
    iLastCount = m_lDataCount
  End Sub

  ''' <summary>
  ''' Builds the item list for sECU from DataSettings\Data.xml under the startup folder and
  ''' recreates dsLogData. It must run before LogDataItems, which fills the columns named here.
  ''' </summary>
  Sub LoadDataItemsListView(ByVal sECU As String)
    Dim lstColumnHeader As ColumnHeader

    Dim xmlDoc As Object = New XmlDocument
    Dim sXMLFileResource As String
    Dim xmlNodeResourceList As XmlNodeList
    Dim xmlDataNode As XmlNode
    Dim lstItem As ListViewItem
    Dim dtData As DataTable

    ListView1.View = View.Details
    ListView1.Items.Clear()
    ListView1.Columns.Clear()

    sXMLFileResource = Application.StartupPath & "\DataSettings\Data.xml"

    xmlDoc.Load(sXMLFileResource)
    xmlNodeResourceList = xmlDoc.SelectNodes("/EvteToDataLogger/vehicle/ecu/Mode2/DataListItem")

    sbLogHeader = New StringBuilder
    sbLogHeader.Append("LogID,LogEntryDate,LogEntryTime,LogNotes")

    dtData = New DataTable("LogData")
    dtData.Columns.Add("LogID", GetType(Integer))
    dtData.Columns.Add("LogEntryDate", GetType(String))
    dtData.Columns.Add("LogEntryTime", GetType(String))
    dtData.Columns.Add("LogNotes", GetType(String))

    For Each xmlDataNode In xmlNodeResourceList
      ' Items are matched on the name attribute of the element two levels up. If an item lacks any
      ' attribute read below, GetNamedItem returns Nothing and .Value throws.
      If xmlDataNode.ParentNode.ParentNode.Attributes.GetNamedItem("name").Value = sECU Then

        lstItem = New ListViewItem(xmlDataNode.Attributes.GetNamedItem("Display").Value) ' add the name the "parent" add as tag
        ' LogDataItems reads sub-items by index: 1 = RequestID or "WDB", 2 = Eval formula, 3 =
        ' live reading; 4 to 6 hold the unit and the gauge limits.
        lstItem.SubItems.Add(xmlDataNode.Attributes.GetNamedItem("RequestID").Value)
        lstItem.SubItems.Add(xmlDataNode.Attributes.GetNamedItem("Eval").Value)
        lstItem.SubItems.Add("")
        lstItem.SubItems.Add(xmlDataNode.Attributes.GetNamedItem("Unit").Value)
        lstItem.SubItems.Add(xmlDataNode.Attributes.GetNamedItem("GaugeMin").Value)
        lstItem.SubItems.Add(xmlDataNode.Attributes.GetNamedItem("GaugeMax").Value)
        ' LogReference becomes the Tag, the CSV header field and a Double column name; a duplicate
        ' LogReference makes Columns.Add throw.
        lstItem.Tag = xmlDataNode.Attributes.GetNamedItem("LogReference").Value
        sbLogHeader.Append("," & lstItem.Tag)
        dtData.Columns.Add(CStr(lstItem.Tag), GetType(Double))

        If xmlDataNode.Attributes.GetNamedItem("DataLog").Value = "Y" Then
          lstItem.Checked = True
        Else
          lstItem.Checked = False
        End If

        ' Count is taken before the add, so the 1st, 3rd, 5th… rows get the grey background.
        If ListView1.Items.Count Mod 2 = 0 Then
          lstItem.BackColor = Color.FromArgb(241, 241, 241)
        End If

        ListView1.Items.Add(lstItem)

      End If
    Next

    sbLogHeader.Append(",Custom")
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Display"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Request"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Function"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Reading"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Units"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Min"
    ListView1.Columns.Add(lstColumnHeader)
    lstColumnHeader = New ColumnHeader
    lstColumnHeader.Text = "Max"
    ListView1.Columns.Add(lstColumnHeader)

    ' Width -2 sizes a column to its heading; Min and Max are hidden at width 0 but still hold
    ' their values.
    For Each lstColumnHeader In ListView1.Columns
      If lstColumnHeader.Text = "Function" Then
        lstColumnHeader.Width = 100
      ElseIf lstColumnHeader.Text = "Min" OrElse lstColumnHeader.Text = "Max" Then
        lstColumnHeader.Width = 0
      Else
        lstColumnHeader.Width = -2
      End If
    Next

    ' Replacing dsLogData discards any rows logged under the previous selection.
    dsLogData = New DataSet
    dsLogData.Tables.Add(dtData)

  End Sub

  Private Sub txtRequest_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRequest.TextChanged
    ' Clearing the response re-arms the one-shot manual request in LogDataItems.
    If txtRequest.Text.Length <> 2 Then
      txtResponse.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Creates the application's subkey under HKLM\SOFTWARE if needed, then stores the value there.
  ''' Any exception is ignored, and Finally closes whichever key topKey last held.
  ''' </summary>
  Sub SetRegKey(ByVal Item As String, ByVal Value As String)
    Dim topKey As RegistryKey

    Try
      topKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
      topKey.CreateSubKey("EvteTo").Close()
      topKey.Close()

      topKey = Registry.LocalMachine.OpenSubKey("Software\EvteTo", True)
      topKey.SetValue(Item, Value)
    Catch ex As Exception
    Finally
      If Not topKey Is Nothing Then
        topKey.Close()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Returns the stored value, or DefaultValue when the value is absent or any step throws. It
  ''' opens HKLM\SOFTWARE writable and creates the subkey, so a read also falls back to DefaultValue
  ''' without write access there.
  ''' </summary>
  Function GetRegKey(ByVal Item As String, ByVal DefaultValue As String) As String
    Dim topKey As RegistryKey

    Try
      topKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
      topKey.CreateSubKey("EvteTo").Close()
      topKey.Close()

      topKey = Registry.LocalMachine.OpenSubKey("Software\EvteTo", True)
      Return CType(topKey.GetValue(Item, DefaultValue), String)
    Catch ex As Exception
      Return DefaultValue
    Finally
      If Not topKey Is Nothing Then
        topKey.Close()
      End If
    End Try
  End Function

End Class
