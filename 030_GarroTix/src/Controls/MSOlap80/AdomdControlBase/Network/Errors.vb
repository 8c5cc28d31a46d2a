Namespace Controls.MSOlap80.AdomdControlBase.Network
    ''' <summary>
    ''' Return codes of the mpr.dll network enumeration calls (Mprdll) that the server picker checks.
    ''' </summary>
    Public Enum Errors
        NO_ERROR = 0
    End Enum
End Namespace
