' Wraps a query measure and a generic list of ITableMember as an ITableCell, building the list
' from whatever member collection a QueryTableCell or caller supplies. Parser members are
' converted into new TableMember objects. An existing List(Of ITableMember) is adopted by
' reference, so later changes to it show through.
Imports System.Collections.Generic

Public Class TableCell
    Implements ITableCell

    Private mvarCellMembers As Generic.List(Of ITableMember) = New Generic.List(Of ITableMember)
    Private mvarQueryMeasure As QueryMeasure

    ''' <summary>
    ''' With only a measure, the member list stays empty.
    ''' </summary>
    Public Sub New(ByRef MyQueryMeasure As QueryMeasure)
        mvarQueryMeasure = MyQueryMeasure
    End Sub
    Public Sub New(ByRef MyQueryMeasure As QueryMeasure, ByRef MyCellMembers As Object)
        mvarQueryMeasure = MyQueryMeasure
        ExtractTableMembers(MyCellMembers)
    End Sub
    ''' <summary>
    ''' A result table's cell: its measure and its members.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableCell As QueryTableCell)
        ' A Nothing source leaves no measure and an empty member list.
        If MyQueryTableCell Is Nothing Then Exit Sub
        mvarQueryMeasure = MyQueryTableCell.QueryMeasure
        ExtractTableMembers(MyQueryTableCell.CellMembers)
    End Sub

    Private Sub ExtractTableMembers(ByRef MyCellMembers As Object)
        Try
            If MyCellMembers Is Nothing = True Then Exit Sub

            ' Types are matched exactly, so subclasses of either collection and any other type
            ' leave the list empty. Any exception is swallowed, keeping whatever members were
            ' added before it.
            Select Case True
                Case MyCellMembers.GetType() Is GetType(QueryTableParserMembers)
                    Dim lstMbrs As QueryTableParserMembers = DirectCast(MyCellMembers, QueryTableParserMembers)

                    If lstMbrs.Count > 0 Then
                        For Each mbr As QueryTableParserMember In lstMbrs
                            mvarCellMembers.Add(New TableMember(mbr))
                        Next
                    End If
                    Exit Sub

                Case MyCellMembers.GetType() Is GetType(List(Of ITableMember))
                    mvarCellMembers = DirectCast(MyCellMembers, List(Of ITableMember))
                    Exit Sub

            End Select
        Catch ex As Exception

        End Try
    End Sub
#Region "Public Properties"

    Public ReadOnly Property CellMembers() As Generic.List(Of ITableMember) Implements ITableCell.CellMembers
        Get
            Return mvarCellMembers
        End Get
    End Property

    Public ReadOnly Property QueryMeasure() As QueryMeasure Implements ITableCell.QueryMeasure
        Get
            Return mvarQueryMeasure
        End Get
    End Property
#End Region

End Class
