Imports GarroTix.Controls.MSOlap80.AdomdControlBase

' The names this project's files index the shared image lists with. ImageList16Olap holds the
' OlapIcons16 and ImageList16 the GeneralIcons16, so each name takes the index of the icon of
' that kind there; hierarchies take the indices CubePlayerTableSource's add-dimension menu gives
' them (46 attribute, 47 user-derived, 48 user-defined hierarchy).

Namespace Controls.MSOlap80.InteropAdomd

    ''' <summary>
    ''' Indices into ImageList16Olap for the dimension, hierarchy and level menu items.
    ''' </summary>
    Public Enum CubeImageEnum
        GenericDimension = OlapIcons16.DimensionStandard
        GenericVirtual = OlapIcons16.DimensionVirtual
        Hierarchy = OlapIcons16.Hierarchy
        AttributeHierarchy = 46
        DateHierarchy = OlapIcons16.DimensionTime
        HomeFolder = OlapIcons16.FolderClosed
        Level = OlapIcons16.Level1
    End Enum

End Namespace

Namespace Dialogs.MSOlap80.InteropAdomd

    ''' <summary>
    ''' Indices into ImageList16Olap for the hierarchy and member tree nodes.
    ''' </summary>
    Public Enum CP3ImageIndex
        GenericHierarchy = OlapIcons16.Hierarchy
        AttributeHierarchy = 46
        NaturalHierarchy = 47
        MultilevelHierarchy = 48
        Member = OlapIcons16.MemberStandard
        CalculatedMember = OlapIcons16.MemberCalculated
    End Enum

    Public Enum ImageIndexEnum
        ImageIndexFolder = OlapIcons16.FolderClosed
    End Enum

    ''' <summary>
    ''' Indices into ImageList16 for the dialog buttons.
    ''' </summary>
    Public Enum ImageIndex
        Help16 = GeneralIcons16.icoButtonHelp
        IconOk = GeneralIcons16.icoButtonOK
        IconCancel = GeneralIcons16.icoButtonCancel
    End Enum

    Public Enum CubePlayerImageList
        SetVariableMemberExpressionHelp = GeneralIcons16.icoButtonHelp
        SetVariableMemberExpressionValid = GeneralIcons16.icoButtonOK
        SetVariableMemberExpressionInvalid = GeneralIcons16.icoButtonCancel
    End Enum

End Namespace

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        ''' <summary>
        ''' The cell image a header cell gets in ImageList16Olap, by the kind of its member.
        ''' </summary>
        Friend NotInheritable Class Settings
            Public Enum CellType
                Measure = OlapIcons16.MeasureStandard
                CalculatedMeasure = OlapIcons16.MeasureCalculated
                Member = OlapIcons16.MemberStandard
                WithMember = OlapIcons16.MemberCalculated
            End Enum
        End Class
    End Class

End Namespace
