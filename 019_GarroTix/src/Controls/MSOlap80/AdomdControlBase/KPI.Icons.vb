' Gives names to KPI icons at two sizes, 16 and 32 pixels, in two enums that share one ordering.
' Each enum starts with a generic icoKPI entry at 0, then lists status indicators and then trend
' indicators. Each indicator is an Up, Down, Flat triple, so a name in one enum has the same
' numeric value as its counterpart in the other.
Imports GarroTix.Common

Namespace Controls.MSOlap80.AdomdControlBase

    ''' <summary>
    ''' Values run from 0 to 39: status icons take 1 to 27 and trend icons take 28 to 39. Within a
    ''' triple the value is 1 + 3 × group + offset, so icoKPIStatusGaugeUp16, in the fourth group
    ''' (group 3) at offset 0, is 10.
    ''' </summary>
    Public Enum KPIIcons16
        icoKPI
        icoKPIStatusShapeUp16
        icoKPIStatusShapeDown16
        icoKPIStatusShapeFlat16
        icoKPIStatusTrafficLightUp16
        icoKPIStatusTrafficLightDown16
        icoKPIStatusTrafficLightFlat16
        icoKPIStatusRoadSignUp16
        icoKPIStatusRoadSignDown16
        icoKPIStatusRoadSignFlat16
        icoKPIStatusGaugeUp16
        icoKPIStatusGaugeDown16
        icoKPIStatusGaugeFlat16
        icoKPIStatusReverseGaugeUp16
        icoKPIStatusReverseGaugeDown16
        icoKPIStatusReverseGaugeFlat16
        icoKPIStatusThermometerUp16
        icoKPIStatusThermometerDown16
        icoKPIStatusThermometerFlat16
        icoKPIStatusCilinderUp16
        icoKPIStatusCilinderDown16
        icoKPIStatusCilinderFlat16
        icoKPIStatusFaceUp16
        icoKPIStatusFaceDown16
        icoKPIStatusFaceFlat16
        icoKPIStatusVarianceArrowUp16
        icoKPIStatusVarianceArrowDown16
        icoKPIStatusVarianceArrowFlat16
        icoKPITrendStandardArrowUp16
        icoKPITrendStandardArrowDown16
        icoKPITrendStandardArrowFlat16
        icoKPITrendStatusArrowUp16
        icoKPITrendStatusArrowDown16
        icoKPITrendStatusArrowFlat16
        icoKPITrendReversedStatusArrowUp16
        icoKPITrendReversedStatusArrowDown16
        icoKPITrendReversedStatusArrowFlat16
        icoKPITrendFaceUp16
        icoKPITrendFaceDown16
        icoKPITrendFaceFlat16
    End Enum


    ''' <summary>
    ''' Keeps the exact order of KPIIcons16, so a 16 pixel name and its 32 pixel counterpart share a
    ''' numeric value; for example, icoKPITrendFaceFlat16 and icoKPITrendFaceFlat32 are both 39.
    ''' </summary>
    Public Enum KPIIcons32
        icoKPI
        icoKPIStatusShapeUp32
        icoKPIStatusShapeDown32
        icoKPIStatusShapeFlat32
        icoKPIStatusTrafficLightUp32
        icoKPIStatusTrafficLightDown32
        icoKPIStatusTrafficLightFlat32
        icoKPIStatusRoadSignUp32
        icoKPIStatusRoadSignDown32
        icoKPIStatusRoadSignFlat32
        icoKPIStatusGaugeUp32
        icoKPIStatusGaugeDown32
        icoKPIStatusGaugeFlat32
        icoKPIStatusReverseGaugeUp32
        icoKPIStatusReverseGaugeDown32
        icoKPIStatusReverseGaugeFlat32
        icoKPIStatusThermometerUp32
        icoKPIStatusThermometerDown32
        icoKPIStatusThermometerFlat32
        icoKPIStatusCilinderUp32
        icoKPIStatusCilinderDown32
        icoKPIStatusCilinderFlat32
        icoKPIStatusFaceUp32
        icoKPIStatusFaceDown32
        icoKPIStatusFaceFlat32
        icoKPIStatusVarianceArrowUp32
        icoKPIStatusVarianceArrowDown32
        icoKPIStatusVarianceArrowFlat32
        icoKPITrendStandardArrowUp32
        icoKPITrendStandardArrowDown32
        icoKPITrendStandardArrowFlat32
        icoKPITrendStatusArrowUp32
        icoKPITrendStatusArrowDown32
        icoKPITrendStatusArrowFlat32
        icoKPITrendReversedStatusArrowUp32
        icoKPITrendReversedStatusArrowDown32
        icoKPITrendReversedStatusArrowFlat32
        icoKPITrendFaceUp32
        icoKPITrendFaceDown32
        icoKPITrendFaceFlat32
    End Enum

End Namespace
