Namespace Controls.ControlBase
    ''' <summary>
    ''' Values are implicit from zero, so inserting a member renumbers every later one.
    ''' </summary>
    Public Enum SuperHeaderTypeEnum
        SHT_None
        SHT_Dynamicdocument
        SHT_Designer
        SHT_Dashboard
        SHT_StaticReport
        SHT_MdxEditor
        SHT_Subtotals
        SHT_Dynamicdocument_Active
        SHT_Designer_Active
        SHT_Dashboard_Active
        SHT_StaticReport_Active
        SHT_SteelBlue
        SHT_Layout
        SHT_Layout_Active
        SHT_Dark
        SHT_Light
    End Enum
End Namespace
