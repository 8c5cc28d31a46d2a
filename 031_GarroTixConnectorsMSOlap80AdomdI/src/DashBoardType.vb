''' <summary>
''' Dashboard kinds are coded 0 to 2 explicitly, then Normal 3 counting up to
''' DashBoardMaster_Catalog 12.
''' </summary>
Public Enum DashBoardType
    Registered = 0
    Existing = 1
    Repository = 2
    Normal
    Temporary
    Designer
    [Private]
    Dynamic
    RelationalInfoAnalysis
    DashBoardFile
    DashBoardStatic
    DashBoardLocal_Repository
    DashBoardMaster_Catalog
End Enum
