Namespace Connectors.MSOlap80.AdomdControlBase
    ''' <summary>
    ''' Indices of the pictures in the main form's ImageList16Olap that the result menus show
    ''' (MainFormBase fills it in a fixed order: Olap.Member.ico is 33, Olap.DrillDownSet.ico 65).
    ''' </summary>
    Public Enum ImageList16MembersEnum
        Member = 33
        DrillDownSet = 65
    End Enum
End Namespace
