''' <summary>
''' Names three wideband kinds, AEM_Uego, LM1_LC1 and Zeitronix, implicitly valued 0 to 2.
''' </summary>
Public Enum WidebandType

#Region "Members"

    AEM_Uego
    LM1_LC1
    Zeitronix

#End Region

End Enum
