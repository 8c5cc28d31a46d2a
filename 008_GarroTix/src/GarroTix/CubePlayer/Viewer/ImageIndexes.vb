Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Indexes into the main form's ImageList16 of the images dialogs put on their buttons and
''' catalog lists (the same indexes the other dialogs' SetButtonIcons and the catalog tree use).
''' </summary>
Friend Enum ImageIndexes
    ImageIndexHelp = 167
    ImageIndexAccept = 168
    ImageIndexCancel = 169
    ImageIndexMasterCatalog = 203
End Enum

End Namespace
