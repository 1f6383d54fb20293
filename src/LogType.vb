''' <summary>
''' Classifies log entries into five kinds, Info through Debug, implicitly numbered 0 to 4.
''' </summary>
Public Enum LogType

#Region "Members"

    Info
    Err
    Request
    Response
    Debug

#End Region

End Enum
