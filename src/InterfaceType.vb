''' <summary>
''' Enumerates two interface kinds, ComPort and FTDI, implicitly valued 0 and 1.
''' </summary>
Public Enum InterfaceType

#Region "Members"

    ComPort
    FTDI

#End Region

End Enum
