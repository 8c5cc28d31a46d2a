' Rewrites the header cells of a C1FlexGrid that shows a query result, working in place on the
' text already in the grid. Column headers are the first mvarFixedRowCount rows and row headers
' are the first mvarFixedColumnCount columns. In each, a cell's user data decides whether it is
' touched: QueryTableParserMember objects when mvarDataArray is set, ADOMD Member objects
' otherwise, and the non-Fast methods hand off to their Fast counterparts when mvarDataArray is
' Nothing. Each Display method turns grid redrawing off while it writes, turns it back on at the
' end, and swallows per-cell exceptions so one bad cell does not stop the scan. A final helper
' rebuilds the list of user-defined time-dimension filter names.
Imports System
Imports GarroTix.Strings
Imports GarroTixAdomdConstants.PlaceHolders
Imports Microsoft.VisualBasic
Imports System.Environment
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports C1.Win.C1Chart
Imports GarroTixAdomdConstants.MDX
Imports GarroTix.Common
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


        ''' <summary>
        ''' Walks every cell of the column header rows and, where the cell's user data is an ADOMD
        ''' Member, replaces each occurrence of ReplacementStringColumn in the displayed text with
        ''' ReplacementC. It works on the text already in the cell, so the headers must have been
        ''' filled before this is called.
        ''' </summary>
        Public Sub DisplayFastColumnBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim r As Integer
            Dim c As Integer

            Dim val As String = ""
            Dim member As Member = Nothing
            Dim m As QueryMeasure
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
            ' Without a column axis the grid is left untouched, including its Redraw setting.
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False

                For r = 0 To mvarFixedRowCount - 1

                    For c = 0 To MyGridControl.Cols.Count - 1
                        MyCell = Nothing
                        m = Nothing

                        ' Only cells whose user data is exactly of type Member qualify: a GetType
                        ' comparison, unlike TypeOf, rejects subclasses, and the Nothing test runs
                        ' first so empty cells never reach GetType.
                        If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then


                            Try


                                val = CStr(.GetData(r, c))
                                val = Replace(val, ReplacementStringColumn, ReplacementC)
                                .Item(r, c) = val

                            Catch ex As Exception

                            End Try

                        End If

                    Next
                Next
                ' Rows are autosized only after all replacements are done, since a replacement can
                ' change the text length and so the height a header row needs.
                For r = 0 To mvarFixedRowCount - 1
                    .AutoSizeRow(r)
                Next
                .Redraw = True

            End With

        End Sub
        ''' <summary>
        ''' Overwrites each column header cell that holds a QueryTableParserMember with that
        ''' member's Caption, so any earlier rewriting of the cell text is discarded.
        ''' </summary>
        Public Sub DisplayColumnBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim r As Integer
            Dim c As Integer

            Dim val As String = ""
            Dim member As QueryTableParserMember = Nothing
            If mvarColumnAxis Is Nothing Then Exit Sub

            ' When mvarDataArray is Nothing the work goes to the Fast variant, which looks for
            ' ADOMD Member user data instead of QueryTableParserMember.
            If mvarDataArray Is Nothing Then
                DisplayFastColumnBlanksReset(MyGridControl, MyIncludeData)
                Exit Sub
            End If
            val = ""
            With MyGridControl
                .Redraw = False

                ' Select Case True with Case True always runs its single branch; it only groups
                ' the scan under one Try.
                Select Case True

                Case True

                    ' An exception that escapes the per-cell Try ends the whole scan early, but
                    ' Redraw is still restored afterwards.
                    Try

                        For r = 0 To mvarFixedRowCount - 1

                            For c = 0 To MyGridControl.Cols.Count - 1
                                If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(QueryTableParserMember)) Then
                                    Try
                                        ' DirectCast cannot fail here because the type was just
                                        ' checked on the line above.
                                        member = DirectCast(.GetUserData(r, c), QueryTableParserMember)
                                        val = member.Caption

                                        .Item(r, c) = val

                                    Catch ex As Exception

                                    End Try

                                ElseIf (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then
                                    ' Meeting a Heirarchy cell jumps to ContinueC, which sits
                                    ' after the inner loop, so the rest of that header row keeps
                                    ' its current text and the scan moves on to the next row.
                                    GoTo ContinueC

                                End If
                            Next

ContinueC:
                        Next
                    Catch ex As Exception

                    End Try

                End Select
                .Redraw = True

            End With

        End Sub
        ''' <summary>
        ''' Rebuilds each column header cell from its ADOMD Member as one "· " per level of depth
        ''' followed by the caption, so deeper members appear indented.
        ''' </summary>
        Public Sub DisplayFastColumnBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim r As Integer
            Dim c As Integer

            Dim val As String = ""
            Dim member As Member = Nothing
            Dim m As QueryMeasure
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False

                For r = 0 To mvarFixedRowCount - 1

                    For c = 0 To MyGridControl.Cols.Count - 1
                        MyCell = Nothing
                        m = Nothing

                        If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then


                            Try
                                member = DirectCast(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Member)

                                val = ""
                                ' For example, LevelDepth 2 gives "· · " plus the caption, and
                                ' depth 0 gives the bare caption because the loop runs zero times.
                                For i = 1 To member.LevelDepth
                                    val = val & "· "
                                Next
                                .Item(r, c) = val & member.Caption

                            Catch ex As Exception

                            End Try

                        End If

                    Next
                Next
                .Redraw = True

            End With

        End Sub
        ''' <summary>
        ''' Row header counterpart of DisplayColumnBlanksReset: scans the first mvarFixedColumnCount
        ''' columns down every row and writes each QueryTableParserMember caption back into its
        ''' cell. Unlike the column version, a Heirarchy cell does not cut the scan of its line
        ''' short.
        ''' </summary>
        Public Sub DisplayRowBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim r As Integer
            Dim c As Integer
            Dim val As String = ""
            Dim member As QueryTableParserMember = Nothing


            If mvarColumnAxis Is Nothing Then Exit Sub

            ' Same hand-off as the column version: without mvarDataArray the Fast variant handles
            ' ADOMD Member cells.
            If mvarDataArray Is Nothing Then
                DisplayFastRowBlanksReset(MyGridControl, MyIncludeData)
                Exit Sub
            End If
            val = ""
            With MyGridControl
                .Redraw = False

                Select Case True

                Case True

                    Try

                        For c = 0 To mvarFixedColumnCount - 1


                            For r = 0 To MyGridControl.Rows.Count - 1
                                If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(QueryTableParserMember)) Then


                                    Try
                                        member = DirectCast(.GetUserData(r, c), QueryTableParserMember)
                                        val = member.Caption
                                        .Item(r, c) = val

                                    Catch ex As Exception
                                    End Try

                                End If
                            Next
                        Next
                    Catch ex As Exception
                    End Try

                End Select
                .Redraw = True

            End With


        End Sub
        ''' <summary>
        ''' Applies the same depth-indented caption as DisplayFastColumnBlanksReset to the row
        ''' header columns, scanning column by column down all rows.
        ''' </summary>
        Public Sub DisplayFastRowBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)


            Dim c As Integer

            Dim r As Integer

            Dim val As String = ""
            Dim member As Member = Nothing
            Dim m As QueryMeasure
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False
                For c = 0 To mvarFixedColumnCount - 1

                    For r = 0 To MyGridControl.Rows.Count - 1
                        MyCell = Nothing
                        m = Nothing

                        If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then

                            Try
                                member = DirectCast(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Member)

                                val = ""
                                For i = 1 To member.LevelDepth
                                    val = val & "· "
                                Next
                                .Item(r, c) = val & member.Caption

                            Catch ex As Exception

                            End Try

                        End If

                    Next
                Next
                .Redraw = True

            End With


        End Sub


        ''' <summary>
        ''' Passes the current text of every row header cell holding a QueryTableParserMember
        ''' through ReplacePlaceHolders and writes the result back; column header rows are not
        ''' scanned.
        ''' </summary>
        Public Sub DisplayRowPlaceHolders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim r As Integer
            Dim c As Integer
            Dim val As String = ""
            Dim member As QueryTableParserMember = Nothing

            If mvarColumnAxis Is Nothing Then Exit Sub

            If mvarDataArray Is Nothing Then
                DisplayFastRowPlaceHolders(MyGridControl, MyIncludeData)
                Exit Sub
            End If
            val = ""
            With MyGridControl
                .Redraw = False


                ' One Try around both loops means a failure outside the per-cell handler stops the
                ' remaining columns but still reaches the Redraw restore.
                Try


                    For c = 0 To mvarFixedColumnCount - 1


                        For r = 0 To MyGridControl.Rows.Count - 1
                            If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(QueryTableParserMember)) Then
                                Try

                                    val = CStr(.GetData(r, c))
                                    val = Me.ReplacePlaceHolders(val)
                                    .Item(r, c) = val

                                Catch ex As Exception

                                End Try

                            End If

                        Next
                    Next
                Catch ex As Exception

                End Try
                .Redraw = True

            End With

        End Sub
        ''' <summary>
        ''' Performs the same placeholder substitution for ADOMD Member cells, but only in row
        ''' header columns whose hierarchy is a time hierarchy. When header rows exist, the
        ''' hierarchy comes from the user data in the column's last header row; when there are none,
        ''' it comes from CPRowQueryHierarchies(c).
        ''' </summary>
        Public Sub DisplayFastRowPlaceHolders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)


            Dim c As Integer

            Dim r As Integer

            Dim val As String = ""
            Dim member As Member = Nothing
            Dim m As QueryMeasure
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False
                For c = 0 To mvarFixedColumnCount - 1
                    ' With no header rows there is no cell above the data to hold a Heirarchy, so
                    ' row 0 is inspected instead and every branch leaves this block. Falling
                    ' through would read row FixedRowCount - 1, that is row -1.
                    If Me.FixedRowCount = 0 Then
                        ' If row 0 does not hold a Member, Exit For ends the whole column loop, so
                        ' no later column is processed either.
                        If (Not .GetUserData(0, c) Is Nothing AndAlso .GetUserData(0, c).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                            If Not CPRowQueryHierarchies(c).Heirarchy.IsTimeHierarchy Then
                                Continue For
                            Else
                                ' Jumps straight into the replacement loop below, bypassing the
                                ' Heirarchy test that needs a header row.
                                GoTo NoErrorF
                            End If

                        Else
                            Exit For
                        End If


                    End If


                    ' A column whose last header cell holds no Heirarchy falls through this If
                    ' without any change.
                    If (Not .GetUserData(Me.FixedRowCount - 1, c) Is Nothing AndAlso .GetUserData(Me.FixedRowCount - 1, c).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then

                        If DirectCast(.GetUserData(Me.FixedRowCount - 1, c), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).IsTimeHierarchy Then
NoErrorF:
                            ' Every row of the column is scanned, header rows included, but only
                            ' cells with Member user data are rewritten.
                            For r = 0 To MyGridControl.Rows.Count - 1
                                MyCell = Nothing
                                m = Nothing


                                If (Not .GetUserData(r, c) Is Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                                    Try
                                        val = CStr(.GetData(r, c))
                                        val = Me.ReplacePlaceHolders(val)
                                        .Item(r, c) = val

                                    Catch ex As Exception

                                    End Try

                                End If

                            Next
                        Else
                            Continue For

                        End If

                    End If

                Next
                .Redraw = True

            End With


        End Sub
        ''' <summary>
        ''' Rebuilds FilterMembersColection from scratch with the unique names of the user-defined
        ''' filters whose dimension is a time dimension, so repeated calls do not carry names over
        ''' from earlier runs.
        ''' </summary>
        Private Function FilterTimeMember() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            Dim xmember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing

            FilterMembersColection = New CPStrings
            Dim f As QueryTableFilter
            For Each f In QueryTableFilters
                With f
                    ' A filter needs both conditions: it must be user-defined, and its dimension
                    ' must be a time dimension.
                    If .IsUserDefined Then
                        If .Dimension.IsTimeDimension Then
                            FilterMembersColection.Add(f.UniqueName)
                        End If
                    End If
                End With
            Next
            Return xmember
        End Function

    End Class
End Namespace
