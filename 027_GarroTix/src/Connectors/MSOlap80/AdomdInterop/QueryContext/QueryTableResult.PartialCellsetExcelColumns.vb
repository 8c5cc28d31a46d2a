' Writes the column headers of a query result into a FlexGrid, one grid column per position on the
' column axis and one row per member in that position. Each header cell gets a caption prefixed by
' its level's token spacing, an icon for measure, calculated measure, WITH member or plain member,
' the header style, and the source member as user data. Member properties are written as extra
' rows under their member and recorded in CPTableMemberProperties. Captions are cut short only
' when TableRowHeaderLength is positive. Errors are stored in mvarLastError and reported through
' OnPropertyChanged rather than rethrown.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdClientServer
Imports MSAnalysis = Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        ''' <summary>
        ''' Reads mvarColumnAxis, mvarSelectedCube, WithClause and the fixed row and column offsets,
        ''' and writes only into header rows of the grid. Of the optional parameters, only
        ''' MyImageList16Olap is read; without it, no icons are set.
        ''' </summary>
        Private Sub DisplayPartialCellset_Excel_Columns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyResultsModeEnum As GridResultsModeEnum = GridResultsModeEnum.LargeNumbers, Optional ByRef MyImageList16KPI As ImageList = Nothing, Optional ByRef MyImageList32KPI As ImageList = Nothing, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Try
                ' Redraw is switched off before any cell is touched, so the many single-cell
                ' writes below do not each repaint the grid.
                MyGridControl.Redraw = False
                ' Both flags stay False unless the query has a WITH clause that yields at least
                ' one member, so the WithMember icon can only appear in that case.
                Dim isWithMemberPresent As Boolean = False
                Dim isWithMeasurePresent As Boolean = False

                Dim tableRowHeaderStyle As CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                Dim tableColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                Dim dataCellStyle As CellStyle = StyleData(MyGridControl, "DataStyle")
                Dim currentLevel As Level
                ' ExtractWithMembers has to run before QueryWithMembers is read, both here and in
                ' the per-member lookups further down.
                If WithClause <> "" Then
                    ExtractWithMembers()
                    If QueryWithMembers.Count > 0 Then
                        isWithMemberPresent = QueryWithMembers.IsWithMemberPresent()
                        isWithMeasurePresent = QueryWithMembers.IsWithMeasurePresent()
                    End If
                End If
                ' currentLevel is a cache shared by every member of every position. It is looked
                ' up again only when a member's level name differs from the cached level's unique
                ' name.
                currentLevel = Nothing

                ' Cleared so the collection holds only the members with properties from this
                ' rendering, added in the order their header cells are written.
                CPTableMemberProperties.Clear()
                With MyGridControl
                    .Redraw = False

                    ' With no column axis, the grid is left unchanged apart from the redraw flag
                    ' and the cleared property list.
                    If Not (mvarColumnAxis Is Nothing) Then
                        ' A positive TableRowHeaderLength selects the truncating branch. Zero or a
                        ' negative value selects the branch below, which writes full captions.
                        If TableRowHeaderLength > 0 Then
                            Dim currentColumn As Integer
                            Dim currentRow As Integer
                            ' Header columns start right after the fixed columns, and each
                            ' position on the axis takes the next column.
                            currentColumn = mvarFixedColumnCount
                            Dim currentMeasure As Measure
                            Dim MTableMemberProperty As CPTableMemberProperty
                            Dim memberCaption As String = ""
                            For Each columnPosition As MSAnalysis.Position In mvarColumnAxis.Positions
                                ' Every position restarts at the same top row, so members of a
                                ' crossjoined tuple stack downward in that position's column.
                                currentRow = 0 + GridRowNumberCorrection
                                For Each columnMember As MSAnalysis.Member In columnPosition.Members
                                    memberCaption = columnMember.Caption
                                    ' Consecutive members usually share a level, so the cube
                                    ' lookup is skipped while the unique name matches. If the
                                    ' lookup returns Nothing, the next member looks it up again.
                                    If currentLevel Is Nothing Then
                                        currentLevel = mvarSelectedCube.LevelFromUniqueName(columnMember.LevelName)
                                    Else
                                        If Not currentLevel.UniqueName.Equals(columnMember.LevelName) Then
                                            currentLevel = mvarSelectedCube.LevelFromUniqueName(columnMember.LevelName)
                                        End If
                                    End If
                                    ' Members whose level is not found in the cube keep their bare
                                    ' caption and get no icon.
                                    If Not (currentLevel Is Nothing) Then
                                        ' The prefix from GetTokenSpace is part of the caption
                                        ' before the length check, so it counts toward
                                        ' TableRowHeaderLength.
                                        memberCaption = String.Concat(currentLevel.GetTokenSpace("· "), memberCaption)
                                        memberCaption = (memberCaption)
                                        If Not (MyImageList16Olap Is Nothing) Then

                                            ' On a measure level, the icon depends on whether the
                                            ' cube knows the measure and whether it has a member
                                            ' expression.
                                            If currentLevel.IsMeasureLevel = True Then
                                                currentMeasure = Nothing
                                                currentMeasure = currentLevel.MeasureFromUniqueName(columnMember.UniqueName)
                                                If Not (currentMeasure Is Nothing) Then
                                                    ' An empty MemberExpression marks a stored measure.
                                                    ' A measure with an expression, or one the level
                                                    ' cannot resolve (as at the Else below), gets the
                                                    ' calculated-measure icon.
                                                    If currentMeasure.MemberExpression = "" Then
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Measure))
                                                    Else
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.CalculatedMeasure))
                                                    End If
                                                Else
                                                    .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.CalculatedMeasure))
                                                End If
                                            Else
                                                ' The QueryWithMembers lookup only runs when the
                                                ' WITH clause produced members. Otherwise every
                                                ' non-measure member gets the plain member icon.
                                                If isWithMemberPresent Then
                                                    If QueryWithMembers.Item(columnMember.UniqueName) Is Nothing Then
                                                        'normal level.member
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Member))
                                                    Else
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.WithMember))
                                                    End If
                                                Else
                                                    .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Member))
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' For example, with TableRowHeaderLength 10 and a 15-character
                                    ' prefixed caption, the cell shows the first 10 characters
                                    ' plus "...", 13 characters in all. A caption of exactly 10
                                    ' characters is shown unchanged.
                                    If memberCaption.Length > TableRowHeaderLength Then
                                        .Item(currentRow, currentColumn) = String.Concat(memberCaption.Substring(0, System.Math.Min(TableRowHeaderLength, memberCaption.Length)), "...")
                                    Else
                                        .Item(currentRow, currentColumn) = (memberCaption)
                                    End If
                                    ' The header style is applied to every header cell, including
                                    ' member property rows, which makes them look the same as
                                    ' member cells.
                                    .SetCellStyle(currentRow, currentColumn, tableRowHeaderStyle)

                                    'store user data
                                    .SetUserData(currentRow, currentColumn, columnMember)
                                    ' Members on a measure level, and members whose level is not
                                    ' found, never add property rows.
                                    If currentLevel Is Nothing OrElse currentLevel.IsMeasureLevel Then
                                    Else
                                        If Not columnMember.MemberProperties Is Nothing AndAlso columnMember.MemberProperties.Count > 0 Then
                                            ' A property entry is built and extracted only for
                                            ' members that return at least one member property.
                                            MTableMemberProperty = New CPTableMemberProperty(columnMember, currentLevel)
                                            MTableMemberProperty.ExtractMemberProperty()
                                            CPTableMemberProperties.Add(MTableMemberProperty)
                                            'need to increase the row number
                                            For propertyIndex As Integer = 0 To columnMember.MemberProperties.Count - 1
                                                ' Property i of the member goes into row
                                                ' currentRow+i+1 of the same column, shown as its
                                                ' value followed by " (MP)".
                                                .Item(currentRow + propertyIndex + 1, currentColumn) = String.Concat(CStr(columnMember.MemberProperties.Item(propertyIndex).Value), " (MP)")
                                                .SetCellStyle(currentRow + propertyIndex + 1, currentColumn, tableRowHeaderStyle)
                                                .SetUserData(currentRow + propertyIndex + 1, currentColumn, columnMember.MemberProperties.Item(propertyIndex))
                                            Next
                                            ' Together with the increment below, this moves the
                                            ' row counter past the member and all its property
                                            ' rows. For example, with a row correction of 0, a
                                            ' member with 2 properties uses rows 0 to 2, and the
                                            ' next member in the tuple starts at row 3.
                                            currentRow += columnMember.MemberProperties.Count
                                        End If
                                    End If
                                    currentRow += 1
                                Next
                                ' Advances one column per position, whatever number of rows that
                                ' position used.
                                currentColumn += 1
                            Next
                        Else
                            ' This branch matches the truncating one except for the caption
                            ' handling: the bare caption is written first and then replaced by the
                            ' prefixed caption when the level is known, with no length limit.
                            Dim currentColumn As Integer
                            Dim currentRow As Integer
                            currentColumn = mvarFixedColumnCount
                            ' This inner handler records a failure in this branch without
                            ' rethrowing, so the outer handler never sees it.
                            Try
                                Dim currentMeasure As Measure
                                Dim MTableMemberProperty As CPTableMemberProperty
                                For Each columnPosition As MSAnalysis.Position In mvarColumnAxis.Positions
                                    currentRow = 0 + GridRowNumberCorrection
                                    For Each columnMember As MSAnalysis.Member In columnPosition.Members
                                        ' If the level lookup fails, this unprefixed caption is
                                        ' what stays in the cell.
                                        .Item(currentRow, currentColumn) = columnMember.Caption
                                        If currentLevel Is Nothing Then
                                            currentLevel = mvarSelectedCube.LevelFromUniqueName(columnMember.LevelName)
                                        Else
                                            If Not currentLevel.UniqueName.Equals(columnMember.LevelName) Then
                                                currentLevel = mvarSelectedCube.LevelFromUniqueName(columnMember.LevelName)
                                            End If
                                        End If
                                        If Not (currentLevel Is Nothing) Then
                                            ' Unlike the truncating branch, the prefixed caption
                                            ' is written straight to the cell, so it is never
                                            ' shortened.
                                            .Item(currentRow, currentColumn) = String.Concat(currentLevel.GetTokenSpace("· "), columnMember.Caption)
                                            If Not (MyImageList16Olap Is Nothing) Then
                                                If currentLevel.IsMeasureLevel = True Then
                                                    currentMeasure = Nothing
                                                    currentMeasure = currentLevel.MeasureFromUniqueName(columnMember.UniqueName)
                                                    If Not (currentMeasure Is Nothing) Then
                                                        If currentMeasure.MemberExpression = "" Then
                                                            .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Measure))
                                                        Else
                                                            .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.CalculatedMeasure))
                                                        End If
                                                    Else
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.CalculatedMeasure))
                                                    End If
                                                Else
                                                    If isWithMemberPresent Then
                                                        If QueryWithMembers.Item(columnMember.UniqueName) Is Nothing Then
                                                            'normal level.member
                                                            .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Member))
                                                        Else
                                                            .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.WithMember))
                                                        End If
                                                    Else
                                                        .SetCellImage(currentRow, currentColumn, MyImageList16Olap.Images(Settings.CellType.Member))
                                                    End If
                                                End If
                                            End If
                                        End If
                                        .SetCellStyle(currentRow, currentColumn, tableRowHeaderStyle)

                                        'store user data
                                        .SetUserData(currentRow, currentColumn, columnMember)
                                        ' Member properties are handled the same way as in the
                                        ' truncating branch: no rows for measure or unresolved
                                        ' levels, and one " (MP)" row per property.
                                        If currentLevel Is Nothing OrElse currentLevel.IsMeasureLevel Then
                                        Else
                                            If Not columnMember.MemberProperties Is Nothing AndAlso columnMember.MemberProperties.Count > 0 Then
                                                MTableMemberProperty = New CPTableMemberProperty(columnMember, currentLevel)
                                                MTableMemberProperty.ExtractMemberProperty()
                                                CPTableMemberProperties.Add(MTableMemberProperty)
                                                'need to increase the row number
                                                For propertyIndex As Integer = 0 To columnMember.MemberProperties.Count - 1
                                                    .Item(currentRow + propertyIndex + 1, currentColumn) = String.Concat(CStr(columnMember.MemberProperties.Item(propertyIndex).Value), " (MP)")
                                                    .SetCellStyle(currentRow + propertyIndex + 1, currentColumn, tableRowHeaderStyle)
                                                    .SetUserData(currentRow + propertyIndex + 1, currentColumn, columnMember.MemberProperties.Item(propertyIndex))
                                                Next
                                                ' Skips the property rows just written, so the next
                                                ' member of the tuple lands below them.
                                                currentRow += columnMember.MemberProperties.Count
                                            End If
                                        End If
                                        currentRow += 1
                                    Next
                                    currentColumn += 1
                                Next
                            Catch ex As System.Exception
                                ' Saving the error and raising the LastError change notification
                                ' is how failures reach callers, because the method itself returns
                                ' normally.
                                mvarLastError = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.Error, ex, "QueryResult")
                                OnPropertyChanged(QueryResult.PropertyEnum.LastError, mvarLastError)
                            End Try
                        End If
                    End If
                End With
            Catch ex As System.Exception
                ' Covers failures outside the non-truncating branch, including style creation,
                ' WITH member extraction and all of the truncating branch, and reports them in the
                ' same way as the inner handler.
                mvarLastError = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.Error, ex, "QueryResult")
                OnPropertyChanged(QueryResult.PropertyEnum.LastError, mvarLastError)
            End Try
        End Sub


    End Class
End Namespace
