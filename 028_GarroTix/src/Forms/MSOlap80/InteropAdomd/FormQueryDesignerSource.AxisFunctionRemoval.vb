' Keeps a query designer's row and column axes in step with their parsed functions. One method
' reports whether a function named Generate sits on an axis and copies that answer into the axis's
' MenuUseGenerate check. Two methods strip every function with a given name from the axis's
' function selector: they clear the selector, re-add the rest and then rebuild that axis's
' toolbar. Two private routines drop axis hierarchies that no parser object of the same axis
' refers to. The public methods pick the axis by the exact strings "Row" or "Column". The private
' ones compare case-insensitively and send anything other than "COLUMN" to the row axis.
Imports GarroTix.Controls.Common
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors


Imports GarroTix.Controls.Common.CommonFunctions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MetaData
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cubes
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.SystemMessages
Imports GarroTix.Forms
Imports GarroTix.Forms.Reports
Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource



    ''' <summary>
    ''' Funksion ktheh trill/false  ne qoftese ne PARSER kemi gjetur funksionin Generate ne boshllekun 
    ''' </summary>
    Public Function IfGenerateIsOnAxisDefined(ByVal MySource As String) As Boolean

        ' The comparison is exact and case-sensitive. Any string other than "Row" or "Column"
        ' skips both branches, and the function returns its default value, False.
        If MySource = "Row" Then
            ' A null or empty function list returns False without touching MenuUseGenerate, so the
            ' check box keeps whatever state it had before the call.
            If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                If QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                    Dim eItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
                    For Each eItem In QueryRowFunctionSelector.ParserFunctions
                        ' The first Generate found sets the check and returns at once. Each
                        ' function visited before it has already reset the check to False.
                        ' Example: for [TopCount, Generate, Order] the check goes False, then
                        ' True, the result is True, and Order is never looked at.
                        If eItem.FunctionName = "Generate" Then
                            Me.RowDataSource.MenuUseGenerate.Checked = True
                            Return True
                        Else
                            Me.RowDataSource.MenuUseGenerate.Checked = False
                        End If
                    Next
                Else
                    Return False
                End If
            Else
                Return False
            End If
            ' Reached only when the list had items and none was Generate. Every pass through the
            ' loop set the check to False, so this returns False.
            Return Me.RowDataSource.MenuUseGenerate.Checked
        ElseIf MySource = "Column" Then
            If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                If QueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
                    Dim eItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
                    For Each eItem In QueryColumnFunctionSelector.ParserFunctions
                        If eItem.FunctionName = "Generate" Then
                            Me.ColumnDataSource.MenuUseGenerate.Checked = True
                            Return True
                        Else
                            Me.ColumnDataSource.MenuUseGenerate.Checked = False
                        End If
                    Next
                Else
                    Return False
                End If
            Else
                Return False
            End If
            ' Same outcome as the row branch: False after a full loop with no Generate found.
            Return Me.ColumnDataSource.MenuUseGenerate.Checked
        End If

    End Function

    ''' <summary>
    ''' qellimi provoj kur qdo deshiron te largon nje function specifik
    ''' </summary>
    ''' <param name="MySource">tregon prej ku vjen qasja</param>
    ''' <param name="CheckForFunctionName">CHEK ME KA KEQKOJM QITAH ME LAR ME SIGUWROJ</param>
    Public Sub RemoveOneFunctionFromHereIfIsThere(ByVal MySource As String, ByVal CheckForFunctionName As String, Optional ByVal IsAlredyRemoved As Boolean = False)

        ' Acts only when Generate mode is checked on the chosen axis and that axis holds fewer
        ' than two hierarchies. In every other case nothing changes and no message appears.
        Dim Message As String

        If MySource = "Row" Then
            If Not Me.RowDataSource Is Nothing Then
                If Not Me.RowDataSource.MenuUseGenerate Is Nothing Then
                    If Me.RowDataSource.MenuUseGenerate.Checked Then
                        'ketu e paskan 1 ose me pak kot dhenor..
                        If Me.RowDataSource.CPHeirarchies.Count < 2 Then

                            ' Generate mode is switched off before the user is told and before the
                            ' list is rebuilt, so it stays off even when the selector turns out to
                            ' hold no functions.
                            Me.RowDataSource.MenuUseGenerate.Checked = False
                            'ndrusim toolbaren ketu , te funksionet 
                            Me.RowDataSource.ToolButtonOrganize.Image = Me.ColumnDataSource.ImageList16.Images(190)

                            ' The text joins two localized resource strings, each followed by a
                            ' line break. It is shown in a modal information box, so the removal
                            ' below runs only after the user closes it.
                            Message = ""
                            Message = My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_ROWS + vbNewLine
                            Message = Message & "" & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_ROWS1 & vbNewLine
                            MessageBox.Show(Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            'kcheck kot dhe remove
                            If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                                If QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                                    ' The current collection is held in a local before the
                                    ' selector is cleared, and the rebuild reads from this
                                    ' reference. The null and Count checks below skip the rebuild
                                    ' if nothing can be read through it after ClearAllItems.
                                    Dim ToRemoveFunctionTmp As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryRowFunctionSelector.ParserFunctions
                                    'pastaj pasa i largoi te gjitha
                                    QueryRowFunctionSelector.ClearAllItems(False)
                                    'e checko me ri 
                                    If Not ToRemoveFunctionTmp Is Nothing Then
                                        If ToRemoveFunctionTmp.Count > 0 Then

                                            For i As Integer = 0 To ToRemoveFunctionTmp.Count - 1

                                                ' The name match is exact and case-sensitive, and
                                                ' every entry with that name is dropped, not just
                                                ' the first. Example: [Generate, TopCount, Generate]
                                                ' with "Generate" re-adds only TopCount, keeping the
                                                ' original order of the survivors.
                                                If ToRemoveFunctionTmp(i).FunctionName <> CheckForFunctionName Then

                                                    Me.QueryRowFunctionSelector.AddSetFunction(ToRemoveFunctionTmp(i))

                                                End If

                                            Next

                                            ' The toolbar is rebuilt through the backing field
                                            ' after the list is refilled, so it reflects the
                                            ' reduced function set. It is not rebuilt when the
                                            ' captured list was empty.
                                            If Not mvarRowDataSource Is Nothing Then
                                                mvarRowDataSource.PrepareSetToolbar(Me)
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf MySource = "Column" Then

            ' Same steps as the row branch, using the column selector, the column data source and
            ' the COLS message strings.
            If Not Me.ColumnDataSource Is Nothing Then
                If Not Me.ColumnDataSource.MenuUseGenerate Is Nothing Then
                    If Me.ColumnDataSource.MenuUseGenerate.Checked Then
                        'ketu e paskan 1 ose me pak kot dhenor..
                        If Me.ColumnDataSource.CPHeirarchies.Count < 2 Then

                            Me.ColumnDataSource.MenuUseGenerate.Checked = False
                            'ndrusim toolbare,bonlli e hjekim
                            Me.ColumnDataSource.ToolButtonOrganize.Image = Me.ColumnDataSource.ImageList16.Images(190)

                            Message = ""
                            Message = My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_COLS + vbNewLine
                            Message = Message & "" & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_COLS1 & vbNewLine
                            MessageBox.Show(Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                                If QueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
                                    ' The same capture-then-clear order as the row branch; the
                                    ' rebuild reads from this local reference.
                                    Dim ToRemoveFunctionTmp As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryColumnFunctionSelector.ParserFunctions
                                    QueryColumnFunctionSelector.ClearAllItems(False)

                                    If Not ToRemoveFunctionTmp Is Nothing Then
                                        If ToRemoveFunctionTmp.Count > 0 Then
                                            For i As Integer = 0 To ToRemoveFunctionTmp.Count - 1

                                                ' Drops every entry whose name equals
                                                ' CheckForFunctionName exactly, keeping the order of
                                                ' the rest.
                                                If ToRemoveFunctionTmp(i).FunctionName <> CheckForFunctionName Then
                                                    Me.QueryColumnFunctionSelector.AddSetFunction(ToRemoveFunctionTmp(i))
                                                End If
                                            Next
                                            If Not mvarColumnDataSource Is Nothing Then
                                                mvarColumnDataSource.PrepareSetToolbar(Me)
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' qellimi provoj kur qdo deshiron te largon nje function specifik
    ''' Kjo eshte pa kusht
    ''' </summary>
    ''' <param name="MySource">tregon prej ku vjen qasja</param>
    ''' <param name="CheckForFunctionName">CHEK ME KA KEQKOJM QITAH ME LAR ME SIGUWROJ</param>
    Public Sub RemoveOneFunctionFromHereIfIsThereNoCondition(ByVal MySource As String, ByVal CheckForFunctionName As String, Optional ByVal IsAlredyRemoved As Boolean = False)


        ' Unlike RemoveOneFunctionFromHereIfIsThere, there is no test of the Generate state or the
        ' hierarchy count and no message. Whenever the axis data source and its MenuUseGenerate
        ' exist, Generate mode is switched off and the named function is removed. Only "Row" or
        ' "Column", compared exactly, do anything.
        If MySource = "Row" Then

            If Not Me.RowDataSource Is Nothing Then

                If Not Me.RowDataSource.MenuUseGenerate Is Nothing Then

                    ' Unchecked even when the selector has no functions, so any call with an
                    ' existing data source leaves Generate mode off, whatever name is passed.
                    Me.RowDataSource.MenuUseGenerate.Checked = False
                    'ndrusim toolbare,bonlli e hjekim
                    Me.RowDataSource.ToolButtonOrganize.Image = Me.ColumnDataSource.ImageList16.Images(190)

                    If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                        If QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                            ' The collection is captured before ClearAllItems and then used as the
                            ' source for re-adding the functions that are kept.
                            Dim ToRemoveFunctionTmp As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryRowFunctionSelector.ParserFunctions
                            QueryRowFunctionSelector.ClearAllItems(False)

                            If Not ToRemoveFunctionTmp Is Nothing Then
                                If ToRemoveFunctionTmp.Count > 0 Then
                                    For i As Integer = 0 To ToRemoveFunctionTmp.Count - 1

                                        ' Example: [TopCount, Generate] with CheckForFunctionName
                                        ' "Generate" leaves only TopCount in the selector.
                                        If ToRemoveFunctionTmp(i).FunctionName <> CheckForFunctionName Then
                                            Me.QueryRowFunctionSelector.AddSetFunction(ToRemoveFunctionTmp(i))
                                        End If
                                    Next
                                    ' The toolbar refresh follows the refill, and it runs only
                                    ' when the captured list had items.
                                    If Not mvarRowDataSource Is Nothing Then
                                        mvarRowDataSource.PrepareSetToolbar(Me)
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If

        ElseIf MySource = "Column" Then

            If Not Me.ColumnDataSource Is Nothing Then

                If Not Me.ColumnDataSource.MenuUseGenerate Is Nothing Then

                    ' Column branch: same unconditional uncheck, clear and rebuild as the row
                    ' branch.
                    Me.ColumnDataSource.MenuUseGenerate.Checked = False
                    'ndrusim toolbare,bonlli e hjekim
                    Me.ColumnDataSource.ToolButtonOrganize.Image = Me.ColumnDataSource.ImageList16.Images(190)

                    If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                        If QueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
                            Dim ToRemoveFunctionTmp As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Me.QueryColumnFunctionSelector.ParserFunctions
                            QueryColumnFunctionSelector.ClearAllItems(False)

                            If Not ToRemoveFunctionTmp Is Nothing Then
                                If ToRemoveFunctionTmp.Count > 0 Then
                                    For i As Integer = 0 To ToRemoveFunctionTmp.Count - 1

                                        ' Matching is case-sensitive, so "generate" would not
                                        ' remove a function named Generate.
                                        If ToRemoveFunctionTmp(i).FunctionName <> CheckForFunctionName Then
                                            Me.QueryColumnFunctionSelector.AddSetFunction(ToRemoveFunctionTmp(i))
                                        End If
                                    Next
                                    If Not mvarColumnDataSource Is Nothing Then
                                        mvarColumnDataSource.PrepareSetToolbar(Me)
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Removes from the chosen axis every hierarchy that has no parser object carrying its unique
    ''' name, in two passes over the same test. Hierarchies with an existing but empty
    ''' CPInnerFunctions list are always kept.
    ''' </summary>
    Private Sub ClearAxisFunctions(ByVal MySource As String, ByVal CheckForFunctionName As String, Optional ByVal IsAlredyRemoved As Boolean = False)

        Dim CheckHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy = Nothing
        ' Reset for each hierarchy; it becomes True once a parser object on the same axis has a
        ' HierarchyUniqueName equal to that hierarchy's UniqueName.
        Dim eIsOk As Boolean = False

        ' The first pass runs inside a Try whose Catch discards any exception. A failure part-way
        ' keeps the removals already made and moves on to the second pass.
        Try
            ' The comparison is case-insensitive, and any value other than "COLUMN", "Row"
            ' included, goes to the row axis. A null MySource throws here, is swallowed, and then
            ' throws again at the unguarded check further down.
            If MySource.ToUpper = "COLUMN" Then

                ' Walks from the last index down so that removing item i does not shift the
                ' indices still to be visited. Example: with three hierarchies and index 1
                ' unmatched, removing it leaves index 0 in place for the next step.
                For i As Integer = Me.ColumnDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                    eIsOk = False
                    ' A hierarchy whose CPInnerFunctions list exists but is empty is kept without
                    ' any search. One whose list is Nothing is not skipped and must match a parser
                    ' object to stay.
                    If Not Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                    For Each ParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.QueryDesigner.ColumnParserObjects
                        If ParserObject.HierarchyUniqueName = Me.ColumnDataSource.CPHeirarchies(i).UniqueName Then
                            eIsOk = True
                            Exit For
                        End If
                    Next
                    If eIsOk = False Then
                        ' Removal is by object reference, taken from the current index before
                        ' anything shifts.
                        Me.ColumnDataSource.CPHeirarchies.Remove(Me.ColumnDataSource.CPHeirarchies(i))
                    End If
                Next

            Else

                For i As Integer = Me.RowDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                    eIsOk = False
                    If Not Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                    For Each ParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.QueryDesigner.RowParserObjects
                        If ParserObject.HierarchyUniqueName = Me.RowDataSource.CPHeirarchies(i).UniqueName Then
                            eIsOk = True
                            Exit For
                        End If
                    Next
                    If eIsOk = False Then
                        Me.RowDataSource.CPHeirarchies.Remove(Me.RowDataSource.CPHeirarchies(i))
                    End If
                Next

            End If
        Catch ex As Exception

        End Try

        ' The second pass repeats the same test outside any Try, so its exceptions reach the
        ' caller. After a first pass that finished, every remaining hierarchy has already passed
        ' the test, and nothing more is removed.
        If MySource.ToUpper = "COLUMN" Then

            For i As Integer = Me.ColumnDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                eIsOk = False
                ' Same keep rule as the first pass: an existing but empty CPInnerFunctions list is
                ' never removed.
                If Not Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                For Each ParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.QueryDesigner.ColumnParserObjects
                    If ParserObject.HierarchyUniqueName = Me.ColumnDataSource.CPHeirarchies(i).UniqueName Then
                        eIsOk = True
                        Exit For
                    End If
                Next
                If eIsOk = False Then
                    Me.ColumnDataSource.CPHeirarchies.Remove(Me.ColumnDataSource.CPHeirarchies(i))
                End If
            Next

        Else

            ' Row axis, again walked from the end so that removals do not disturb the indices
            ' still to be visited.
            For i As Integer = Me.RowDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                eIsOk = False
                If Not Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                For Each ParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.QueryDesigner.RowParserObjects
                    If ParserObject.HierarchyUniqueName = Me.RowDataSource.CPHeirarchies(i).UniqueName Then
                        eIsOk = True
                        Exit For
                    End If
                Next
                If eIsOk = False Then
                    Me.RowDataSource.CPHeirarchies.Remove(Me.RowDataSource.CPHeirarchies(i))
                End If
            Next

        End If


    End Sub


    ''' <summary>
    ''' Applies the same keep-or-remove rule as one pass of ClearAxisFunctions, using indexed loops
    ''' over the parser objects. Every exception is swallowed, so callers get no sign of a failure
    ''' and may see a partly filtered list.
    ''' </summary>
    Private Sub ClearHierarchyAndFunctions(ByVal MySource As String)

        Dim CheckHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy = Nothing
        Dim eIsOk As Boolean
        Dim ParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = Nothing
        ' The flag is reset again for each hierarchy inside the loops, so this start value is
        ' never what decides a removal.
        eIsOk = False

        ' Every search covers all parser objects, so a hierarchy is kept whenever any parser
        ' object matches it.
        Try
            If MySource.ToUpper = "COLUMN" Then

                ' Reverse order keeps the indices still to be visited valid after Remove.
                For i As Integer = Me.ColumnDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                    eIsOk = False
                    ' Hierarchies with an existing but empty CPInnerFunctions list are skipped and
                    ' always survive.
                    If Not Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.ColumnDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                    For me_Ndx As Integer = 0 To QueryDesigner.ColumnParserObjects.Count - 1
                        ' Parser objects are read by index from the column list of QueryDesigner
                        ' at the time of the call.
                        ParserObject = QueryDesigner.ColumnParserObjects(me_Ndx)
                        If ParserObject.HierarchyUniqueName = Me.ColumnDataSource.CPHeirarchies(i).UniqueName Then
                            eIsOk = True
                            Exit For
                        End If
                    Next
                    If eIsOk = False Then
                        ' An unmatched hierarchy is removed by reference.
                        Me.ColumnDataSource.CPHeirarchies.Remove(Me.ColumnDataSource.CPHeirarchies(i))
                    End If
                Next

            Else

                ' Any MySource other than "COLUMN", compared case-insensitively, filters the row
                ' axis against the row parser objects.
                For i As Integer = Me.RowDataSource.CPHeirarchies.Count - 1 To 0 Step -1
                    eIsOk = False
                    If Not Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions Is Nothing AndAlso Me.RowDataSource.CPHeirarchies(i).CPInnerFunctions.Count = 0 Then Continue For
                    For me_Ndx As Integer = 0 To Me.QueryDesigner.RowParserObjects.Count - 1
                        ParserObject = Me.QueryDesigner.RowParserObjects(me_Ndx)
                        If ParserObject.HierarchyUniqueName = Me.RowDataSource.CPHeirarchies(i).UniqueName Then
                            eIsOk = True
                            Exit For
                        End If
                    Next
                    If eIsOk = False Then
                        ' Same removal by reference for the row axis when no row parser object
                        ' names this hierarchy.
                        Me.RowDataSource.CPHeirarchies.Remove(Me.RowDataSource.CPHeirarchies(i))
                    End If
                Next

            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
