Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' The ITableResult members the static result has and the table result lacked, read from what
    ''' the table result holds: its cell set and its row and column query hierarchies.
    ''' </summary>
    Partial Public Class QueryTableResult

        ''' <summary>
        ''' The captions of the filter-axis members joined with ", ", as the static result builds
        ''' its caption from its filter hierarchies.
        ''' </summary>
        Public ReadOnly Property FilterCaption As String Implements ITableResult.FilterCaption
            Get
                Dim myCaptions As New List(Of String)
                Try
                    If CellSet Is Nothing OrElse CellSet.FilterAxis Is Nothing Then Return ""
                    For Each myPosition As Microsoft.AnalysisServices.AdomdClient.Position In CellSet.FilterAxis.Positions
                        For Each myMember As Microsoft.AnalysisServices.AdomdClient.Member In myPosition.Members
                            myCaptions.Add(myMember.Caption)
                        Next
                    Next
                Catch ex As Exception
                End Try
                Return String.Join(", ", myCaptions.ToArray)
            End Get
        End Property

        ''' <summary>One header row per column hierarchy, as in the static result.</summary>
        Public ReadOnly Property ActualFixedRowCount As Integer Implements ITableResult.ActualFixedRowCount
            Get
                If CPColumnQueryHierarchies Is Nothing Then Return 0
                Return CPColumnQueryHierarchies.Count
            End Get
        End Property

        ''' <summary>One header column per row hierarchy, as in the static result.</summary>
        Public ReadOnly Property ActualFixedColumnCount As Integer Implements ITableResult.ActualFixedColumnCount
            Get
                If CPRowQueryHierarchies Is Nothing Then Return 0
                Return CPRowQueryHierarchies.Count
            End Get
        End Property

        ''' <summary>
        ''' A table result keeps its hierarchies as CPColumnQueryHierarchies; it holds no static
        ''' report hierarchies, so this is Nothing.
        ''' </summary>
        Public ReadOnly Property ColumnHeirarchies As QueryStaticReportHeirarchies Implements ITableResult.ColumnHeirarchies
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>As ColumnHeirarchies: the table result keeps CPRowQueryHierarchies instead.</summary>
        Public ReadOnly Property RowHeirarchies As QueryStaticReportHeirarchies Implements ITableResult.RowHeirarchies
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Valid once the query has returned a cell set.</summary>
        Public ReadOnly Property IsValid As Boolean Implements ITableResult.IsValid
            Get
                Return Not CellSet Is Nothing
            End Get
        End Property

        ''' <summary>Styles the row or column hierarchy of the same unique name.</summary>
        Public Sub SetHierarchyStyle(ByRef MyGridControl As C1FlexGrid, ByVal IsRow As Boolean, ByVal hh As QueryStaticReportHierarchy, ByVal hierarchyFormatString As String) Implements ITableResult.SetHierarchyStyle
            If hh Is Nothing Then Return
            Dim myHierarchies As CPQueryHierarchies = If(IsRow, CPRowQueryHierarchies, CPColumnQueryHierarchies)
            If myHierarchies Is Nothing Then Return
            For Each myHierarchy As Heirarchy In myHierarchies
                If myHierarchy.UniqueName = hh.HierarchyUniqueName Then
                    SetHierarchyStyle(MyGridControl, IsRow, myHierarchy, hierarchyFormatString)
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills the grid with the whole cell set, with member icons when an image list is given,
        ''' as the table source does in full mode.
        ''' </summary>
        Public Sub DisplayCellset(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing) Implements ITableResult.DisplayCellset
            If MyImageList16Olap Is Nothing Then
                DisplayFullCellsetNoImage(MyGridControl)
            Else
                DisplayFullCellsetImage(MyGridControl, MyImageList16Olap)
            End If
        End Sub
    End Class
End Namespace
