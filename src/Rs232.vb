Imports System.IO.Ports

''' <summary>
''' Serial port on System.IO.Ports.SerialPort. Port N is the port named "COM" &amp; N (under Mono
''' a path, so a pseudo-terminal linked as COM3 in the working folder serves). With events
''' enabled, received bytes are polled on the UI thread and handed on through CommEvent, with the
''' new bytes in InputStream.
''' </summary>
Public Class Rs232

#Region "Enums"

    Public Enum DataStopBit
        StopBit_1 = 1
        StopBit_2 = 2
    End Enum

    Public Enum DataParity
        Parity_None = 0
        Parity_Odd = 1
        Parity_Even = 2
        Parity_Mark = 3
    End Enum

    <Flags()> _
    Public Enum PurgeBuffers
        RXAbort = &H2
        RXClear = &H8
        TxAbort = &H1
        TxClear = &H4
    End Enum

    <Flags()> _
    Public Enum EventMasks
        EV_RXCHAR = &H1
    End Enum

#End Region

#Region "Members"

    Public Event CommEvent(ByVal source As Rs232, ByVal Mask As EventMasks)

    Public Port As Integer = 1
    Public BaudRate As Integer = 9600
    Public DataBit As Integer = 8
    Public StopBit As DataStopBit = DataStopBit.StopBit_1
    Public Parity As DataParity = DataParity.Parity_None
    ''' <summary>Read timeout in milliseconds.</summary>
    Public Timeout As Integer = 500
    Public InputStream As Byte() = New Byte() {}

    Private m_objPort As SerialPort
    Private WithEvents m_tmrEvents As New System.Windows.Forms.Timer With {.Interval = 10}

#End Region

#Region "Port"

    Public Sub Open()
        m_objPort = New SerialPort("COM" & Port, BaudRate, CType(Parity, IO.Ports.Parity), DataBit, CType(StopBit, StopBits))
        m_objPort.ReadTimeout = Timeout
        m_objPort.Open()
    End Sub

    Public Sub Close()
        DisableEvents()
        If m_objPort IsNot Nothing Then m_objPort.Close()
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return m_objPort IsNot Nothing AndAlso m_objPort.IsOpen
        End Get
    End Property

    ''' <summary>Sends each character of sData as one byte.</summary>
    Public Sub Write(ByVal sData As String)
        Dim bytData(sData.Length - 1) As Byte
        For i As Integer = 0 To sData.Length - 1
            bytData(i) = CByte(Asc(sData(i)) And &HFF)
        Next
        m_objPort.Write(bytData, 0, bytData.Length)
    End Sub

    ''' <summary>
    ''' Reads up to iBytes bytes into InputStream, waiting at most Timeout ms for them; InputStream
    ''' holds what came, which may be fewer.
    ''' </summary>
    Public Sub Read(ByVal iBytes As Integer)
        Dim bytRead(iBytes - 1) As Byte
        Dim iCount As Integer = 0
        Dim dtEnd As DateTime = Now.AddMilliseconds(Timeout)
        Do While iCount < iBytes AndAlso Now < dtEnd
            If m_objPort.BytesToRead > 0 Then
                iCount += m_objPort.Read(bytRead, iCount, Math.Min(iBytes - iCount, m_objPort.BytesToRead))
            Else
                Threading.Thread.Sleep(1)
            End If
        Loop
        ReDim Preserve bytRead(iCount - 1)
        InputStream = bytRead
    End Sub

    Public Sub PurgeBuffer(ByVal Mode As PurgeBuffers)
        If (Mode And (PurgeBuffers.RXClear Or PurgeBuffers.RXAbort)) <> 0 Then m_objPort.DiscardInBuffer()
        If (Mode And (PurgeBuffers.TxClear Or PurgeBuffers.TxAbort)) <> 0 Then m_objPort.DiscardOutBuffer()
    End Sub

    Public Sub SetBreak()
        m_objPort.BreakState = True
    End Sub

    Public Sub ClearBreak()
        m_objPort.BreakState = False
    End Sub

#End Region

#Region "Events"

    Public Sub EnableEvents()
        m_tmrEvents.Start()
    End Sub

    Public Sub DisableEvents()
        m_tmrEvents.Stop()
    End Sub

    Private Sub m_tmrEvents_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrEvents.Tick
        If Not IsOpen OrElse m_objPort.BytesToRead = 0 Then Exit Sub
        Dim bytRead(m_objPort.BytesToRead - 1) As Byte
        ReDim Preserve bytRead(m_objPort.Read(bytRead, 0, bytRead.Length) - 1)
        InputStream = bytRead
        RaiseEvent CommEvent(Me, EventMasks.EV_RXCHAR)
    End Sub

#End Region

End Class
