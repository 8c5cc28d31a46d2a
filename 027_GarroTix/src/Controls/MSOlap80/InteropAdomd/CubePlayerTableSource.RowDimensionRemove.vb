' Handles a context-menu click that removes the dimension, hierarchy or member property shown in
' the clicked cell of the cube player grid. It finds the item from the user data stored at
' mvarMouseRow and mvarMouseCol. In designer mode it only forwards a HierarchyRemove command to
' DesignerCommandClick. Otherwise it records a RemoveMember QueryHistory, picks a query table, and
' builds MDX: a single-axis SELECT when the menu item's tag list is empty, or GetRowDimensionMdx
' with that list. Member properties go to RemoveMemberProperties_26 instead. When sum/average mode
' is on and table operations exist, AdditionalRowsAndColumnsCalculation extends the command before
' LetsExecute runs it.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.MDXStrings
Imports C1.Win.C1FlexGrid
Imports GarroTix.CP3.Expressions
Imports GarroTix.Orion.Core
Imports GarroTix.Controls.MSOlap80.InteropAdomd.MergeCubes
Imports GarroTix.Windows
Imports GarroTix.Controls.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Private


Imports GarroTix.Collections
Imports GarroTix.Common
Imports GarroTix.Common.Convertor

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource



#Region "Add\Remove Measures_Dimensions"


        ''' <summary>
        ''' The menu item's Tag must be a CPStrings list. Its first entry, if there is one, becomes
        ''' MeasureUniqueName, and the whole list later picks how the MDX is built. Any other sender
        ''' or tag ends the handler silently.
        ''' </summary>
        Protected Sub OnMenuRowDimensionRemoveSP(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim simpleCommand As String = ""
            Dim CommandToExecute As String = ""
            If sender Is Nothing Then Exit Sub
            ' GetType compared with IsNot checks the exact type, so a subclass of
            ' ToolStripMenuItem is rejected as well.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
            Dim CpMenuItem As ToolStripMenuItem = sender
            If CpMenuItem Is Nothing Then Exit Sub
            If CpMenuItem.Tag Is Nothing Then Exit Sub
            If CpMenuItem.Tag.GetType IsNot GetType(GarroTix.Strings.CPStrings) Then Exit Sub
            Dim MeasureCaption As GarroTix.Strings.CPStrings = CpMenuItem.Tag
            If MeasureCaption Is Nothing Then Exit Sub

            Dim MeasureUniqueName As String = ""
            Try
                ' An empty list leaves the name empty, and any exception from Item is swallowed,
                ' which also leaves the name empty.
                If MeasureCaption.Count = 0 Then MeasureUniqueName = "" Else MeasureUniqueName = MeasureCaption.Item(0)
            Catch ex As Exception
            End Try



            '-----What is the selected HIERARCHY, DIMENSION or MEMBER Property appears on the ROW
            CheckForDesigner()
            ' The designer path only sends a remove command and always exits at the end of this
            ' block, so no MDX is built or run here.
            If Me.IsItDesigner = True Then
                Try
                    Dim rowDimension As String = ""
                    Dim rowDimensionUN As String = ""
                    With Me.GridQueryResults
                        ' Without user data under the clicked cell nothing can be identified, so
                        ' the designer path ends without sending a command.
                        If .GetUserData(Me.mvarMouseRow, Me.mvarMouseCol) Is Nothing Then
                            Exit Sub
                        End If
                        Dim bool1 As Boolean = True
                        ' Comparing True with each exact type test picks the Dimension, Heirarchy
                        ' or MemberProperty branch; any other type leaves both names empty.
                        If bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                            rowDimensionUN = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
                            rowDimension = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).Name
                        ElseIf bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(Heirarchy)) Then
                            rowDimensionUN = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).UniqueName
                            ' For example, a hierarchy named Fiscal in dimension Time, whose
                            ' unique name differs from the dimension's, gets the display name
                            ' Time.Fiscal; when the two unique names are equal, only Time is used.
                            If CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.UniqueName <> CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).UniqueName Then
                                rowDimension = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.Name & "." & CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Name
                            Else
                                rowDimension = (CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.Name)
                            End If
                        ElseIf bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)) Then
                            ' The "(MP)||" prefix marks a member property, which switches the axis
                            ' label below from Row to MP.
                            rowDimensionUN = "(MP)||" & CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                            rowDimension = "(MP)||" & CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name
                        End If
                    End With

                    ' The flag is cleared before dispatch, so it does not stay set after this
                    ' click.
                    Me.IsItDesigner = False
                    Dim benJerry As String = ""
                    Dim ColumnAxis As Boolean = False
                    Dim ValueAxis As Boolean = False
                    If benJerry = "" Then benJerry = rowDimensionUN
                    Dim AxisLabel = "Row"
                    If benJerry.StartsWith("(MP)||") Then
                        AxisLabel = "MP"
                    End If
                    If ValueAxis Then
                        Me.DesignerCommandClick(sender, Nothing, "MeasuresRemove", False, MeasureUniqueName, Nothing, "30", "Row", Nothing, Nothing)
                    Else
                        ' Passes the unique name (prefixed for member properties) and the axis
                        ' label. An exception here is reported through Utility.E, and the handler
                        ' still exits.
                        Me.DesignerCommandClick(sender, Nothing, "HierarchyRemove", False, benJerry, Nothing, "30", AxisLabel, Nothing, Nothing)
                    End If
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If


            If mvarQueryInternalBase IsNot Nothing Then
                mvarQueryInternalBase = Nothing
            End If
            ' Any earlier history object is replaced by a RemoveMember entry under the parent of
            ' mvarQueryHistories; its names are filled in once the clicked item is known.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(Me.mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.RemoveMember)
            Dim MDXString As String = ""
            Dim queryTable As QueryTableResult
            ' When table operations exist and a base MDX was stored, a new QueryTableResult is
            ' built from that stored text, so removal starts from the query without the added rows
            ' and columns. Otherwise the current result object itself is used.
            If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                MDXString = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                queryTable = New QueryTableResult(Me.QueryTableResult.SelectedCube, MDXString, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)

                queryTable.DisplayMode = Me.QueryTableResult.DisplayMode
                queryTable.TableOperationsList = Me.QueryTableResult.TableOperationsList
                Try
                    For Each qMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out
                        ' of the rebuilt query, and an exception during the copy is swallowed.
                        If qMeasure.MeasureCaption.Contains(Me.SUMA_STRING) OrElse qMeasure.MeasureCaption.Contains(Me.AVG_STRING) Then

                        Else
                            queryTable.QueryMeasures.Add(qMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                queryTable = Me.QueryTableResult
            End If
            Dim MemberPropertyCheckUnique As Boolean = False
            ' Exceptions while identifying the clicked item are swallowed, and control falls
            ' through to building MDX with whatever names were set.
            Try
                Dim rowDimension As String = ""
                Dim rowDimensionUN As String = ""
                With Me.GridQueryResults
                    ' Without user data both names stay empty, and the code jumps straight to
                    ' building MDX from the tag list.
                    If .GetUserData(Me.mvarMouseRow, Me.mvarMouseCol) Is Nothing Then
                        GoTo ContinueAfterSelection
                    End If
                    Dim bool1 As Boolean = True
                    If bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                        rowDimensionUN = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
                        rowDimension = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).Name
                    ElseIf bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(Heirarchy)) Then
                        rowDimensionUN = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).UniqueName
                        If CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.UniqueName <> CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).UniqueName Then
                            rowDimension = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.Name & "." & CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Name
                        Else
                            rowDimension = (CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Heirarchy).Dimension.Name)
                        End If

                    ElseIf bool1 = (.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)) Then
                        rowDimensionUN = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                        rowDimension = CType(.GetUserData(Me.mvarMouseRow, Me.mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty).Name
                        MemberPropertyCheckUnique = True
                    End If
                End With


                ' CommandToExecute keeps the unique name so the matching hierarchy can later be
                ' dropped from the row list of the rebuilt query.
                CommandToExecute = rowDimensionUN
                ' A member property, or any cell type not matched above, goes to
                ' RemoveMemberProperties_26, and the handler stops without running a query.
                If rowDimension <> "" AndAlso rowDimensionUN <> "" AndAlso MemberPropertyCheckUnique = False Then


                    Me.mvarQueryInternalBase.ShortName = rowDimension
                    Me.mvarQueryInternalBase.ItemUniqueName = rowDimensionUN


                    ' For example, a row display name of Time.Fiscal gives the friendly name
                    ' "Remove Dimension ( Time.Fiscal )".
                    Me.mvarQueryInternalBase.FriendlyName = "Remove Dimension ( " & Me.mvarQueryInternalBase.ShortName & " )"
                Else
                    Me.RemoveMemberProperties_26(Nothing, rowDimension, rowDimensionUN, "1")
                    Exit Sub
                End If


            Catch ex As Exception
            End Try
ContinueAfterSelection:
            ' The tag count picks the route. With zero tags and at least one axis object,
            ' pipe-separated tokens are joined, for example "SELECT|{axis}|ON AXIS(0)|FROM|cube|"
            ' when there is no WITH or WHERE clause, and then optimized. With no axis objects the
            ' command stays empty.
            Dim mir As Integer = MeasureCaption.Count
            If mir = 0 Then
                If queryTable.QueryAxisObjects.Count > 0 Then
                    If queryTable.WithClause <> "" Then
                        simpleCommand &= "WITH|" & queryTable.WithClause & "|"
                    End If

                    simpleCommand &= "SELECT|"
                    simpleCommand &= queryTable.QueryAxisObjects.Item(0).AxisClause & "|"
                    simpleCommand &= "ON AXIS(0)|"
                    simpleCommand &= "FROM|"

                    simpleCommand &= queryTable.CubeName & "|"
                    If queryTable.WhereClause <> "" Then
                        simpleCommand &= "WHERE|" & queryTable.WhereClause
                    End If
                    simpleCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(simpleCommand)

                End If
            ElseIf mir > 0 Then
                ' With one or more tags, the whole CPStrings list goes to GetRowDimensionMdx, and
                ' its result is optimized in the same way.
                simpleCommand = queryTable.GetRowDimensionMdx(MeasureCaption)
                simpleCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(simpleCommand)
            End If
            ' An empty command runs nothing, and the handler simply ends.
            If simpleCommand <> "" Then
                If queryTable.CellPropertiesClause <> "" Then
                    ' The cell properties are appended after optimization, so OptimizeMdxCommand
                    ' never sees them.
                    simpleCommand &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & queryTable.CellPropertiesClause
                End If

                ' The freshly built command is saved as the new base MDX before any
                ' table-operation rows or columns are added to it.
                If TestingMod_SumAndAverage = True Then
                    If queryTable.TableOperationsList.Count > 0 Then
                        Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", simpleCommand)


                        ' Reading back the stored value builds queryTableX from the same text as
                        ' simpleCommand, again without the sum and average measures.
                        Dim resultX As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                        Dim queryTableX As New QueryTableResult(queryTable.SelectedCube, resultX, queryTable.CPRowQueryHierarchies, queryTable.CPColumnQueryHierarchies, False)
                        queryTableX.TableOperationsList = queryTable.TableOperationsList

                        Try
                            For Each qMeasure As QueryMeasure In queryTable.QueryMeasures
                                If qMeasure.MeasureCaption.Contains(Me.SUMA_STRING) OrElse qMeasure.MeasureCaption.Contains(Me.AVG_STRING) Then

                                Else
                                    queryTableX.QueryMeasures.Add(qMeasure)
                                End If
                            Next
                        Catch ex As Exception
                        End Try

                        ' Only a non-member-property removal with a non-empty tag list drops the
                        ' hierarchy whose unique name matches. Exit For right after Remove stops
                        ' the loop from going on over the changed collection.
                        If CommandToExecute <> "" AndAlso MemberPropertyCheckUnique = False Then
                            Dim initialCountHierarchies As Integer = MeasureCaption.Count
                            If initialCountHierarchies = 0 Then
                            ElseIf initialCountHierarchies > 0 Then
                                For Each qrowHierarchy As Heirarchy In queryTableX.CPRowQueryHierarchies
                                    If qrowHierarchy.UniqueName.Equals(CommandToExecute) Then
                                        queryTableX.CPRowQueryHierarchies.Remove(qrowHierarchy)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        ' TableOperationsBaseMDX keeps the command without table operations.
                        ' AdditionalRowsAndColumnsCalculation then returns that command with the
                        ' operation rows and columns added, based on queryTableX.
                        Me.TableOperationsBaseMDX = simpleCommand

                        simpleCommand = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, queryTableX, simpleCommand)
                        'We must use the simpleCommand without table operations for every other COMPLICATED FUCKING table operation
                    End If
                End If

                ' LetsExecute receives the final command, extended or not, including any cell
                ' properties clause.
                LetsExecute(simpleCommand)

            End If


        End Sub

#End Region


    End Class
End Namespace
