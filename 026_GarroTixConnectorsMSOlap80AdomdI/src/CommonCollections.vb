' Keeps clipboard query members and hierarchies in typed lists that look items up by UniqueName,
' using a case-sensitive linear scan where the first match wins. The hierarchy list also copies
' its names into string collections, and it builds a set expression from the members on an ADOMD
' axis. Each lookup walks the inner list from index 0, so both Add methods stay consistent with
' Item(String) only while UniqueName values are not changed after insertion.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


''' <summary>
''' One member held for a query, with its names, command text, level, axis and two lazily created
''' sub-collections.
''' </summary>
Public Class QueryClipBoardMember
    ''' <summary>
    ''' The string fields start as String.Empty rather than Nothing, so the UniqueName.Equals scans
    ''' in QueryClipBoardMembers do not fail on a member whose name was never set.
    ''' </summary>
    Private mvarUniqueName As String = String.Empty
    Private mvarCaption As String = String.Empty
    Private mvarMdxCommand As String = String.Empty
    Private mvarInnerXML As String = String.Empty
    Private mvarLevel As Level = Nothing
    ''' <summary>
    ''' A new member is on no axis until a caller assigns one.
    ''' </summary>
    Private mvarTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined
    Private mvarTag As Object = Nothing
    Private mvarWithMembers As QueryWithMembers
    Private mvarMembers As CPStrings

    Public Property UniqueName() As String
        Get
            Return Me.mvarUniqueName
        End Get
        Set(ByVal value As String)
            Me.mvarUniqueName = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return Me.mvarCaption
        End Get
        Set(ByVal value As String)
            Me.mvarCaption = value
        End Set
    End Property

    Public Property MdxCommand() As String
        Get
            Return Me.mvarMdxCommand
        End Get
        Set(ByVal value As String)
            Me.mvarMdxCommand = value
        End Set
    End Property


    Public Property InnerXML() As String
        Get
            Return Me.mvarInnerXML
        End Get
        Set(ByVal value As String)
            Me.mvarInnerXML = value
        End Set
    End Property

    Public Property Level() As Level
        Get
            Return Me.mvarLevel
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
           Me.mvarLevel = value
        End Set
    End Property

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            Return Me.mvarTableAxisIndex
        End Get
        Set(ByVal value As TableAxisIndexEnum)
            Me.mvarTableAxisIndex = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return Me.mvarTag
        End Get
        Set(ByVal value As Object)
            Me.mvarTag = value
        End Set
    End Property

    Public Property WithMembers() As QueryWithMembers
        Get
            If (Me.mvarWithMembers Is Nothing) Then
                ' Created on first read, so the getter never returns Nothing; assigning Nothing
                ' only makes the next read build a fresh empty instance.
                Me.mvarWithMembers = New QueryWithMembers
            End If
            Return Me.mvarWithMembers
        End Get
        Set(ByVal value As QueryWithMembers)
            Me.mvarWithMembers = value
        End Set
    End Property


    Public Property Members() As CPStrings
        Get
            If (Me.mvarMembers Is Nothing) Then
                ' Same lazy creation as WithMembers: callers can add to Members without checking
                ' it first.
                Me.mvarMembers = New CPStrings
            End If
            Return Me.mvarMembers
        End Get
        Set(ByVal value As CPStrings)
            Me.mvarMembers = value
        End Set
    End Property


End Class
''' <summary>
''' Ordered list of QueryClipBoardMember in which duplicates are judged by UniqueName only when Add
''' is asked to check.
''' </summary>
Public Class QueryClipBoardMembers
    Inherits CollectionBase

    ''' <summary>
    ''' With MyChack False the member is always appended, even if its UniqueName is already present.
    ''' With True, a UniqueName already present is not added, and the index returned is that of the
    ''' item already holding that UniqueName.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As QueryClipBoardMember, Optional ByVal MyChack As Boolean = True) As Integer
        ' Example: the list holds "[A]" at 0 and "[B]" at 1. Adding another "[B]" with the check
        ' returns 1 and the count stays 2; without the check it is appended at 2.
        If Not MyChack Then
            Me.Insert(Me.List.Count, MyCategory)
            Return Me.List.Count - 1
        Else
            ' With the check on, a Nothing argument fails here on UniqueName before anything is
            ' inserted.
            If Not (Me.CheckingExistingItem(MyCategory.UniqueName)) Then
                Me.Insert(Me.List.Count, MyCategory)
                Return Me.List.Count - 1
            Else
                ' Item(String) yields the first item with the name, and IndexOf finds that same
                ' instance, so the result is its position.
                Return Me.IndexOf(Me.Item(MyCategory.UniqueName))
            End If
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryClipBoardMember)
        ' The index may range from 0 to Count; CollectionBase validates the item, so Nothing is
        ' rejected here.
        Me.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryClipBoardMember
        Get
            Return CType(Me.List.Item(Index), QueryClipBoardMember)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryClipBoardMember
        Get
            Dim MyItem As QueryClipBoardMember
            If Me.Count <= 0 Then Return Nothing
            For i As Integer = 0 To Me.Count - 1
                MyItem = CType(Me.Item(i), QueryClipBoardMember)
                ' Equals is an ordinal, case-sensitive comparison, so "[a]" does not find "[A]".
                If MyItem.UniqueName.Equals(Mykey) Then Return MyItem
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryClipBoardMember)
        ' Remove, Contains and IndexOf match by object, not by UniqueName, and CollectionBase
        ' throws from Remove when the instance is not in the list.
        Me.List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As QueryClipBoardMember) As Boolean
        Return Me.List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryClipBoardMember) As Integer
        Return Me.List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Mirrors Item(String) but reports only whether a match exists; an empty list returns False at
    ''' once.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyItem As QueryClipBoardMember
        If Me.Count <= 0 Then Return False
        For i As Integer = 0 To Me.Count - 1
            MyItem = CType(Me.Item(i), QueryClipBoardMember)
            If MyItem.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function


