' Clears the query designer's data areas (columns, rows, measures, filters and member properties)
' along with the functions attached to them, reports whether a clear would remove anything, and
' builds an MDX query string from the current layout. ClearDataArea and IsClearDataEnabled take
' the same PropertyEnum value, so the same area can be checked and then cleared. GetNonEmptyMDX
' reads parser objects from each data source and puts measures on columns or rows. It then runs
' one ParserDesigner per axis and one for the slicer, joins the WITH, SELECT, FROM and WHERE
' pieces with "|", and passes the result to OptimizeMdxCommand.
#Region " Imports "

Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Orion.Core
Imports Microsoft.AnalysisServices.AdomdClient

#End Region

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDesignerSource
        Inherits FormQueryResultsSource

#Region " Public Operations "

#Region " Clear DataArea "

        ''' <summary>
        ''' Clears one data area, or all of them when called with no argument, since the default is
        ''' OlapClearAll. For the column and row areas, the functions on each hierarchy are removed
        ''' before the area's items, as the inline comments require. Measures, filters and member
        ''' properties are cleared with a single call each. Any enum value without a case returns
        ''' without changing anything.
        ''' </summary>
        Public Overridable Sub ClearDataArea(Optional ByVal MyClearType As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource.PropertyEnum = QueryDesignerDimensionSource.PropertyEnum.OlapClearAll)

            Select Case MyClearType

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearAll

                    ' The function selectors are cleared only when they hold a ParserFunctions
                    ' object; the selector fields are cleared again unconditionally further down.
                    If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                        QueryColumnFunctionSelector.ClearAllItems()
                    End If
                    If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                        QueryRowFunctionSelector.ClearAllItems()
                    End If

                    ' Any exception while removing hierarchy functions is caught and ignored here,
                    ' so the area items below are still cleared even if function removal fails
                    ' partway through.
                    Try 'Clear all functions on the dimensions data area before clearing items !!!

                        If ColumnDataSource.IsDimensionFunctionDefined Then
                            For Each H As CPHeirarchy In ColumnDataSource.CPHeirarchies
                                If H.CPInnerFunctions.Count > 0 Then
                                    Dim I As Integer = 0
                                    ' Removal runs from the last index down to zero so that each
                                    ' removal leaves the lower indexes unchanged. With a Count of
                                    ' 3 it removes items 2, 1 and 0 in that order, and the
                                    ' collection ends empty.
                                    For I = H.CPInnerFunctions.Count - 1 To 0 Step -1
                                        H.CPInnerFunctions.Remove(H.CPInnerFunctions.Item(I))
                                    Next I
                                End If
                            Next H
                        End If
                        If RowDataSource.IsDimensionFunctionDefined Then
                            For Each H As CPHeirarchy In RowDataSource.CPHeirarchies
                                If H.CPInnerFunctions.Count > 0 Then
                                    Dim I As Integer = 0
                                    For I = H.CPInnerFunctions.Count - 1 To 0 Step -1
                                        H.CPInnerFunctions.Remove(H.CPInnerFunctions.Item(I))
                                    Next I
                                End If
                            Next H
                        End If
                    Catch ex As Exception
                        Dim Mymessage As String = ""

                    End Try


                    ' The full clear calls ClearAllItems with no argument, while the single-area
                    ' cases below pass True.
                    Me.ColumnDataSource.ClearAllItems()
                    Me.MeasureDataSource.ClearAllItems()
                    Me.FilterDataSource.ClearAllItems()
                    Me.RowDataSource.ClearAllItems()

                    Me.MemberPropertyDataSource.ClearAllItems()

                    Me.mvarQueryRowFunctionSelector.ClearAllItems()
                    Me.mvarQueryColumnFunctionSelector.ClearAllItems()

                    ' The notification is raised once, after every area and selector has been
                    ' emptied, and it passes RowDataSource as the source. Only the clear-all case
                    ' raises it in this method.
                    OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.OlapClearAll, Nothing)

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearColumns

                    ' Unlike the clear-all case, the item clear is inside this Try as well. An
                    ' exception during function removal therefore skips the column clear entirely.
                    Try 'Clear all functions on the dimensions data area before clearing items !!!

                        If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                            QueryColumnFunctionSelector.ClearAllItems()
                        End If

                        If ColumnDataSource.IsDimensionFunctionDefined Then
                            For Each H As CPHeirarchy In ColumnDataSource.CPHeirarchies
                                If H.CPInnerFunctions.Count > 0 Then
                                    Dim I As Integer = 0
                                    For I = H.CPInnerFunctions.Count - 1 To 0 Step -1
                                        H.CPInnerFunctions.Remove(H.CPInnerFunctions.Item(I))
                                    Next I
                                End If
                            Next H
                        End If
                        Me.mvarQueryColumnFunctionSelector.ClearAllItems()
                        ' The column function selector is emptied before the column items, so no
                        ' function is left pointing at a cleared hierarchy.
                        Me.ColumnDataSource.ClearAllItems(True)
                    Catch ex As Exception
                    End Try

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearMeasures

                    ' Measures carry no hierarchy functions, so a single call is enough; no
                    ' notification is raised.
                    Me.MeasureDataSource.ClearAllItems(True)

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearFilters

                    Me.FilterDataSource.ClearAllItems(True)

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearRows

                    ' Same sequence as the column case, applied to the row hierarchies, the row
                    ' function selector and RowDataSource.
                    Try 'Clear all functions on the dimensions data area before clearing items !!!

                        If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                            QueryRowFunctionSelector.ClearAllItems()
                        End If

                        If RowDataSource.IsDimensionFunctionDefined Then
                            For Each H As CPHeirarchy In RowDataSource.CPHeirarchies
                                If H.CPInnerFunctions.Count > 0 Then
                                    Dim I As Integer = 0
                                    For I = H.CPInnerFunctions.Count - 1 To 0 Step -1
                                        H.CPInnerFunctions.Remove(H.CPInnerFunctions.Item(I))
                                    Next I
                                End If
                            Next H
                        End If
                        Me.mvarQueryRowFunctionSelector.ClearAllItems()
                        Me.RowDataSource.ClearAllItems(True)

                        ' Only the row clear refreshes dimension/measure compatibility, and only
                        ' when the designer has that option turned on.
                        If mvarQueryDesigner.UseDimensionMeasureCompatibility Then
                            m_SetDimensionMeasureCompatibility()
                        End If
                    Catch ex As Exception
                        Dim Mymessage As String = ""
                    End Try

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearMemberProperties
                    Me.MemberPropertyDataSource.ClearAllItems(True)

                Case Else

                    ' Unknown clear types are ignored rather than treated as OlapClearAll.
                    Return

            End Select

        End Sub

#End Region

#Region " Is Enabled "

        ''' <summary>
        ''' Returns True only when the requested area exists, is not disposed and holds at least one
        ''' data item. For OlapClearAll, all five data sources must exist and be alive, and then any
        ''' one of them having items is enough. For example, if only the filter area has two items,
        ''' ClearAll and ClearFilters give True and ClearRows gives False.
        ''' </summary>
        Public Overridable Function IsClearDataEnabled(Optional ByVal MyClearType As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource.PropertyEnum = QueryDesignerDimensionSource.PropertyEnum.OlapClearAll) As Boolean

            Select Case MyClearType

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearAll

                    ' A single missing or disposed source disables the full clear, even when the
                    ' other sources still hold items.
                    If Me.ColumnDataSource Is Nothing Then Return False
                    If Me.ColumnDataSource.IsDisposed Then Return False

                    If Me.MeasureDataSource Is Nothing Then Return False
                    If Me.MeasureDataSource.IsDisposed Then Return False

                    If Me.FilterDataSource Is Nothing Then Return False
                    If Me.FilterDataSource.IsDisposed Then Return False

                    If Me.RowDataSource Is Nothing Then Return False
                    If Me.RowDataSource.IsDisposed Then Return False

                    If Me.MemberPropertyDataSource Is Nothing Then Return False
                    If Me.MemberPropertyDataSource.IsDisposed Then Return False

                    ' The checks run in a fixed order, and the first non-empty source returns
                    ' True. If none has items, control falls out of the Select to the final Return
                    ' False.
                    If Me.ColumnDataSource.DataItems.Count > 0 Then Return True
                    If Me.MeasureDataSource.DataItems.Count > 0 Then Return True
                    If Me.FilterDataSource.DataItems.Count > 0 Then Return True
                    If Me.RowDataSource.DataItems.Count > 0 Then Return True
                    If Me.MemberPropertyDataSource.DataItems.Count > 0 Then Return True

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearColumns

                    If Me.ColumnDataSource Is Nothing Then Return False
                    If Me.ColumnDataSource.IsDisposed Then Return False
                    If Me.ColumnDataSource.DataItems.Count > 0 Then Return True

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearMeasures

                    If Me.MeasureDataSource Is Nothing Then Return False
                    If Me.MeasureDataSource.IsDisposed Then Return False
                    If Me.MeasureDataSource.DataItems.Count > 0 Then Return True

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearFilters

                    If Me.FilterDataSource Is Nothing Then Return False
                    If Me.FilterDataSource.IsDisposed Then Return False
                    If Me.FilterDataSource.DataItems.Count > 0 Then Return True

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearRows

                    If Me.RowDataSource Is Nothing Then Return False
                    If Me.RowDataSource.IsDisposed Then Return False
                    If Me.RowDataSource.DataItems.Count > 0 Then Return True

                Case QueryDesignerDimensionSource.PropertyEnum.OlapClearMemberProperties

                    If Me.MemberPropertyDataSource Is Nothing Then Return False
                    If Me.MemberPropertyDataSource.IsDisposed Then Return False
                    If Me.MemberPropertyDataSource.DataItems.Count > 0 Then Return True

                ' Unknown clear types are reported as not enabled, matching ClearDataArea, which
                ' does nothing for them.
                Case Else
                    Return False

            End Select
            ' Reached when the chosen area exists but is empty, which means there is nothing to
            ' clear.
            Return False

        End Function

#End Region

#End Region

#Region " Helper Operations "

#Region " GetNonEmptyMDX "

        ''' <summary>
        ''' Builds the query text only when the column axis has at least one object after measures
        ''' have been placed. Otherwise it returns an empty string, even if rows or filters are set.
        ''' Column WITH pieces come first and row pieces are appended. Slicer filters add their own
        ''' WITH expressions and the WHERE clause, and everything is joined with "|" before
        ''' optimisation.
        ''' </summary>
        Protected Friend Overridable Function GetNonEmptyMDX() As String

            Dim tmpMdx As String = ""
            Dim WithClause As String = ""
            Dim WithMemberClause As String = ""
            Dim WithSetClause As String = ""
            Dim wherestring As String = ""
            Dim FilterWithClause As String = ""


            ' Parser objects are taken from each data source; any of them may be Nothing, and the
            ' code below creates or skips collections accordingly.
            Dim ColumnColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects = Me.ColumnDataSource.GetParserObjects
            Dim RowColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects = Me.RowDataSource.GetParserObjects
            Dim SlicerColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects = Me.FilterDataSource.GetParserObjects
            Dim MeasureColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects = Me.MeasureDataSource.GetParserObjects


            ' Row and column function selections are applied only to their own axis's designer.
            Dim rowfs As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryRowFunctionSelector.ParserFunctions
            Dim ColFs As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryColumnFunctionSelector.ParserFunctions

            ' 28 June 2015. Measures on columns / Default placement of measures if placed on neither columns nor rows.
            If Not MeasureColl Is Nothing AndAlso MeasureColl.Count > 0 Then
                ' Every measure object goes to columns when IsMeasureInColumn is set and otherwise
                ' to rows. For example, with two measures and IsMeasureInColumn False, both are
                ' appended to RowColl, which is created first if it is Nothing.
                For Each PO As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In MeasureColl
                    If Me.IsMeasureInColumn Then

                        If ColumnColl Is Nothing Then
                            ' A new collection is created only when the column source returned
                            ' none, so that measures alone can form the column axis.
                            ColumnColl = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
                        End If
                        ColumnColl.Add(PO)

                    Else
                        ' Default to ROW. IsMeasureInRow deprecated to avoid default confusion
                        If RowColl Is Nothing Then
                            RowColl = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
                        End If
                        RowColl.Add(PO)

                    End If
                Next
            End If

            ' ******************************************* Columns 

            Dim rh As String = "" '  RowHierarchiesString
            ' The same row and column hierarchy strings are passed to both axis designers.
            Dim ch As String = "" ' ColHierarchiesString

            rh = Me.RowHierarchiesString
            ch = Me.ColHierarchiesString

            If Not ColumnColl Is Nothing AndAlso ColumnColl.Count > 0 Then

                Dim fm As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers
                Dim fn As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties = Nothing
                Dim mp As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties = Nothing
                ' Fills fn and mp from the member property data source; mp is used on columns and
                ' fn on rows. Both are then scanned for properties marked IncludeInMeasure.
                Me.mvarMemberPropertyDataSource.GetParserMemberProperties(fn, mp)


                ' The column designer receives the show-all-members and short-names settings, and
                ' IsDiscardEmptyColumn decides whether empty column cells are dropped.
                Dim q As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(ColumnColl, rh, ch, Me.IsAllMembers, Me.IsShortNames, False)
                q.IsNullableAxis = Me.IsDiscardEmptyColumn

                q.EnableDistinctMembers = Me.IsDistinctMembers

                If Not mp Is Nothing Then
                    q.ParserMemberProperties = mp
                End If

                If Not ColFs Is Nothing Then
                    q.ParserFunctions = ColFs
                End If
                ' ******************************************** Measures & Measure Member Properties *******************************************************

                ' 14 April 2015. By default or when [Measures] Is in Columns, include Measure member properties
                ' in both, if Columns and Measures Is User has selected Column, Once include them in Columns.
                If IsMeasureInColumn Then
                    ' ******************************************* At this point member properties and meassures are added to DISTINCT 
                    If mp.Count > 0 Then
                        ' Member properties flagged IncludeInMeasure are turned into parser
                        ' objects and added to the column axis. Those that fail IsValidObject are
                        ' left out.
                        For Each mpi As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty In mp
                            ' Include Member Property in Columns IF user has selected to do so.
                            If mpi.IncludeInMeasure Then
                                Dim po As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(mpi)
                                If po.IsValidObject Then
                                    ColumnColl.Add(po)
                                End If
                            End If
                        Next
                    End If
                    ' ******************************************* At this point is a proper qualified measure, spectainal column with a [Measures].Count Measure) *** 
                    If fn.Count > 0 Then
                        For Each mpi As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty In fn
                            ' Include Member Property in Columns IF user has selected to do so.
                            If mpi.IncludeInMeasure Then
                                Dim po As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(mpi)
                                If po.IsValidObject Then
                                    ColumnColl.Add(po)
                                End If
                            End If
                        Next
                    End If
                End If

                ' ******************************************* At this point measure and member property column objects are added *******************************************************

                If q.PrepareMdxCommand(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.Columns, "") Then

                    ' The select, WITH, WITH MEMBER and WITH SET pieces are taken from the column
                    ' designer only when PrepareMdxCommand succeeds; otherwise all four stay
                    ' empty.
                    tmpMdx = q.SelectClause
                    WithClause = q.WithClause
                    WithMemberClause = q.WithMemberClause
                    WithSetClause = q.WithSetClause
                End If

                ' ******************************************* Rows
                If Not RowColl Is Nothing AndAlso RowColl.Count > 0 Then

                    ' The row axis reuses the variable q with a fresh designer, and
                    ' IsDiscardEmptyRows controls dropping empty rows here.
                    q = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(RowColl, rh, ch, Me.IsAllMembers, Me.IsShortNames, False)
                    q.IsNullableAxis = Me.IsDiscardEmptyRows

                    q.EnableDistinctMembers = Me.IsDistinctMembers

                    ' 12 May 2015 Distinct Rows
                    If Not fn Is Nothing Then
                        ' On rows, the fn member properties are attached to the designer, whereas
                        ' the column designer used mp.
                        q.ParserMemberProperties = fn
                    End If
                    If Not rowfs Is Nothing Then
                        q.ParserFunctions = rowfs
                    End If
                    ' ******************************************** Measures & Measure Member Properties *******************************************************

                    If IsMeasureInRow Then
                        ' ******************************************* At this point member properties and meassures are added to DISTINCT 
                        If mp.Count > 0 Then
                            ' The same IncludeInMeasure rule as on columns, applied when measures
                            ' sit on rows.
                            For Each mpi As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty In mp
                                ' Include Member Property in Rows IF user has selected to do so.
                                If mpi.IncludeInMeasure Then
                                    Dim po As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(mpi)
                                    If po.IsValidObject Then
                                        RowColl.Add(po)
                                    End If
                                End If
                            Next
                        End If
                        ' ******************************************* At this point is a proper qualified measure, spectainal column with a [Measures].Count Measure) *** 
                        If fn.Count > 0 Then
                            For Each mpi As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty In fn
                                ' Include Member Property in Rows IF user has selected to do so.
                                If mpi.IncludeInMeasure Then
                                    Dim po As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(mpi)
                                    If po.IsValidObject Then

                                        RowColl.Add(po)
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' ******************************************* At this point measure and member property column objects are added *******************************************************
                    If q.PrepareMdxCommand(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.Rows, "") Then
                        ' The row select text is appended directly after the column select text.
                        tmpMdx &= q.SelectClause
                        ' The row designer's WITH clause is used only when the column designer
                        ' produced none, so a column WITH clause always takes precedence.
                        If WithClause.Equals(String.Empty) Then
                            WithClause = q.WithClause
                        End If
                        ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
                        If q.WithMemberClause <> "" Then
                            If WithMemberClause <> "" Then
                                ' Member definitions from both axes are kept and joined with "|".
                                ' For example, column "A" plus row "B" gives "A|B|", and row "B"
                                ' alone gives "B|".
                                WithMemberClause &= "|" & q.WithMemberClause & "|"
                            Else
                                WithMemberClause = q.WithMemberClause & "|"
                            End If
                            ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
                        End If
                        If q.WithSetClause <> "" Then
                            If WithSetClause <> "" Then
                                ' Set definitions are merged with the same rule as member
                                ' definitions, so the row part is added after the column part.
                                WithSetClause &= "|" & q.WithSetClause & "|"
                            Else
                                WithSetClause = q.WithSetClause & "|"
                            End If
                            ' *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*
                        End If
                    End If
                End If

                ' ********************************************* SLICER *******************************************************
                If Not SlicerColl Is Nothing AndAlso SlicerColl.Count > 0 Then

                    ' The slicer uses its own designer built without axis objects; measuresHUN is
                    ' copied over before the WHERE clause is generated.
                    q = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(Me.IsAllMembers, True)
                    q.measuresHUN = Me.measuresHUn

                    ' Besides returning the WHERE text, WhereClause fills the designer's
                    ' ParserFilterMembers, which are collected into fm here.
                    wherestring = q.WhereClause(SlicerColl, True)

                    If Not q.ParserFilterMembers Is Nothing AndAlso q.ParserFilterMembers.Count > 0 Then
                        For Each fmb As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMember In q.ParserFilterMembers
                            fm.Add(fmb)
                        Next
                    End If

                    If Not fm Is Nothing Then
                        If fm.Count > 0 Then
                            ' A filter WITH command is built only when at least one filter member
                            ' was collected.
                            FilterWithClause = q.GetFilterWithCommand(fm)
                        End If
                    End If
                    ' Slicer objects whose server object is a range member, a local calculated set
                    ' or a local calculated member contribute their WITH expressions as well. Each
                    ' non-empty expression is added with the "|" rule used above.
                    For Each po As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In SlicerColl
                        If Not po.ServerObject Is Nothing Then

                            Dim proceed As Boolean = True

                            ' Select Case on True runs the first case whose expression is True.
                            ' GetType Is matches the exact type only, so a subclass of these types
                            ' matches no case and adds nothing.
                            Select Case proceed

                                Case (po.ServerObject.GetType Is GetType(RangeMember))

                                    With DirectCast(po.ServerObject, RangeMember)

                                        If Not .WithMemberExpression = String.Empty Then
                                            If FilterWithClause <> "" Then
                                                FilterWithClause &= "|" & .WithMemberExpression & "|"
                                            Else
                                                FilterWithClause = .WithMemberExpression & "|"
                                            End If
                                        End If

                                    End With

                                Case (po.ServerObject.GetType Is GetType(LocalCalculatedSet))
                                    With DirectCast(po.ServerObject, LocalCalculatedSet)
                                        ' Calculated sets contribute their filter expression,
                                        ' whereas range members and calculated members contribute
                                        ' their member expression.
                                        If Not .WithFilterExpression = String.Empty Then
                                            If FilterWithClause <> "" Then
                                                FilterWithClause &= "|" & .WithFilterExpression & "|"
                                            Else
                                                FilterWithClause = .WithFilterExpression & "|"
                                            End If
                                        End If
                                    End With
                                Case (po.ServerObject.GetType Is GetType(LocalCalculatedMember))
                                    With DirectCast(po.ServerObject, LocalCalculatedMember)
                                        If Not .WithMemberExpression = String.Empty Then
                                            If FilterWithClause <> "" Then
                                                FilterWithClause &= "|" & .WithMemberExpression & "|"
                                            Else
                                                FilterWithClause = .WithMemberExpression & "|"
                                            End If
                                        End If
                                    End With
                            End Select
                        End If
                    Next
                End If

                ' Set definitions are folded into the member definitions, and these then into the
                ' main WITH clause, so the final order is WITH, then members, then sets. With
                ' member "A|" and set "S|", WithMemberClause becomes "A||S||".
                If Not WithSetClause.Equals(String.Empty) Then
                    If Not WithMemberClause.Equals(String.Empty) Then
                        WithMemberClause &= "|"
                    End If
                    WithMemberClause &= WithSetClause & "|"
                End If
                If Not WithMemberClause.Equals(String.Empty) Then
                    If Not WithClause.Equals(String.Empty) Then
                        WithClause &= "|"
                    End If
                    WithClause &= WithMemberClause & "|"
                End If
                ' The "WITH|" prefix is added only when there is a WITH clause or a filter WITH
                ' command; the filter part always comes after the axis definitions.
                If Not WithClause.Equals(String.Empty) Then
                    If Not FilterWithClause = "" Then
                        tmpMdx = "WITH|" & WithClause & "|" & FilterWithClause & "|" & tmpMdx
                    Else
                        tmpMdx = "WITH|" & WithClause & "|" & tmpMdx
                    End If
                Else
                    If Not FilterWithClause = "" Then
                        tmpMdx = "WITH|" & FilterWithClause & "|" & tmpMdx
                    End If
                End If
                ' The FROM clause comes from whichever designer q was assigned last: the slicer
                ' designer if filters exist, otherwise the row or column designer. In every case
                ' the selected cube's name is used.
                tmpMdx = tmpMdx & "|" & q.FromClause(Me.SelectedCube.Name)
                ' The WHERE text is appended last, and only when the slicer produced one.
                If Not wherestring = "" Then
                    tmpMdx &= "|" & wherestring
                End If

                ' The "|"-joined pieces, including any repeated separators from the merges above,
                ' are passed to OptimizeMdxCommand. Its result is what the method returns.
                tmpMdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(tmpMdx)
            End If

            ' An empty string here means the column axis had no objects, so no query was built.
            Return tmpMdx

        End Function

#End Region

#End Region

    End Class

End Namespace
