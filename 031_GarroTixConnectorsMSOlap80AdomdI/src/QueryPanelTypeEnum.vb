#Region " QueryPanelTypeEnum "

''' <summary>
''' Unknown is 0, so an unset panel type reads as Unknown.
''' </summary>
Public Enum QueryPanelTypeEnum
    Unknown = 0
    Table = 1
    Graph2D = 2
End Enum

#End Region
