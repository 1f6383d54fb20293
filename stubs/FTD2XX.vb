' Stand-in for FTDI's D2XX driver (FTD2XX.DLL) and the K-line cable's far end, with the kernel32
' timing and event calls that go with it (kernel32.dll does not load under Mono).
' The device exists only while the environment variable EVTETO_ECU_FILE names a readable file:
' a plain simulated ECU whose replies come from that file. Each line holds a request byte and the
' ECU's reply bytes in hex; a reply list cycles, one byte per request. "INIT" lists the bytes that
' answer the 5-baud init (the break), and "CLEAR" names a request that sets the replies of the
' requests after it to 00. Lines starting with # are comments. Example:
'   INIT 00 00 00 00
'   21 20 30 40
'   CLEAR CA 3B 3C
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace FTD2XX

    Public Module D2XX

        Public FT_Status As Integer
        Public FT_Handle As Integer
        Public FT_RxQ_Bytes As Integer
        Public FT_Serial_Number As String
        Public FT_Description As String

        Public Const FT_OK As Integer = 0
        Public Const FT_INVALID_HANDLE As Integer = 1
        Public Const FT_DEVICE_NOT_FOUND As Integer = 2
        Public Const FT_DEVICE_NOT_OPENED As Integer = 3
        Public Const FT_INVALID_PARAMETER As Integer = 6

        Public Const FT_LIST_BY_SERIAL_NUMBER As Integer = 1
        Public Const FT_LIST_BY_DESCRIPTION As Integer = 2
        Public Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
        Public Const FT_OPEN_BY_DESCRIPTION As Integer = 2

        Private Const SIM_SERIAL As String = "FTSIM001"
        Private Const SIM_DESCRIPTION As String = "FT232R USB UART"
        Private Const SIM_HANDLE As Integer = 1

        Private m_sEcuFile As String
        Private m_dicReplies As Dictionary(Of Byte, Queue(Of Byte))
        Private m_bytInit As Byte() = New Byte() {}
        Private m_bytClear As Integer = -1
        Private m_lstCleared As New List(Of Byte)
        Private m_bOpen As Boolean
        Private m_bBreak As Boolean
        Private m_iReadTimeout As Integer
        Private m_bytLatency As Byte = 16
        Private ReadOnly m_qRx As New Queue(Of Byte)
        Private ReadOnly m_dicEvents As New Dictionary(Of Integer, EventWaitHandle)
        Private m_hNotifyEvent As Integer

        ''' <summary>
        ''' The ECU file named by EVTETO_ECU_FILE, or Nothing when there is none: then no device is
        ''' connected. The file is read once; the ECU keeps its state (cleared codes) after that.
        ''' </summary>
        Private Function EcuPresent() As Boolean
            Dim sFile As String = Environment.GetEnvironmentVariable("EVTETO_ECU_FILE")
            If String.IsNullOrEmpty(sFile) OrElse Not File.Exists(sFile) Then Return False
            If sFile <> m_sEcuFile Then LoadEcuFile(sFile)
            Return True
        End Function

        Private Sub LoadEcuFile(ByVal sFile As String)
            m_sEcuFile = sFile
            m_dicReplies = New Dictionary(Of Byte, Queue(Of Byte))
            m_bytInit = New Byte() {}
            m_bytClear = -1
            m_lstCleared.Clear()
            For Each sLine As String In File.ReadAllLines(sFile)
                Dim sFields As String() = sLine.Trim.Split(New Char() {" "c, ChrW(9), ","c}, StringSplitOptions.RemoveEmptyEntries)
                If sFields.Length = 0 OrElse sFields(0).StartsWith("#") Then Continue For
                Dim bytValues As New List(Of Byte)
                For i As Integer = 1 To sFields.Length - 1
                    bytValues.Add(Convert.ToByte(sFields(i), 16))
                Next
                Select Case sFields(0).ToUpperInvariant
                    Case "INIT"
                        m_bytInit = bytValues.ToArray
                    Case "CLEAR"
                        m_bytClear = bytValues(0)
                        m_lstCleared = bytValues.GetRange(1, bytValues.Count - 1)
                    Case Else
                        m_dicReplies(Convert.ToByte(sFields(0), 16)) = New Queue(Of Byte)(bytValues)
                End Select
            Next
        End Sub

        ''' <summary>The K-line echoes every byte sent; the ECU then answers with its next reply.</summary>
        Private Sub EcuReceive(ByVal bytRequest As Byte)
            Enqueue(bytRequest)
            Dim qReply As Queue(Of Byte) = Nothing
            If m_dicReplies.TryGetValue(bytRequest, qReply) AndAlso qReply.Count > 0 Then
                Dim bytReply As Byte = qReply.Dequeue
                qReply.Enqueue(bytReply)
                Enqueue(bytReply)
            End If
            If bytRequest = m_bytClear Then
                For Each bytCode As Byte In m_lstCleared
                    m_dicReplies(bytCode) = New Queue(Of Byte)(New Byte() {0})
                Next
            End If
        End Sub

        Private Sub Enqueue(ByVal bytValue As Byte)
            m_qRx.Enqueue(bytValue)
            Dim evNotify As EventWaitHandle = Nothing
            If m_dicEvents.TryGetValue(m_hNotifyEvent, evNotify) Then evNotify.Set()
        End Sub

        Private Function Checked(ByVal lngHandle As Integer) As Integer
            If lngHandle = SIM_HANDLE AndAlso m_bOpen Then Return FT_OK
            Return FT_INVALID_HANDLE
        End Function

        ''' <summary>FT_ListDevices with FT_LIST_NUMBER_ONLY: the number of connected devices.</summary>
        Public Function FT_GetNumberOfDevices(ByRef lngNumDevices As Integer, ByRef lpszBuffer As String, ByVal dwFlags As Integer) As Integer
            If Not EcuPresent() Then
                lngNumDevices = 0
                Return FT_DEVICE_NOT_FOUND
            End If
            lngNumDevices = 1
            Return FT_OK
        End Function

        ''' <summary>FT_ListDevices by index: the serial number or description, ended by a NUL.</summary>
        Public Function FT_GetDeviceString(ByVal lngIndex As Integer, ByRef lpszBuffer As String, ByVal dwFlags As Integer) As Integer
            If Not EcuPresent() OrElse lngIndex <> 0 Then Return FT_DEVICE_NOT_FOUND
            Select Case dwFlags
                Case FT_LIST_BY_SERIAL_NUMBER
                    lpszBuffer = SIM_SERIAL & Chr(0)
                Case FT_LIST_BY_DESCRIPTION
                    lpszBuffer = SIM_DESCRIPTION & Chr(0)
                Case Else
                    Return FT_INVALID_PARAMETER
            End Select
            Return FT_OK
        End Function

        Public Function FT_OpenByDescription(ByVal lpszDescription As String, ByVal dwFlags As Integer, ByRef lngHandle As Integer) As Integer
            If Not EcuPresent() OrElse dwFlags <> FT_OPEN_BY_DESCRIPTION OrElse lpszDescription <> SIM_DESCRIPTION Then Return FT_DEVICE_NOT_FOUND
            m_bOpen = True
            m_qRx.Clear()
            lngHandle = SIM_HANDLE
            Return FT_OK
        End Function

        Public Function FT_Close(ByVal lngHandle As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            m_bOpen = False
            m_qRx.Clear()
            Return FT_OK
        End Function

        Public Function FT_ResetDevice(ByVal lngHandle As Integer) As Integer
            If Checked(lngHandle) = FT_OK Then m_qRx.Clear()
            Return Checked(lngHandle)
        End Function

        ''' <summary>Mask 1 purges the receive queue, 2 the transmit queue (always empty here).</summary>
        Public Function FT_Purge(ByVal lngHandle As Integer, ByVal lngMask As Integer) As Integer
            If Checked(lngHandle) = FT_OK AndAlso (lngMask And 1) <> 0 Then m_qRx.Clear()
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetBaudRate(ByVal lngHandle As Integer, ByVal lngBaudRate As Integer) As Integer
            If lngBaudRate <= 0 Then Return FT_INVALID_PARAMETER
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetDataCharacteristics(ByVal lngHandle As Integer, ByVal byWordLength As Byte, ByVal byStopBits As Byte, ByVal byParity As Byte) As Integer
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetFlowControl(ByVal lngHandle As Integer, ByVal intFlowControl As Short, ByVal byXonChar As Byte, ByVal byXoffChar As Byte) As Integer
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetTimeouts(ByVal lngHandle As Integer, ByVal lngReadTimeout As Integer, ByVal lngWriteTimeout As Integer) As Integer
            If Checked(lngHandle) = FT_OK Then m_iReadTimeout = lngReadTimeout
            Return Checked(lngHandle)
        End Function

        Public Function FT_GetLatencyTimer(ByVal lngHandle As Integer, ByRef ucTimer As Byte) As Integer
            If Checked(lngHandle) = FT_OK Then ucTimer = m_bytLatency
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetLatencyTimer(ByVal lngHandle As Integer, ByVal ucTimer As Byte) As Integer
            If Checked(lngHandle) = FT_OK Then m_bytLatency = ucTimer
            Return Checked(lngHandle)
        End Function

        Public Function FT_SetBreakOn(ByVal lngHandle As Integer) As Integer
            If Checked(lngHandle) = FT_OK Then m_bBreak = True
            Return Checked(lngHandle)
        End Function

        ''' <summary>The end of the init break is when the ECU answers the 5-baud init.</summary>
        Public Function FT_SetBreakOff(ByVal lngHandle As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            If m_bBreak Then
                m_bBreak = False
                For Each bytValue As Byte In m_bytInit
                    Enqueue(bytValue)
                Next
            End If
            Return FT_OK
        End Function

        Public Function FT_SetDtr(ByVal lngHandle As Integer) As Integer
            Return Checked(lngHandle)
        End Function

        Public Function FT_ClrDtr(ByVal lngHandle As Integer) As Integer
            Return Checked(lngHandle)
        End Function

        ''' <summary>Writes the first lngBufferSize characters of lpszBuffer, one byte each.</summary>
        Public Function FT_Write_String(ByVal lngHandle As Integer, ByVal lpszBuffer As String, ByVal lngBufferSize As Integer, ByRef lngBytesWritten As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            lngBytesWritten = 0
            For i As Integer = 0 To Math.Min(lngBufferSize, lpszBuffer.Length) - 1
                EcuReceive(CByte(Asc(lpszBuffer(i)) And &HFF))
                lngBytesWritten += 1
            Next
            Return FT_OK
        End Function

        ''' <summary>
        ''' Reads into the caller's buffer from its first byte on. Like the driver, it waits up to
        ''' the read timeout for lngBufferSize bytes and then returns what has come (a short read).
        ''' </summary>
        Public Function FT_Read_Bytes(ByVal lngHandle As Integer, ByRef lpszBuffer As Byte, ByVal lngBufferSize As Integer, ByRef lngBytesReturned As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            If m_qRx.Count < lngBufferSize Then Thread.Sleep(m_iReadTimeout)
            Dim bytRead(Math.Max(Math.Min(lngBufferSize, m_qRx.Count), 1) - 1) As Byte
            lngBytesReturned = Math.Min(lngBufferSize, m_qRx.Count)
            For i As Integer = 0 To lngBytesReturned - 1
                bytRead(i) = m_qRx.Dequeue
            Next
            If lngBytesReturned > 0 Then Unsafe.CopyBlock(lpszBuffer, bytRead(0), CUInt(lngBytesReturned))
            Return FT_OK
        End Function

        Public Function FT_GetQueueStatus(ByVal lngHandle As Integer, ByRef lngRxBytes As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            lngRxBytes = m_qRx.Count
            Return FT_OK
        End Function

        ''' <summary>The event given is set whenever a byte arrives (mask FT_EVENT_RXCHAR = 1).</summary>
        Public Function FT_SetEventNotification(ByVal lngHandle As Integer, ByVal dwEventMask As Integer, ByVal pVoid As Integer) As Integer
            If Checked(lngHandle) <> FT_OK Then Return FT_INVALID_HANDLE
            m_hNotifyEvent = If((dwEventMask And 1) <> 0, pVoid, 0)
            Return FT_OK
        End Function

        Public Function QueryPerformanceCounter(ByRef lpPerformanceCount As Long) As Boolean
            lpPerformanceCount = Stopwatch.GetTimestamp
            Return True
        End Function

        Public Function QueryPerformanceFrequency(ByRef lpFrequency As Long) As Boolean
            lpFrequency = Stopwatch.Frequency
            Return True
        End Function

        ''' <summary>An auto-reset event unless bManualReset is nonzero; returns its handle.</summary>
        Public Function CreateEvent(ByVal lpEventAttributes As Integer, ByVal bManualReset As Byte, ByVal bInitialState As Byte, ByVal lpName As String) As Integer
            Dim hEvent As Integer = m_dicEvents.Count + 1
            m_dicEvents(hEvent) = New EventWaitHandle(bInitialState <> 0, If(bManualReset <> 0, EventResetMode.ManualReset, EventResetMode.AutoReset))
            Return hEvent
        End Function

        ''' <summary>Returns 0 (WAIT_OBJECT_0) when the event is set, &amp;H102 (WAIT_TIMEOUT) otherwise.</summary>
        Public Function WaitForSingleObject(ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
            Dim evWait As EventWaitHandle = Nothing
            If Not m_dicEvents.TryGetValue(hHandle, evWait) Then Return -1
            Return If(evWait.WaitOne(dwMilliseconds), 0, &H102)
        End Function

    End Module

End Namespace
