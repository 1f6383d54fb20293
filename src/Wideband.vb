''' <summary>
''' Pairs a WidebandType with an Int32 ComPort; unset, these default to AEM_Uego and 0.
''' </summary>
Public Class Wideband

#Region "Members"

    Public Type As WidebandType
    Public ComPort As Int32

#End Region

End Class
