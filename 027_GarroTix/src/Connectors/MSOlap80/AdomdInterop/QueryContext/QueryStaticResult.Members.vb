Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' ITableResult members that QueryTableResult also has, read from what the static result
    ''' holds: its grid, its row, column and filter hierarchies.
    ''' </summary>
    Partial Public Class QueryStaticResult

        Public ReadOnly Property ObjectType As ObjectTypeEnum Implements ITableResult.ObjectType
            Get
                Return ObjectTypeEnum.TableResult
            End Get
        End Property

        ''' <summary>No rank is calculated on a result read from a panel; the table result sets
        ''' its flag only to False as well.</summary>
        Public ReadOnly Property IsRankCalculated() As Boolean Implements ITableResult.IsRankCalculated
            Get
                Return False
            End Get
        End Property

        ''' <summary>True when the member's hierarchy is a row or column hierarchy of the result
        ''' and holds a member of the same unique name.</summary>
        Public ReadOnly Property IsTrueTableMember(ByVal MyMember As QueryTableParserMember) As Boolean Implements ITableResult.IsTrueTableMember
            Get
                If MyMember Is Nothing Then Return False
                For Each myHierarchies As QueryStaticReportHeirarchies In New QueryStaticReportHeirarchies() {RowHeirarchies, ColumnHeirarchies}
                    If myHierarchies Is Nothing Then Continue For
                    For Each myHierarchy As QueryStaticReportHierarchy In myHierarchies
                        If myHierarchy.HierarchyUniqueName <> MyMember.HierarchyUniqueName OrElse myHierarchy.QueryStaticReportMembers Is Nothing Then Continue For
                        For Each myStaticMember As QueryStaticReportMember In myHierarchy.QueryStaticReportMembers
                            If myStaticMember.MemberUniqueName = MyMember.UniqueName Then Return True
                        Next
                    Next
                Next
                Return False
            End Get
        End Property

        ''' <summary>Styles the static row or column hierarchy of the same unique name.</summary>
        Public Sub SetHierarchyStyle(ByRef MyGridControl As C1FlexGrid, ByVal IsRow As Boolean, ByVal hh As Heirarchy, ByVal hierarchyFormatString As String) Implements ITableResult.SetHierarchyStyle
            If hh Is Nothing Then Return
            Dim myHierarchies As QueryStaticReportHeirarchies = If(IsRow, RowHeirarchies, ColumnHeirarchies)
            If myHierarchies Is Nothing Then Return
            For Each myHierarchy As QueryStaticReportHierarchy In myHierarchies
                If myHierarchy.HierarchyUniqueName = hh.UniqueName Then
                    SetHierarchyStyle(MyGridControl, IsRow, myHierarchy, hierarchyFormatString)
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' The parser members of the header cells of a column (fixed rows) and a row (fixed
        ''' columns), one a hierarchy, as in the table result; measure members go to
        ''' MyMeasureElements.
        ''' </summary>
        Public Function GetFullMembers(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryTableParserMembers = Nothing) As QueryTableParserMembers Implements ITableResult.GetFullMembers
            Dim myMembers As New QueryTableParserMembers
            Dim myHierarchy As String = ""
            AddHeaderMembers(MyGridControl, 0, MyGridControl.Rows.Fixed - 1, MyColumn, MyColumn, myMembers, myHierarchy, MyMeasureElements)
            AddHeaderMembers(MyGridControl, MyRow, MyRow, 0, FixedColumnCount - 1, myMembers, myHierarchy, MyMeasureElements)
            Return myMembers
        End Function

        Public Function GetFullMembersCol(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer) As QueryTableParserMembers Implements ITableResult.GetFullMembersCol
            Dim myMembers As New QueryTableParserMembers
            AddHeaderMembers(MyGridControl, 0, MyGridControl.Rows.Fixed - 1, MyColumn, MyColumn, myMembers, "", Nothing)
            Return myMembers
        End Function

        Public Function GetFullMembersRow(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer) As QueryTableParserMembers Implements ITableResult.GetFullMembersRow
            Dim myMembers As New QueryTableParserMembers
            AddHeaderMembers(MyGridControl, MyRow, MyRow, 0, FixedColumnCount - 1, myMembers, "", Nothing)
            Return myMembers
        End Function

        ''' <summary>The unique names of the column's header members, bottom row first, one a
        ''' hierarchy, joined with "||".</summary>
        Public Function GetFullMembersSubTotals(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String Implements ITableResult.GetFullMembersSubTotals
            Dim myNames As New List(Of String)
            Dim myHierarchy As String = ""
            For i As Integer = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                Dim myMember As QueryTableParserMember = TryCast(MyGridControl.GetUserData(i, MyColumn), QueryTableParserMember)
                If myMember Is Nothing OrElse myMember.HierarchyUniqueName = myHierarchy Then Continue For
                myHierarchy = myMember.HierarchyUniqueName
                myNames.Add(myMember.UniqueName)
            Next
            Return String.Join("||", myNames.ToArray)
        End Function

        Private Sub AddHeaderMembers(ByRef MyGridControl As C1FlexGrid, ByVal MyFirstRow As Integer, ByVal MyLastRow As Integer, _
                                     ByVal MyFirstColumn As Integer, ByVal MyLastColumn As Integer, ByVal MyMembers As QueryTableParserMembers, _
                                     ByRef MyHierarchy As String, ByRef MyMeasureElements As QueryTableParserMembers)
            For i As Integer = MyFirstRow To MyLastRow
                For j As Integer = MyFirstColumn To MyLastColumn
                    Dim myMember As QueryTableParserMember = TryCast(MyGridControl.GetUserData(i, j), QueryTableParserMember)
                    If myMember Is Nothing Then Continue For
                    If myMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                        If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryTableParserMembers
                        MyMeasureElements.Add(myMember)
                    ElseIf myMember.HierarchyUniqueName <> MyHierarchy Then
                        MyHierarchy = myMember.HierarchyUniqueName
                        MyMembers.Add(myMember)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Fills the measures from the members of the measure hierarchy, looked for on the
        ''' columns, then the rows, then the filter, as the table result finds them on its axes;
        ''' with none there, the cube's default measure that the report keeps on its measure axis.
        ''' </summary>
        Private Sub FindMeasureNames()
            For Each myHierarchies As QueryStaticReportHeirarchies In New QueryStaticReportHeirarchies() {mvarColumnHeirarchies, mvarRowHeirarchies, mvarFilterHeirarchies}
                If myHierarchies Is Nothing Then Continue For
                For Each myHierarchy As QueryStaticReportHierarchy In myHierarchies
                    If Not myHierarchy.IsMeasureHeirarchy OrElse myHierarchy.QueryStaticReportMembers Is Nothing Then Continue For
                    For Each myMember As QueryStaticReportMember In myHierarchy.QueryStaticReportMembers
                        If Not mvarQueryMeasures.Item(myMember.MemberUniqueName) Is Nothing Then Continue For
                        Dim myQueryMeasure As New QueryMeasure
                        myQueryMeasure.MeasureName = myMember.MemberUniqueName
                        myQueryMeasure.MeasureCaption = myMember.MemberCaption
                        mvarQueryMeasures.Add(myQueryMeasure)
                    Next
                Next
                If mvarQueryMeasures.Count > 0 Then Return
            Next
            If mvarQueryMeasures.Count = 0 AndAlso Not mvarQueryStaticReportPanel.DefaultQueryMeasure Is Nothing Then mvarQueryMeasures.Add(mvarQueryStaticReportPanel.DefaultQueryMeasure)
        End Sub
    End Class
End Namespace
