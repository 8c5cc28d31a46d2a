Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource

    ''' <summary>
    ''' Image indices of the list items, in the OLAP image list (OlapIcons16).
    ''' </summary>
    Friend Enum Icon
        CHMmember = OlapIcons16.Member
        CHMMemberSingle = OlapIcons16.MemberStandard
        CHMMeasure = OlapIcons16.Measure
        CHMTasklist = OlapIcons16.List
        CHMTimeMember = OlapIcons16.TimeMember
        CHMMemberRange = OlapIcons16.PP_Range
        CHMTasklistSearch = OlapIcons16.MemberPeriodsToDate
        CHMTasklistSearchArrow = OlapIcons16.MemberParallelPeriodIcon
        CourierElipse16 = OlapIcons16.LevelOther
    End Enum

    ''' <summary>
    ''' Image indices of hierarchy and set items, in the OLAP image list (OlapIcons16).
    ''' </summary>
    Friend Enum ImageList16Map
        Hierarchy = OlapIcons16.Hierarchy
        TupleHierarchies = OlapIcons16.CalculatedSet
    End Enum

    Friend Enum UVdmViewImageIndex
        [Set] = OlapIcons16.NamedSet
        TimeSet = OlapIcons16.CalculatedSet
    End Enum

    ''' <summary>
    ''' Images of the organize button in ImageList16: the same two that SetCPHierarchies shows for
    ''' the use-generate state.
    ''' </summary>
    Friend Enum ImageListMap16
        ChooseDimension = 190
        Generate = 202
    End Enum

    ''' <summary>
    ''' Sends the math-measure menu to the relative-measure dialog. Nothing in the program sets
    ''' it, so the math-measure dialog is used.
    ''' </summary>
    Friend Ora9iNewLayout As Boolean

    ''' <summary>
    ''' Types of the locals the new-measure and parallel-period routines declare (and leave unused).
    ''' </summary>
    Friend Enum NewMeasureTypeEnum
        Undefined
    End Enum

    Friend Enum TimeDimensionMemberTypeEnum_Parallel_LEVEL_ATTRIBUTE_VALUES
        Undefined
    End Enum

    ''' <summary>
    ''' Lists here the items of a hierarchy moved from another axis list: MyArrayList holds that
    ''' list's ListViewItems, and the caller has already moved their CPHeirarchy into this list's
    ''' CPHeirarchies. Pass MyFireEvent False to add without raising PropertyChanged.
    ''' </summary>
    Friend Sub DropDimensionOnListView(ByVal MyArrayList As ArrayList, Optional ByVal MyFireEvent As Boolean = True)
        If MyArrayList Is Nothing OrElse MyArrayList.Count <= 0 Then Exit Sub
        Me.ListViewControl.BeginUpdate()
        For Each myItem As ListViewItem In MyArrayList
            Me.AddListItem(myItem.Text, myItem.Tag, myItem.ImageIndex)
        Next
        Me.ListViewControl.EndUpdate()
        If MyFireEvent Then RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
    End Sub

End Class
End Namespace
