' Wraps the list view of a query designer data source so callers can check for duplicates and read
' its items as parser input. Each list item's Tag holds the OLAP object it shows, and every method
' here scans ListViewControl.Items and branches on the exact runtime type of that Tag. The
' IsItemPresent overloads decide whether an object is already listed. The GetParserObjects family
' turns tagged items into a ParserObjects collection whose axis index comes from the control's
' DataType. AddListItem sets an item's checked state from ListViewItemIncluded and keeps
' BlocCheckedChange raised while the item is added.
Option Explicit On 
Option Strict On
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Strings
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region " Fields "

#Region " Public Fields "
#End Region

#End Region
#Region " Methodes Internal "
    ''' <summary>
    ''' Looks up a listed object by id or unique name and returns on the first hit. Tags whose type
    ''' has no case below count as a hit with no comparison at all. Hierarchy, level, member, range,
    ''' time, measure and inner query tags are skipped, so they never match here.
    ''' </summary>
    Friend Function IsItemPresent(ByVal MyObjectID As String, ByVal MyUniqueName As String) As Boolean
        IsItemPresent = True
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing Then
                    Select Case ListViewItem.Tag.GetType()
                        ' GetType compares exact types, so an instance of a subclass of any listed
                        ' type does not land in its parent's case and goes to Case Else instead.
                        Case GetType(Heirarchy), GetType(Level), GetType(Member)
                            'We do not propose this type of objects in CubesPlayer 
                            Continue For
                        ' For CPMember, CPLevel and KPIMember tags only UniqueName is compared;
                        ' MyObjectID plays no part for these types.
                        Case GetType(CPMember)
                            If CType(ListViewItem.Tag, CPMember).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(CPLevel)
                            If CType(ListViewItem.Tag, CPLevel).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(KPIMember)
                            If CType(ListViewItem.Tag, KPIMember).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(RangeMember), GetType(TimeMember), GetType(Measure)
                            'We do not propose this type of objects in CubesPlayer 
                            Continue For
                        ' For measure groups, calculated members, calculated sets and named sets,
                        ' a match on either ObjectID or UniqueName is enough.
                        Case GetType(CPMeasureGroup)
                            If CType(ListViewItem.Tag, CPMeasureGroup).ObjectID.Equals(MyObjectID) Then
                                Return True
                            End If
                            If CType(ListViewItem.Tag, CPMeasureGroup).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(LocalCalculatedMember)
                            If CType(ListViewItem.Tag, LocalCalculatedMember).ObjectID.Equals(MyObjectID) Then
                                Return True
                            End If
                            If CType(ListViewItem.Tag, LocalCalculatedMember).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(LocalCalculatedSet)
                            If CType(ListViewItem.Tag, LocalCalculatedSet).ObjectID.Equals(MyObjectID) Then
                                Return True
                            End If
                            If CType(ListViewItem.Tag, LocalCalculatedSet).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        Case GetType(NamedSet)
                            If CType(ListViewItem.Tag, NamedSet).ObjectID.Equals(MyObjectID) Then
                                Return True
                            End If
                            If CType(ListViewItem.Tag, NamedSet).UniqueName.Equals(MyUniqueName) Then
                                Return True
                            End If
                        ' An inner query is skipped, and the scan goes on with the items listed
                        ' after it.
                        Case GetType(DesignerInnerQuery)
                            'We do not propose this type of objects in CubesPlayer because no Internal Query can be repeated
                            Continue For
                        ' A tag of any type not listed above makes the whole call return True at
                        ' the first such item, whatever the ids passed in.
                        Case Else
                            Return True
                    End Select
                End If
            Next
        End If
        ' Reached when the list is empty or no item returned early.
        Return False
    End Function
    ''' <summary>
    ''' Matches only tags whose exact type is Level, by a case-sensitive UniqueName comparison;
    ''' MyItem is passed ByRef but never reassigned.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Level) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(Level) Then
                    If CType(ListViewItem.Tag, Level).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Besides plain Member tags, this also looks inside range and time members, so a member counts
    ''' as present when it is already used as a range end or as the base of a time member.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Member) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing Then
                    Select Case ListViewItem.Tag.GetType()
                        Case GetType(Member)
                            If CType(ListViewItem.Tag, Member).UniqueName.Equals(MyItem.UniqueName) Then
                                Return True
                            End If
                        Case GetType(RangeMember)
                            ' Only the two end points are compared: a range listed from A to C
                            ' matches A or C, but not a member B that lies between them.
                            If CType(ListViewItem.Tag, RangeMember).StartMember.UniqueName.Equals(MyItem.UniqueName) OrElse _
                                CType(ListViewItem.Tag, RangeMember).EndMember.UniqueName.Equals(MyItem.UniqueName) Then
                                Return True
                            End If
                        Case GetType(TimeMember)
                            ' Compares the member wrapped by the time member, unlike the
                            ' TimeMember overload below, which compares the time member's own
                            ' UniqueName.
                            If CType(ListViewItem.Tag, TimeMember).Member.UniqueName.Equals(MyItem.UniqueName) Then
                                Return True
                            End If
                    End Select
                End If
            Next
        End If
        Return False
    End Function
    Friend Function IsItemPresent(ByRef MyItem As TimeMember) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(TimeMember) Then
                    If CType(ListViewItem.Tag, TimeMember).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Like the Level overload, this and each overload after it matches only the exact tag type and
    ''' compares UniqueName case-sensitively.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As CPMember) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(CPMember) Then
                    If CType(ListViewItem.Tag, CPMember).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    Friend Function IsItemPresent(ByRef MyItem As CPLevel) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(CPLevel) Then
                    If CType(ListViewItem.Tag, CPLevel).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    Friend Function IsItemPresent(ByRef MyItem As RangeMember) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(RangeMember) Then
                    If CType(ListViewItem.Tag, RangeMember).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    Friend Function IsItemPresent(ByRef MyItem As LocalCalculatedMember) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(LocalCalculatedMember) Then
                    If CType(ListViewItem.Tag, LocalCalculatedMember).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    Friend Function IsItemPresent(ByRef MyItem As LocalCalculatedSet) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(LocalCalculatedSet) Then
                    If CType(ListViewItem.Tag, LocalCalculatedSet).UniqueName.Equals(MyItem.UniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' An inner query is identified by its name together with its group name, not by a unique name,
    ''' and its tag is the designer-side DesignerInnerQuery type.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As CPInnerQuery) As Boolean
        If ListViewControl.Items.Count > 0 Then
            For Each ListViewItem As ListViewItem In ListViewControl.Items
                If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Tag.GetType() Is GetType(DesignerInnerQuery) Then
                    Dim oInnerQuery As DesignerInnerQuery = CType(ListViewItem.Tag, DesignerInnerQuery)
                    ' Both comparisons are case-insensitive through ToUpper, and both must hold:
                    ' "Sales" in group "Q1" matches "SALES" in "q1", but not "Sales" in group
                    ' "Q2".
                    If oInnerQuery.ItemName.ToUpper.Equals(MyItem.Name.ToUpper) AndAlso oInnerQuery.GroupName.ToUpper.Equals(MyItem.CPInnerQueryGroup.Name.ToUpper) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
#End Region
    ''' <summary>
    ''' Collects the unique names of the listed measures, or returns an empty collection when the
    ''' list has no items.
    ''' </summary>
    Public Function GetMeasures() As CPStrings
        Dim Measures As CPStrings = New CPStrings()
        If ListViewControl.Items.Count = 0 Then
            Return Measures
        End If
        For Each ListViewItem As ListViewItem In ListViewControl.Items
            ' DataType belongs to the control, not to the item, so either every tagged item adds
            ' its name or none does; checked state is ignored.
            If Not ListViewItem.Tag Is Nothing AndAlso DataType = DataTypeEnum.MeasureData Then
                Measures.Add(CType(ListViewItem.Tag, Measure).UniqueName)
            End If
        Next
        Return Measures
    End Function

    ''' <summary>
    ''' Builds parser input from the checked items only, and records in CPHierarchiesChecked the
    ''' hierarchies those items belong to.
    ''' </summary>
    Public Function GetParserObjects() As ParserObjects
        ' The hierarchy list is cleared before the empty-list check, so it is reset even when the
        ' call returns Nothing.
        CPHierarchiesChecked.Clear()
        If ListViewControl.Items.Count = 0 Then
            Return Nothing
        End If
        Dim MyParserObject As ParserObject = Nothing
        Dim MyParserObjects = New ParserObjects(True, True)
        For Each ListViewItem As ListViewItem In ListViewControl.Items
            If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Checked = True Then
                Try
                    MyParserObject = New ParserObject(ListViewItem.Tag)
                    ' Each hierarchy unique name is added at most once, however many checked items
                    ' share it.
                    If Not CPHierarchiesChecked.Contains(MyParserObject.HierarchyUniqueName) Then
                        CPHierarchiesChecked.Add(MyParserObject.HierarchyUniqueName)
                    End If
                Catch ex As Exception
                    'for objets without Heirarchy ex. NamedSET
                End Try

                If MyParserObject.IsValidObject Then
                    ' The axis follows the control's DataType. ColumnData and any DataType not
                    ' listed leave the axis index the ParserObject constructor set.
                    Select Case DataType
                        Case DataTypeEnum.FilterData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.FilterAxisIndex
                        Case DataTypeEnum.PageData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.PageAxisIndex
                        Case DataTypeEnum.ColumnData
                            'Do nothing
                        Case DataTypeEnum.RowData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.RowAxisIndex
                    End Select
                    MyParserObjects.Add(CType(MyParserObject, ParserObject))
                End If
            End If
        Next
        ' Callers get Nothing, not an empty collection, when no item produced a valid object.
        If MyParserObjects.Count > 0 Then
            Return MyParserObjects
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same conversion as GetParserObjects, but over every tagged item whatever its checked state,
    ''' and CPHierarchiesChecked is not touched.
    ''' </summary>
    Public Function GetParserObjects_forSave() As ParserObjects
        If ListViewControl.Items.Count = 0 Then
            Return Nothing
        End If
        Dim MyParserObject As ParserObject = Nothing
        Dim MyParserObjects = New ParserObjects(True, True)
        For Each ListViewItem As ListViewItem In ListViewControl.Items
            If Not ListViewItem.Tag Is Nothing Then
                Try
                    MyParserObject = New ParserObject(ListViewItem.Tag)
                Catch ex As Exception
                    'for objets without Heirarchy ex. NamedSET
                End Try
                If MyParserObject.IsValidObject Then
                    Select Case DataType
                        Case DataTypeEnum.FilterData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.FilterAxisIndex
                        Case DataTypeEnum.PageData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.PageAxisIndex
                        Case DataTypeEnum.ColumnData
                            'Do nothing
                        Case DataTypeEnum.RowData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.RowAxisIndex
                    End Select
                    MyParserObjects.Add(CType(MyParserObject, ParserObject))
                End If
            End If
        Next
        If MyParserObjects.Count > 0 Then
            Return MyParserObjects
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gathers the unchecked items whose parser object is not visible, using the same axis mapping
    ''' as the other builders.
    ''' </summary>
    Public Function GetParserObjects_With() As ParserObjects
        If ListViewControl.Items.Count = 0 Then
            Return Nothing
        End If
        Dim MyParserObject As ParserObject = Nothing
        Dim MyParserObjects = New ParserObjects(True, True)
        For Each ListViewItem As ListViewItem In ListViewControl.Items
            If Not ListViewItem.Tag Is Nothing AndAlso ListViewItem.Checked = False Then
                Try
                    MyParserObject = New ParserObject(ListViewItem.Tag)
                    ' Visible objects are skipped right after construction, so only hidden,
                    ' unchecked ones reach the collection.
                    If MyParserObject.Isvisible Then
                        Continue For
                    End If
                Catch ex As Exception
                    'for objets without Heirarchy ex. NamedSET
                End Try

                If MyParserObject.IsValidObject Then
                    Select Case DataType
                        Case DataTypeEnum.FilterData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.FilterAxisIndex
                        Case DataTypeEnum.PageData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.PageAxisIndex
                        Case DataTypeEnum.ColumnData
                            'Do nothing
                        Case DataTypeEnum.RowData
                            MyParserObject.AxisIndexEnum = AxisIndexEnum.RowAxisIndex
                    End Select
                    MyParserObjects.Add(CType(MyParserObject, ParserObject))
                End If
            End If

        Next
        If MyParserObjects.Count > 0 Then
            Return MyParserObjects
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Shadows hides the base member of the same name. An imageIx of -1 (the default) or less
    ''' creates the item without an image index, and 0 or more uses it.
    ''' </summary>
    Friend Shadows Function AddListItem(ByVal caption As String, ByVal olapElement As Object, Optional ByVal imageIx As Integer = -1) As ListViewItem
        Dim NewItem As ListViewItem
        If imageIx > -1 Then
            NewItem = New ListViewItem(caption, imageIx)
        Else
            NewItem = New ListViewItem(caption)
        End If
        ' The checked state is set before the item reaches the list, so it is already final when
        ' the item is added.
        NewItem.Checked = ListViewItemIncluded(olapElement)
        ' BlocCheckedChange stays True only while the inner AddListItem call runs and is set back
        ' to False before the added item is returned.
        BlocCheckedChange = True
        Dim AddedItem As ListViewItem = AddListItem(NewItem, olapElement)
        BlocCheckedChange = False
        Return AddedItem
    End Function
End Class
End Namespace