End Class

''' <summary>
''' Ordered hierarchy list with no duplicate UniqueName when filled through Add, since Add always
''' checks.
''' </summary>
Public Class CPQueryHierarchies
    Inherits CollectionBase

    Public Overloads Function Add(ByVal MyCategory As Heirarchy) As Integer
        If Not (Me.CheckingExistingItem(MyCategory.UniqueName)) Then
            Me.Insert(Me.List.Count, MyCategory)
            Return Me.List.Count - 1
        Else
            ' An existing name returns the index of the stored instance and leaves the passed
            ' object out of the list.
            Return Me.IndexOf(Me.Item(MyCategory.UniqueName))
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Heirarchy)
        Me.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Heirarchy
        Get
            Return CType(Me.List.Item(Index), Heirarchy)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As Heirarchy
        Get
            Dim MyItem As Heirarchy
            If Me.Count <= 0 Then Return Nothing
            For i As Integer = 0 To Me.Count - 1
                MyItem = CType(Me.Item(i), Heirarchy)
                If MyItem.UniqueName.Equals(Mykey) Then Return MyItem
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As Heirarchy)
        Me.List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As Heirarchy) As Boolean
        Return Me.List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As Heirarchy) As Integer
        Return Me.List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyItem As Heirarchy
        If Me.Count <= 0 Then Return False
        For i As Integer = 0 To Me.Count - 1
            MyItem = CType(Me.Item(i), Heirarchy)
            If MyItem.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function

    Public Sub ExtractDimensions(ByRef MyDimensions As QueryStrings, ByRef MyHeirarchies As QueryStrings)
        Dim MyItem As Heirarchy
        Dim MyDimension As QueryString
        Dim MyHeirarchy As QueryString
        ' Because both arguments are ByRef, a Nothing argument is replaced with a new collection
        ' the caller receives; an existing collection is appended to, not cleared.
        If MyDimensions Is Nothing Then MyDimensions = New QueryStrings()
        If MyHeirarchies Is Nothing Then MyHeirarchies = New QueryStrings()
        If Me.Count <= 0 Then Exit Sub
        For Each MyItem In Me
            ' Each dimension and hierarchy entry uses its unique name as both of the QueryString
            ' constructor arguments and is marked for the column axis.
            MyDimension = New QueryString(MyItem.Dimension.UniqueName, MyItem.Dimension.UniqueName)
            MyHeirarchy = New QueryString(MyItem.UniqueName, MyItem.UniqueName)
            MyDimension.TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            MyHeirarchy.TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            MyDimensions.Add(MyDimension, True)
            MyHeirarchies.Add(MyHeirarchy, True)
        Next
    End Sub
    ''' <summary>
    ''' Captions join the dimension and hierarchy Name with a dot. Example: dimension "Time" with
    ''' hierarchy "Fiscal" gives "Time.Fiscal", while a hierarchy whose UniqueName equals its
    ''' dimension's gives just "Time". Measure hierarchies are skipped unless the flag is set.
    ''' </summary>
    Public Sub ExtractDimensionCaptions(ByRef MyHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)
        Dim MyItem As Heirarchy
        If MyHeirarchies Is Nothing Then MyHeirarchies = New CPStrings()
        ' Any exception ends the loop silently, leaving whatever captions were added before it in
        ' the caller's collection.
        Try
            If Me.Count <= 0 Then Exit Sub
            For Each MyItem In Me
                If MyIncludeMeasureHirarchy Then
                    If Not (MyItem.UniqueName = MyItem.Dimension.UniqueName) Then
                        MyHeirarchies.Add(MyItem.Dimension.Name + "." + MyItem.Name)
                    Else
                        MyHeirarchies.Add(MyItem.Dimension.Name)
                    End If
                Else
                    If Not MyItem.IsMeasureHierarchy Then
                        If Not (MyItem.UniqueName = MyItem.Dimension.UniqueName) Then
                            MyHeirarchies.Add(MyItem.Dimension.Name + "." + MyItem.Name)
                        Else
                            MyHeirarchies.Add(MyItem.Dimension.Name)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds hierarchy unique names, not dimension names, optionally leaving out measure
    ''' hierarchies; errors are swallowed as in ExtractDimensionCaptions.
    ''' </summary>
    Public Sub ExtractDimensions(ByRef MyHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)
        Dim MyItem As Heirarchy
        If MyHeirarchies Is Nothing Then MyHeirarchies = New CPStrings()
        Try
            If Me.Count <= 0 Then Exit Sub
            For Each MyItem In Me
                If MyIncludeMeasureHirarchy Then
                    MyHeirarchies.Add(MyItem.UniqueName)
                Else
                    If Not MyItem.IsMeasureHierarchy Then MyHeirarchies.Add(MyItem.UniqueName)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Produces the same entries as the QueryStrings overload of ExtractDimensions: one column-axis
    ''' dimension entry and one hierarchy entry per item, appended to the caller's collections.
    ''' </summary>
    Public Sub GetDimensions(ByRef MyDimensions As QueryStrings, ByRef MyHeirarchies As QueryStrings)
        Dim MyItem As Heirarchy
        Dim MyDimension As QueryString
        Dim MyHeirarchy As QueryString
        If MyDimensions Is Nothing Then MyDimensions = New QueryStrings()
        If MyHeirarchies Is Nothing Then MyHeirarchies = New QueryStrings()
        If Me.Count <= 0 Then Exit Sub
        For Each MyItem In Me
            MyDimension = New QueryString(MyItem.Dimension.UniqueName, MyItem.Dimension.UniqueName)
            MyHeirarchy = New QueryString(MyItem.UniqueName, MyItem.UniqueName)
            MyDimension.TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            MyHeirarchy.TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            MyDimensions.Add(MyDimension, True)
            MyHeirarchies.Add(MyHeirarchy, True)
        Next
    End Sub

    ''' <summary>
    ''' Each hierarchy, in list order, is matched against every member of every position on the
    ''' axis, so the work grows with hierarchies × positions × members per position. When
    ''' MyIncludeMeasure is False, measure hierarchies gather no members and add nothing.
    ''' </summary>
    Public Function GetDimensionMdxCommand(ByRef MyCube As Cube, ByRef MyAxis As Microsoft.AnalysisServices.AdomdClient.Axis, ByVal MyIncludeMeasure As Boolean) As String

        Dim MyAllCommand As New ArrayList
        Dim MyItemCommand As String = ""
        Dim MyHeirarchy As Heirarchy
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim MyMembers As QueryAdomdCellMembers

        For Each MyHeirarchy In Me
            MyMembers = New QueryAdomdCellMembers
            If MyIncludeMeasure Then
                For Each MyPosition In MyAxis.Positions
                    For Each MyAdomdMember In MyPosition.Members
                        ' A member belongs to this hierarchy when CommonRoutines resolves its
                        ' parent hierarchy's unique name to exactly this hierarchy's UniqueName.
                        If CommonRoutines.GetParentHeirarchyUniqueName(MyCube, MyAdomdMember).Equals(MyHeirarchy.UniqueName) Then
                            MyMembers.Add(MyAdomdMember)
                        End If
                    Next
                Next
            Else
                If Not (MyHeirarchy.IsMeasureHierarchy) Then
                    For Each MyPosition In MyAxis.Positions
                        For Each MyAdomdMember In MyPosition.Members
                            If CommonRoutines.GetParentHeirarchyUniqueName(MyCube, MyAdomdMember).Equals(MyHeirarchy.UniqueName) Then
                                MyMembers.Add(MyAdomdMember)
                            End If
                        Next
                    Next
                End If
            End If
            ' Hierarchies with no matching members, or whose command comes back empty, are left
            ' out of the combined expression, so they shift nothing in the cross-join order.
            If MyMembers.Count > 0 Then
                MyItemCommand = ""
                MyItemCommand = CommonRoutines.GetHeirarchyCommand(MyMembers)
                If Not (MyItemCommand = "") Then
                    MyAllCommand.Add(MyItemCommand)
                End If
            End If
        Next
        ' One hierarchy's members are returned as they are; the sets of two or more are
        ' cross-joined in order, as CrossJoin(CrossJoin({A},{B}),{C}). Empty when no hierarchy
        ' had matching axis members.
        If MyAllCommand.Count > 1 Then
            ' The joined pieces keep the "|" characters exactly as written in these literals.
            MyItemCommand = "{|" & CStr(MyAllCommand(0)) & "}|"
            For i As Integer = 1 To MyAllCommand.Count - 1
                MyItemCommand = "CrossJoin|(|" & MyItemCommand & ",|{|" & CStr(MyAllCommand(i)) & "}|)|"
            Next
        End If
        Return MyItemCommand
    End Function
    ''' <summary>
    ''' Only the first hierarchy in the list whose UniqueName equals the requested name is used.
    ''' Unlike GetDimensionMdxCommand, the parent hierarchy is resolved through the cube's own
    ''' method. An empty list, a Nothing cube or axis, or a name not in the list gives an empty
    ''' collection.
    ''' </summary>
    Public Function GetDimensionMembers(ByRef MyCube As Cube, ByRef MyHierarchyUniqueName As String, ByRef MyAxis As Microsoft.AnalysisServices.AdomdClient.Axis) As CPStrings
        Dim MyMembers As New CPStrings
        If Me.Count <= 0 OrElse MyCube Is Nothing OrElse MyAxis Is Nothing Then Return MyMembers
        Dim MyItem As Heirarchy
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPosition As Microsoft.AnalysisServices.AdomdClient.Position
        For Each MyItem In Me
            If MyItem.UniqueName.Equals(MyHierarchyUniqueName) Then
                For Each MyPosition In MyAxis.Positions
                    For Each MyAdomdMember In MyPosition.Members
                        If MyCube.GetParentHeirarchyUniqueName(MyAdomdMember).Equals(MyItem.UniqueName) Then
                            ' Member unique names are added in axis position order; a member
                            ' repeated across positions reaches Add once per position.
                            MyMembers.Add(MyAdomdMember.UniqueName)
                        End If
                    Next
                Next
                ' Stops after the matching hierarchy, since UniqueName values in this list are
                ' unique when it is filled through Add.
                Exit For
            End If
        Next
        Return MyMembers
    End Function

End Class
