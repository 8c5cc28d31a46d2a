' Handles the element finder and element editor events of the query parameter dialog. It loads the
' candidates for the current parameter and writes the chosen values back to both the
' DocumentParameter and its QueryParameter. Candidates are filled by ef_OnNeedElements from one of
' several sources: a substitution list, an Excel sheet, an MDX query, the levels of the cube
' hierarchies or the cube members. Selecting or accepting stores the chosen names as CurrentValue
' and the captions as DisplayValue. It also joins the names into a comma and line-break separated
' MDX value, then calls InitialiseCurrentMdx and resizes the grid row. zadnjiProcesiraniParametar
' holds the name of the parameter whose list is already loaded, and setting it to an empty string
' forces the next request to reload.
Imports System.Windows.Forms
Imports GarroTix.WinForms
Imports C1.Win.C1FlexGrid

Imports ADOMD = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports ADSOL = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Docs = GarroTix.Utility.Documents
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Const
Imports GarroTix.Utility

'=========================================================================================================================================================================
' How to test parameters:
' -----------------------
'
' Test cases: (Country dimension; Austria, Australia, Croatia, United Kingdom)
'   1) SUBSTITUTION Mode = My [Country].Countries
'     - Dialog: Memebrs found under [Country] dimension is populated in the ElementFinder
'       window, same as for parameters ElementType set to Members under [Country] dimension
'     - Results: Parameter's Level.Members in results grid are the same as the selected instances
'   2) SUBSTITUTION Mode = From list DialogSelectQueryParameters2List
'     - Dialog: Countires from the standard list are populated in the ElementFinder window
'     - Results: Parameter's Level.Members in results grid are the same as the selected instances
'   3) SUBSTITUTION Mode = From MDX (Members of level 'Country')
'     - Dialog: The Members found under Country Level of [Country] dimension are populated in the 
'       Element Finder window
'     - Results: Parameter's Level.Members in results grid are the same as the selected instances
'   4) SUBSTITUTION Mode = From MDX (My [Country].Countries) 
'     - Dialog: The Members found when executing 'My [Country].Countries' MDX and are shown in the 
'       Element Finder window
'     - Results: Parameter's Level.Members in results grid are the same as the selected instances
'   5) SUBSTITUTION Mode = Enumerated selection
'     - Dialog: Enumerated selection should be visible for the parameter
'     - Results: Parameter's Level.Members in results grid are the same as the selected instances
'
'=========================================================================================================================================================================
Partial Public Class DialogSelectQueryParameters2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Swaps the finder for the free-text editor and hands it the parameter; both arguments are
    ''' ByRef, so the caller's references are the ones changed.
    ''' </summary>
    Private Sub ShowElementEditor(ByRef dp As DocumentParameter, ByRef qp As ADSOL.QueryParameter)

        Me.elementFinder.Visible = False
        Me.elementEditor.Visible = True

        ' For plain string parameters the editor is told to copy what the user types into the
        ' current value, so the typed text becomes the MDX value that ee_OnAccept later reads.
        If qp.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MdxParameterTypeValueString Then
            dp.CopyDisplayValueIntoCurrentValue = True
        End If

        Me.elementEditor.UseParameter(dp)
    End Sub

    ''' <summary>
    ''' Commits the finder selection: it sets the caption, then CurrentValue and DisplayValue on the
    ''' DocumentParameter, then the MDX text on the QueryParameter, and finally rebuilds the query
    ''' through InitialiseCurrentMdx.
    ''' </summary>
    Private Sub ef_OnAccept() Handles elementFinder.OnAccept
        Dim qp As ADSOL.QueryParameter = Me.CurrentQueryParameter
        Dim dp As DocumentParameter = Me.CurrentParameter

        ' Both lists are read once up front; captions is used again when the caption is rebuilt
        ' below.
        Dim existingElements As Generic.List(Of String) = Me.elementFinder.SelectedElements
        Dim captions As Generic.List(Of String) = Me.elementFinder.SelectedCaptions

        ' Joins the selected captions with vbCrLf and no trailing break, so Austria and Croatia
        ' give "Austria" & vbCrLf & "Croatia".
        If Not Me.elementFinder.SelectedCaptions Is Nothing AndAlso Me.elementFinder.SelectedCaptions.Count > 0 Then
            qp.CurrentCaption = ""

            Dim index As Integer = 0
            For Each it As String In Me.elementFinder.SelectedCaptions
                qp.CurrentCaption &= Me.elementFinder.SelectedCaptions(index)
                If index < Me.elementFinder.SelectedCaptions.Count - 1 Then
                    qp.CurrentCaption &= vbCrLf
                End If
                index += 1
            Next
        End If

        ' The joined caption is kept only when it equals DefaultCaption. Otherwise it is
        ' rebuilt from the same captions with a vbCrLf between each one.
        ' With nothing selected, the comparison uses the caption left from before.
        If qp.CurrentCaption = qp.DefaultCaption Then
            ' Do not change cap
        Else
            ' Every caption gets a trailing vbCrLf here, and the last one is cut off afterwards.
            qp.CurrentCaption = ""
            For Each it As String In captions
                qp.CurrentCaption &= it
                qp.CurrentCaption &= vbCrLf
            Next
            ' Guarded because an empty list leaves an empty string, and the Substring length would
            ' then be negative.
            If captions.Count > 0 Then
                qp.CurrentCaption = qp.CurrentCaption.Substring(0, qp.CurrentCaption.Length - vbCrLf.Length)
            End If
        End If


        ' With nothing selected, only the query is rebuilt; the stored values of both parameters
        ' are left as they were.
        If existingElements.Count < 1 Then
            InitialiseCurrentMdx(Nothing)
            Return
        Else
            ' onlyAddMembers turns each chosen level into a member set. It applies only in Levels
            ' view, for Set parameters, and for Member parameters whose default value already ends
            ' in .MEMBERS (case-insensitive).
            Dim onlyAddMembers As Boolean = False
            If Me.elementFinder.View = ElementFinderView.Levels Then
                If qp.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MdxParameterTypeMember Then
                    If qp.MdxParameterDefaultValue.ToUpper.EndsWith(".MEMBERS") Then
                        onlyAddMembers = True
                    End If
                End If

                If qp.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MdxParameterTypeSet Then
                    onlyAddMembers = True
                End If
            End If

            ' The DocumentParameter keeps the raw unique names and captions; the QueryParameter
            ' gets the MDX text built next.
            dp.Value.CurrentValue = existingElements
            dp.Value.DisplayValue = Me.elementFinder.SelectedCaptions

            qp.MdxParameterCurrentValue = String.Empty
            qp.MdxParameterIsIncluded = dp.Enabled
            ' Each name is followed by a comma and vbCrLf. With onlyAddMembers set, ".MEMBERS" is
            ' appended unless the name already ends with it, so [Country].[Country] becomes
            ' [Country].[Country].MEMBERS.
            For Each member As String In existingElements
                If onlyAddMembers = True And Not member.ToUpper.EndsWith(".MEMBERS") Then
                    qp.MdxParameterCurrentValue &= String.Format("{0}{1},{2}", member, ".MEMBERS", vbCrLf)
                Else
                    qp.MdxParameterCurrentValue &= String.Format("{0},{1}", member, vbCrLf)
                End If
            Next


            ' Removes the last three characters, the trailing comma and the two-character vbCrLf.
            ' Two names give "A.MEMBERS," & vbCrLf & "B.MEMBERS".
            If qp.MdxParameterCurrentValue <> String.Empty Then
                qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)
            End If

            InitialiseCurrentMdx(Nothing)

            ' The caption can now span several lines, so the current grid row is resized to show
            ' them all.
            grid.AutoSizeRow(grid.Row)
        End If


    End Sub

    ''' <summary>
    ''' Applies every selection change immediately: it records the first selected level, writes the
    ''' values when more than one element is chosen, then runs ef_OnAccept. Any exception goes to
    ''' Ostalo.E instead of leaving the handler.
    ''' </summary>
    Private Sub ef_OnSelectionChanged() Handles elementFinder.OnSelectionChanged
        Try
            ' In Levels view lastSelectedLevel receives the first selected element, or an empty
            ' string when none is selected.
            If Me.elementFinder.View = ElementFinderView.Levels Then
                Dim existingElements As Generic.List(Of String) = Me.elementFinder.SelectedElements
                Dim lastSelected As String = String.Empty
                If existingElements.Count > 0 Then
                    lastSelected = existingElements(0)
                End If

                Me.lastSelectedLevel = lastSelected
            End If

            Dim qp As ADSOL.QueryParameter = Me.CurrentQueryParameter
            Dim dp As DocumentParameter = Me.CurrentParameter

            Dim existingElements2 As Generic.List(Of String) = Me.elementFinder.SelectedElements

            ' This block runs only for multi-selection and adds no .MEMBERS suffix; ef_OnAccept,
            ' called right after, rebuilds these same values with its own suffix rule.
            If existingElements2.Count > 1 Then
                dp.Value.DisplayValue = Me.elementFinder.SelectedCaptions
                dp.Value.CurrentValue = existingElements2

                qp.MdxParameterCurrentValue = String.Empty
                qp.MdxParameterIsIncluded = dp.Enabled
                For Each member As String In existingElements2
                    qp.MdxParameterCurrentValue &= String.Format("{0},{1}", member, vbCrLf)
                Next

                If qp.MdxParameterCurrentValue <> String.Empty Then
                    qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)
                End If

                grid.AutoSizeRow(grid.Row)
            End If

            ' Runs for every selection change, including single and empty selections, so the grid
            ' and MDX always follow the finder.
            ef_OnAccept()
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the free-text editor: the MDX value is the ToString of the parameter's current
    ''' value, and the caption is its display value, or an empty string when that is Nothing.
    ''' </summary>
    Private Sub ee_OnAccept() Handles elementEditor.OnAccept
        Dim index As Integer = 0
        Dim qp As ADSOL.QueryParameter = Me.CurrentQueryParameter
        Dim dp As DocumentParameter = Me.CurrentParameter

        qp.MdxParameterCurrentValue = dp.Value.CurrentValue.ToString
        qp.MdxParameterIsIncluded = dp.Enabled

        Dim cap As String = ""
        If dp.Value.DisplayValue Is Nothing Then
            cap = ""
        Else
            cap = dp.Value.DisplayValue.ToString
        End If
        qp.CurrentCaption = cap

        ' Rebuilds the query after both values are set, so it reflects the edited value.
        InitialiseCurrentMdx(Nothing)

    End Sub

    ''' <summary>
    ''' Restores the parameter to its defaults and refreshes the query and the grid row.
    ''' </summary>
    Private Sub ef_OnReset() Handles elementFinder.OnReset
        Dim dp As DocumentParameter = Me.CurrentParameter

        'reset to default status
        If Not String.IsNullOrEmpty(Me.CurrentQueryParameter.DefaultDisplayName) Then
            ' A non-empty DefaultDisplayName takes priority; otherwise DefaultCaption is used.
            Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultDisplayName
        Else
            Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultCaption
        End If

        Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue
        Me.CurrentQueryParameter.MdxParameterIsIncluded = dp.Enabled

        ' The DocumentParameter goes back to InitialValue, while the MDX value goes back to the
        ' QueryParameter's default.
        dp.Value.CurrentValue = dp.Value.InitialValue
        ' When the MDX value equals the default and Caption is set, that caption is shown;
        ' otherwise GetCaptions builds the display text from the query parameter.
        If Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue AndAlso Not String.IsNullOrEmpty(Me.CurrentQueryParameter.Caption) Then
            dp.Value.DisplayValue = Me.CurrentQueryParameter.Caption
        Else
            dp.Value.DisplayValue = Me.GetCaptions(Me.CurrentQueryParameter)
        End If

        ' Clearing the marker makes the name differ from the current parameter, so the next Levels
        ' request reloads the level list.
        If Me.elementFinder.View = ElementFinderView.Levels Then
            zadnjiProcesiraniParametar = ""
        End If

        InitialiseCurrentMdx(Nothing)

        grid.AutoSizeRow(grid.Row)
    End Sub

    ''' <summary>
    ''' Forwards the finder's search to Search with the given function, limit and criteria, and
    ''' Nothing as the last argument.
    ''' </summary>
    Private Sub ef_OnSearch(ByVal func As GarroTix.WinForms.ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String) Handles elementFinder.OnSearch
        Me.Search(func, maxItems, criteria, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the finder with candidates for the requested view, choosing the source from the
    ''' parameter's item type and substitution mode.
    ''' </summary>
    Private Sub ef_OnNeedElements(ByVal forView As ElementFinderView) Handles elementFinder.OnNeedElements
        Dim qp As ADSOL.QueryParameter = Me.CurrentQueryParameter
        Dim refreshList As Boolean = False

        ' Requests that arrive while the dialog is hidden are ignored.
        If Not Me.Visible Then Return

        ' A reload is needed when a different parameter was last loaded, or when a Set parameter
        ' needs levels that the finder does not yet hold.
        If Not zadnjiProcesiraniParametar = CurrentParameter.Name Then
            refreshList = True
        ElseIf qp.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MdxParameterTypeSet AndAlso forView = ElementFinderView.Levels AndAlso elementFinder.LevelElements Is Nothing Then
            refreshList = True
        End If

        ' For these item types the list always comes from a full hierarchy search with no item
        ' limit, and the rest of the method is skipped.
        Select Case qp.MdxParameterItemType
            Case ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeHierarchy, ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeLevel, _
                    ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeDimension, ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeVersion, ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypePeriod, _
                    ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeScenario, ADSOL.QueryParameterItemTypeEnumeration.MdxParameterTypeNumericValue
                Me.Search(ElementFinderFunction.FindAllHierarchies, Integer.MaxValue, Nothing, Nothing)
                Return
        End Select

        If qp.MdxParameterItemType = Adsol.QueryParameterItemTypeEnumeration.MdxParameterTypeNumericValue Then
            Me.Search(ElementFinderFunction.FindAllHierarchies, Integer.MaxValue, Nothing, Nothing)
        ElseIf Me.elementFinder.View = ElementFinderView.Elements AndAlso qp.MdxParameterSubstitutionMode <> ADSOL.QueryParameterSubstitutionModeEnumeration.MdxListFromList AndAlso qp.MdxParameterSubstitutionMode <> ADSOL.QueryParameterSubstitutionModeEnumeration.MdxListFromMDX Then
            zadnjiProcesiraniParametar = CurrentParameter.Name
        ElseIf qp.MdxParameterSubstitutionMode = ADSOL.QueryParameterSubstitutionModeEnumeration.MdxListFromList Then
            ' Source is the substitution list. A single entry whose display name starts with MS
            ' EXCEL is replaced by the rows of the Excel file given by its key name.
            Dim sis As ADSOL.QueryParameterSubstitutionItems = qp.MdxParameterSubstitutionList
            If sis.Count = 1 Then
                ' Change exist when loading excel file

                Dim exp As String = qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName

                If exp.StartsWith("MS EXCEL") Then

                    Dim substitutionName As String = qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName
                    Dim substitutionType As String = Nothing
                    Dim substitutionPath As String = qp.MdxParameterSubstitutionList(0).MdxSubstitutionKeyName
                    Dim XlsGrid As C1.Win.C1FlexGrid.C1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
                    ' sis is replaced before the file is checked, so a missing file or a failed
                    ' load leaves the finder with an empty or partial list.
                    sis = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItems

                    If (System.IO.File.Exists(substitutionPath) = True) Then

                        ' Text after the first | in the display name is passed to LoadExcel as the
                        ' sheet; without a |, Nothing is passed.
                        If substitutionName.Contains("|") Then
                            Try
                                substitutionType = substitutionName.Split("|")(1)
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                        End If

                        Try
                            XlsGrid.LoadExcel(substitutionPath, substitutionType)

                            ' Starts at row 1 because row 0 is the grid's header row. Column 1
                            ' holds the display text and column 2 the key, and an empty cell
                            ' becomes an empty string.
                            For i As Integer = 1 To XlsGrid.Rows.Count - 1
                                Dim disp As String = String.Empty
                                Dim key As String = String.Empty
                                If Not XlsGrid.Item(i, 1) Is Nothing Then
                                    disp = XlsGrid.Item(i, 1).ToString()
                                End If

                                If Not XlsGrid.Item(i, 2) Is Nothing Then
                                    key = XlsGrid.Item(i, 2).ToString()
                                End If


                                Dim item As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItem(disp, key)
                                sis.Add(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItem(disp, key))
                            Next
                        Catch ex As Exception
                            Ostalo.E(ex)
                        End Try

                    Else
                        ' Only a message is shown; the finder still receives the empty list.
                        MessageBox.Show(String.Format("Excel file {0} is unavailable.", substitutionPath))
                    End If
                    XlsGrid.Dispose()

                End If
            End If

            ' The marker is cleared after loading, so a list-based parameter is reloaded on every
            ' request.
            Me.elementFinder.SetElements(sis)
            Me.elementFinder.ShowElements()
            zadnjiProcesiraniParametar = ""
        ElseIf qp.MdxParameterSubstitutionMode = ADSOL.QueryParameterSubstitutionModeEnumeration.MdxListFromMDX Then
            Dim members As System.Collections.IList
            ' The members are returned by running the parameter's substitution MDX against the
            ' parent cube, and the marker is then cleared just as for list mode.
            members = qp.Parent.Cube.GetMembers(qp.QueryParameterSubstitutionMDX.MdxSubstitutionMDX, 0)
            Me.elementFinder.SetElements(members)
            Me.elementFinder.ShowElements()
            zadnjiProcesiraniParametar = ""
        Else
            ' Levels view is reloaded only when refreshList is set; otherwise the finder shows the
            ' levels it already holds.
            If forView = ElementFinderView.Levels Then
                If refreshList Then
                    Dim hierarchiesChecked As New Generic.List(Of String)
                    Dim result As New Generic.Dictionary(Of String, ADOMD.IHierarchy)
                    ' Each hierarchy is visited once, tracked by unique name, and each of its
                    ' levels is stored under the level's own unique name.
                    Dim members As System.Collections.IList = Me.FindMembers(qp, ElementFinderFunction.FindAllHierarchies, Integer.MaxValue, Nothing)
                    For Each o As Object In members
                        If TypeOf o Is ADOMD.IHierarchy Then
                            Dim h As ADOMD.IHierarchy = DirectCast(o, ADOMD.IHierarchy)
                            If hierarchiesChecked.Contains(h.Heirarchy.UniqueName) = False Then
                                hierarchiesChecked.Add(h.Heirarchy.UniqueName)

                                For Each lvl As ADOMD.Level In h.Heirarchy.Levels
                                    result.Add(lvl.UniqueName, lvl)
                                Next

                            End If
                        End If
                    Next


                    ' An empty result gives an upper bound of -1 and therefore a zero-length array
                    ' for the finder.
                    Dim arr(result.Count - 1) As ADOMD.IHierarchy
                    result.Values.CopyTo(arr, 0)

                    Me.elementFinder.SetElements(arr)
                    Me.elementFinder.ShowElements()
                    zadnjiProcesiraniParametar = Me.CurrentParameter.Name
                Else
                    Me.elementFinder.ShowElements()
                End If
            ElseIf forView = ElementFinderView.Elements Then
                Dim members As System.Collections.IList = Me.FindMembers(qp, ElementFinderFunction.FindAllHierarchies, Integer.MaxValue, Nothing)
                Me.elementFinder.SetElements(members)
                Me.elementFinder.ShowElements()
                zadnjiProcesiraniParametar = Me.CurrentParameter.Name
            ElseIf forView = ElementFinderView.HierarchiesLevelsMembers Then
                Dim members As New Generic.List(Of String)
                members = GetAvailableFunctions(Me.CurrentQueryParameter.MdxParameterCurrentValue)
                Me.elementFinder.SetElements(members)
                Me.elementFinder.ShowElements()
            Else

            End If

            ' Records that this parameter's list is loaded, so the next Levels request without a
            ' reload reuses it.
            zadnjiProcesiraniParametar = Me.CurrentParameter.Name
        End If

    End Sub
End Class
