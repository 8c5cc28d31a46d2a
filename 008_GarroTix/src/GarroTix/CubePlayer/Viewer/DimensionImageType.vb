Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Indexes into the main form's ImageList16Olap for dimension, hierarchy and level menu items,
''' the same images the organize-members menus use (6, 9, 10 for standard, time and measure
''' dimensions, 11 for a level, 46 to 48 for the hierarchy origins).
''' </summary>
Public Enum DimensionImageType
    dtDimensionStandardHierarchy = 6
    dtDimensionTimeHierarchy = 9
    dtDimensionMeasureHierarchy = 10
    dtDimensionLevel = 11
    dtDimensionCohortLevel = 46
    dtDimensionTimeLevel = 47
    dtDimensionStandardLevel = 48
End Enum

End Namespace
