' Converts a parameterised MDX substitution query into plain MDX and fills the dialog's element
' finder with choices for the current query parameter. The finder handlers pick a source from the
' parameter's item type, its substitution mode and the requested view. That source is a member
' search, a substitution list (optionally read from an Excel sheet), members returned by running
' MDX on the cube, hierarchy levels, or available functions. In MDX mode a handler clears the
' shared pureMDX field and sets tempMDX, then calls convertMDX, which collects the query text into
' pureMDX and hands the parameter block to convertMDXparams for substitution.
' zadnjiProcesiraniParametar holds the name of the parameter last loaded, so the hierarchy view
' can reuse its elements until the parameter changes.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Commander.DimensionSources
Imports GarroTix.Commander.QueryContextSources
Imports GarroTix.Commander.Cube
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Dialogs.MSOlap80.DimensionSources
Imports GarroTix.Dialogs.MSOlap80.QueryContextSources
Imports GarroTix.Forms
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents

Partial Public Class DialogSelectQueryParameters1 : Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab : Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    Private Function convertMDX(mdx As String) As String
        Dim isFilterWithParams As Boolean = False
        Dim toSplit As String() = Split(mdx.Trim, vbCrLf)
        If toSplit.Length < 1 Then Return mdx
        For Each s As String In toSplit
            If s.StartsWith("(@CParamStart@") Then
                isFilterWithParams = True
                Exit For
            End If
            ' Each kept line gets its CRLF back, so the query part handed on ends with a line
            ' break.
            pureMDX &= s & vbCrLf
        Next
        If Not isFilterWithParams Then Return mdx
        Return convertMDXparams(toSplit)
    End Function

    Private Function convertMDXparams(mdx() As String) As String
        Dim retVal As Boolean = False
        Dim foundFilterEnd As Boolean = False 'end of filter definition @CParamStart@ ... @ParamEnd@
        Dim foundParam As Boolean = False 'param item @Param# ... #@
        Dim foundDefault As Boolean = False 'default value @ParamDefault# ... @
        Dim paramDefaultValue As String = ""
        Dim filterPart As String = ""
        Dim paramCpart As String = ""
        Dim endParamCPart As Boolean = False
        Dim inParamDefaultValue As Boolean = False
        Dim endParamDefaultValue As Boolean = False
        Dim foundParamEnd As Boolean = False
        Dim params As String = ""
        ' Starts as the bare prefix and grows by one character per character read, so it ends up
        ' holding the full tag to search for in pureMDX.
        Dim paramTagStart As String = "@Param#"
        Const dfltTagStart As String = "@ParamDefault#"

        Dim line As String = ""
        Try
            For i As Integer = 0 To mdx.Length - 1
                line = mdx(i)
                ' Only the first marker line switches parsing on; lines before it are query text
                ' already held in pureMDX and are skipped here.
                If line.StartsWith("(@CParamStart@") AndAlso Not foundFilterEnd Then
                    foundFilterEnd = True
                Else
                    If Not foundFilterEnd Then Continue For
                    'deo za param
                    If line.StartsWith("@Param#") AndAlso Not foundParam Then
                        foundParam = True
                        endParamCPart = False
                        inParamDefaultValue = False
                        params = ""
                        paramTagStart = "@Param#"
                        For j As Integer = paramTagStart.Length To line.Length - 1
                            endParamDefaultValue = False
                            paramCpart = line(j)
                            ' Characters before the next '#' belong to the tag; that '#' only ends
                            ' the tag and is not kept.
                            If Not endParamCPart AndAlso Not paramCpart = "#" Then
                                paramTagStart &= paramCpart
                            Else
                                If Not endParamCPart Then
                                    endParamCPart = True
                                Else
                                    ' After the tag, characters up to the first '@' form the
                                    ' parameter name in params, and reading stops at that '@'.
                                    If Not inParamDefaultValue AndAlso (Not paramCpart = "@" AndAlso Not paramCpart = vbCrLf) Then
                                        params &= paramCpart
                                    Else
                                        inParamDefaultValue = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Both flags stay set until the pair is used, so a default line can come
                    ' before its param line. However, the lookup below uses params, and a default
                    ' read first is matched against an empty name.
                    If line.StartsWith("@ParamDefault#") AndAlso Not foundDefault Then
                        foundDefault = True
                        paramDefaultValue = ""
                        For j As Integer = dfltTagStart.Length To line.Length - 1
                            endParamDefaultValue = False
                            endParamCPart = False
                            inParamDefaultValue = False
                            paramCpart = line(j)
                            If paramCpart.Length < 1 Then Continue For
                            ' The default value runs from after the tag to the first '@'; with no
                            ' '@' it runs to the end of the line.
                            If Not inParamDefaultValue AndAlso Not paramCpart = "@" Then
                                paramDefaultValue &= paramCpart
                            Else
                                inParamDefaultValue = True
                                Exit For
                            End If
                        Next
                        ' The first query parameter whose MdxParameterName equals the name from
                        ' the param line overrides the default with its current value.
                        For Each p As QueryParameter In mvarQueryParameters
                            If p.MdxParameterName = params Then
                                paramDefaultValue = p.MdxParameterCurrentValue
                                Exit For
                            End If
                        Next
                    End If
                    ' Once a tag and a value are both known, every occurrence of the tag in
                    ' pureMDX is replaced and the state resets for the next pair. Replace also
                    ' matches a longer tag that starts with this one, as "@Param#A" inside
                    ' "@Param#AB".
                    If foundDefault AndAlso foundParam Then
                        pureMDX = Replace(pureMDX, paramTagStart, paramDefaultValue)
                        foundDefault = False
                        foundParam = False
                        paramDefaultValue = ""
                        paramTagStart = ""
                        params = ""
                    End If
                End If
            Next
        Catch ex As Exception
            ' On any error the text in tempMDX is returned. Callers set tempMDX to the trimmed,
            ' unconverted query before calling convertMDX, so the query is then used without
            ' substitution.
            Return tempMDX
        End Try
        Return pureMDX
    End Function

    ''' <summary>
    ''' Handles the finder's request for elements only while the dialog is visible. It picks the
    ''' source from the current parameter and the requested view, then calls SetElements and
    ''' ShowElements. Paths that leave zadnjiProcesiraniParametar empty force the next request to
    ''' reload.
    ''' </summary>
    Private Sub ef_OnNeedElements(ByVal forView As WinForms.ElementFinderView) Handles elementFinder.OnNeedElements
        Dim qp As QueryParameter
        qp = CurrentQueryParameter
        ' treba marks that the finder needs a rebuild: the current parameter differs from the one
        ' last loaded, or a level-name parameter is shown by hierarchies with no level elements
        ' held yet.
        Dim treba As Boolean = False
        If Not Me.Visible Then Return
        If Not zadnjiProcesiraniParametar = CurrentParameter.Name Then
            treba = True
        ElseIf qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelName AndAlso forView = WinForms.ElementFinderView.ByHierarchies AndAlso elementFinder.LevelElements Is Nothing Then
            treba = True
        End If
        ' Member, dimension, hierarchy-source, name and level-member types are served by Search
        ' over members with no count limit, and the handler stops there.
        Select Case qp.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.ParameterTypeMDXMember, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimension, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimensionMember, QueryParameterItemTypeEnumeration.ParameterTypeMDXHierarchySource, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimensionName, QueryParameterItemTypeEnumeration.ParameterTypeMDXHierarchyName, QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelMember
                Search(WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing, Nothing)
                Return
        End Select
        If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelMember Then
            Search(WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing, Nothing)
        ElseIf elementFinder.View = WinForms.ElementFinderView.ByRadio AndAlso Not (qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeRadioButtons OrElse qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeMDX) Then
            zadnjiProcesiraniParametar = CurrentParameter.Name
        Else
            If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeRadioButtons Then
                Dim qdls As QueryParameterSubstitutionItems
                qdls = qp.MdxParameterSubstitutionList
                ' The list is replaced by an Excel read only when it has exactly one entry whose
                ' display name starts with "MS EXCEL"; any other list is shown as it stands.
                If qdls.Count = 1 Then
                    If qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName.StartsWith("MS EXCEL") Then
                        Dim strname As String
                        Dim sheetName As String = Nothing
                        Dim excelFilePath As String
                        strname = qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName
                        ' For the Excel entry the key name holds the file path, and the display
                        ' name may carry the sheet after '|'. "MS EXCEL|Sheet2" reads Sheet2,
                        ' while no '|' leaves sheetName Nothing for LoadExcel.
                        excelFilePath = qp.MdxParameterSubstitutionList(0).MdxSubstitutionKeyName
                        Dim grid1 As New C1FlexGrid
                        ' The list is replaced before the file is checked, so a missing or
                        ' unreadable file ends with an empty list being shown.
                        qdls = New QueryParameterSubstitutionItems
                        If (System.IO.File.Exists(excelFilePath) = True) Then
                            If strname.Contains("|") Then
                                Try
                                    sheetName = strname.Split("|")(1)
                                Catch ex As Exception
                                    Ostalo.E(ex)
                                End Try
                            End If
                            Try
                                grid1.LoadExcel(excelFilePath, sheetName)
                                ' Row 0 is skipped; each later row passes its column 1 and column
                                ' 2 text, or empty text for empty cells, as the two arguments of a
                                ' substitution item.
                                For i = 1 To grid1.Rows.Count - 1
                                    Dim param1 As String = String.Empty
                                    Dim param2 As String = String.Empty
                                    If (grid1(i, 1) IsNot Nothing) Then param1 = grid1(i, 1).ToString
                                    If (grid1(i, 2) IsNot Nothing) Then param2 = grid1(i, 2).ToString
                                    Dim qpsi As New QueryParameterSubstitutionItem(param1, param2)
                                    qdls.Add(New QueryParameterSubstitutionItem(param1, param2))
                                Next
                            Catch ex As Exception
                                ' A load error is reported through Ostalo.E and keeps any rows
                                ' added before it.
                                Ostalo.E(ex)
                            End Try
                        Else
                            MessageBox.Show(String.Format("Excel file {0} is unavailable.", excelFilePath))
                        End If
                        ' The grid is disposed on both the found and the missing-file path.
                        grid1.Dispose()
                    End If
                End If
                elementFinder.SetElements(qdls)
                elementFinder.ShowElements()
                ' Clearing the recorded name makes treba true on the next request, so this list is
                ' rebuilt each time.
                zadnjiProcesiraniParametar = ""
            Else
                If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeMDX Then
                    ' pureMDX is cleared because convertMDX appends to it. tempMDX holds the
                    ' trimmed, unconverted query while convertMDX runs, which is the fallback on a
                    ' parse error.
                    pureMDX = ""
                    tempMDX = ""
                    tempMDX = qp.QueryParameterSubstitutionMDX.MdxSubstitutionMDX.Trim
                    tempMDX = convertMDX(tempMDX)

                    ' The converted query runs on the parameter's cube, and the returned list goes
                    ' to the finder as it is.
                    Dim sib As IList = qp.Parent.Cube.GetMembers(tempMDX, 0)
                    elementFinder.SetElements(sib)
                    elementFinder.ShowElements()
                    zadnjiProcesiraniParametar = ""
                Else
                    If forView = WinForms.ElementFinderView.ByHierarchies Then
                        ' Without treba the finder shows the elements it already holds.
                        If treba Then
                            Dim s As New List(Of String)
                            Dim lista As New Dictionary(Of String, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
                            Dim ddsib As IList = FindMembers(qp, WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing)
                            ' Only IHierarchy items count. Each hierarchy, told apart by unique
                            ' name, adds all its levels once, keyed by level unique name;
                            ' Dictionary.Add throws if two levels share a unique name.
                            For Each sib In ddsib
                                If TypeOf sib Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy Then
                                    Dim ait As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
                                    ait = sib
                                    If Not s.Contains(ait.Heirarchy.UniqueName) Then
                                        s.Add(ait.Heirarchy.UniqueName)
                                        For Each l As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In ait.Heirarchy.Levels
                                            lista.Add(l.UniqueName, l)
                                        Next
                                    End If
                                End If
                            Next
                            ' The array is sized from the dictionary, so an empty result gives an
                            ' empty array.
                            Dim ii(lista.Count - 1) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
                            lista.Values.CopyTo(ii, 0)
                            elementFinder.SetElements(ii)
                            elementFinder.ShowElements()
                            zadnjiProcesiraniParametar = CurrentParameter.Name
                        Else
                            elementFinder.ShowElements()
                        End If
                    ElseIf forView = WinForms.ElementFinderView.ByRadio Then
                        Dim sib As IList = FindMembers(qp, WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing)
                        elementFinder.SetElements(sib)
                        elementFinder.ShowElements()
                        zadnjiProcesiraniParametar = CurrentParameter.Name
                    ElseIf forView = WinForms.ElementFinderView.ByFunctions Then
                        Dim l As New List(Of String)
                        ' The function list is built from the parameter's current value and
                        ' replaces the new list.
                        l = GetAvailableFunctions(CurrentQueryParameter.MdxParameterCurrentValue)
                        elementFinder.SetElements(l)
                        elementFinder.ShowElements()
                    Else
                        'nema sta
                    End If
                    ' Every path of this branch records the name, including views that load
                    ' nothing.
                    zadnjiProcesiraniParametar = CurrentParameter.Name
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same logic as ef_OnNeedElements, but it also runs while the dialog is hidden. In MDX
    ''' mode it substitutes parameter tokens before passing the query to GetMembers.
    ''' </summary>
    Public Sub ef_OnNeedElements_RAG(ByVal forView As WinForms.ElementFinderView, Optional xx As Boolean = False)
        Dim qp As QueryParameter
        qp = CurrentQueryParameter
        Dim treba As Boolean = False
        ' Unlike ef_OnNeedElements there is no visibility check, so this runs while hidden; treba
        ' follows the same two rules.
        If Not zadnjiProcesiraniParametar = CurrentParameter.Name Then
            treba = True 'promena parametra
        ElseIf qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelName AndAlso forView = WinForms.ElementFinderView.ByHierarchies AndAlso elementFinder.LevelElements Is Nothing Then
            treba = True
        End If

        ' Here the member types end the Select rather than returning early, with the same outcome.
        Select Case qp.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.ParameterTypeMDXMember, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimension, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimensionMember, QueryParameterItemTypeEnumeration.ParameterTypeMDXHierarchySource, QueryParameterItemTypeEnumeration.ParameterTypeMDXDimensionName, QueryParameterItemTypeEnumeration.ParameterTypeMDXHierarchyName, QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelMember
                Search(WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing, Nothing)
            Case Else
                If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ParameterTypeMDXLevelMember Then
                    Search(WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing, Nothing)
                ElseIf elementFinder.View = WinForms.ElementFinderView.ByRadio AndAlso Not (qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeRadioButtons OrElse qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeMDX) Then
                    zadnjiProcesiraniParametar = CurrentParameter.Name
                Else
                    ' Radio-button mode builds the list as in ef_OnNeedElements, including the
                    ' single "MS EXCEL" entry read from the file named by its key name.
                    If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeRadioButtons Then
                        Dim qdls As QueryParameterSubstitutionItems
                        qdls = qp.MdxParameterSubstitutionList
                        If qdls.Count = 1 Then
                            If qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName.StartsWith("MS EXCEL") Then
                                Dim strname As String
                                Dim sheetName As String = Nothing
                                Dim excelFilePath As String
                                strname = qp.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName
                                excelFilePath = qp.MdxParameterSubstitutionList(0).MdxSubstitutionKeyName
                                Dim grid1 As New C1FlexGrid
                                ' As above, the list is replaced before the file check, so a
                                ' missing file shows an empty list.
                                qdls = New QueryParameterSubstitutionItems
                                If (System.IO.File.Exists(excelFilePath) = True) Then
                                    If strname.Contains("|") Then
                                        Try
                                            sheetName = strname.Split("|")(1)
                                        Catch ex As Exception
                                            Ostalo.E(ex)
                                        End Try
                                    End If
                                    Try
                                        grid1.LoadExcel(excelFilePath, sheetName)
                                        ' Rows from 1 onward supply column 1 and column 2 as the
                                        ' two item arguments; empty cells give empty text.
                                        For i = 1 To grid1.Rows.Count - 1
                                            Dim param1 As String = String.Empty
                                            Dim param2 As String = String.Empty
                                            If (grid1(i, 1) IsNot Nothing) Then param1 = grid1(i, 1).ToString
                                            If (grid1(i, 2) IsNot Nothing) Then param2 = grid1(i, 2).ToString
                                            Dim qpsi As New QueryParameterSubstitutionItem(param1, param2)
                                            qdls.Add(New QueryParameterSubstitutionItem(param1, param2))
                                        Next
                                    Catch ex As Exception
                                        Ostalo.E(ex)
                                    End Try
                                Else
                                    MessageBox.Show(String.Format("Excel file {0} is unavailable.", excelFilePath))
                                End If
                                ' The grid is disposed whether or not the file existed.
                                grid1.Dispose()
                            End If
                        End If
                        elementFinder.SetElements(qdls)
                        elementFinder.ShowElements()
                        ' The empty name forces a rebuild on the next request.
                        zadnjiProcesiraniParametar = ""
                    Else
                        If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EIDS_MdxSubstitutionModeMDX Then

                            ' The query text is trimmed and its parameter tokens are substituted
                            ' as in ef_OnNeedElements.
                            pureMDX = ""
                            ' tempMDX must hold the unconverted query before convertMDX runs,
                            ' because convertMDXparams returns it when parsing fails.
                            tempMDX = qp.QueryParameterSubstitutionMDX.MdxSubstitutionMDX.Trim
                            tempMDX = convertMDX(tempMDX)
                            ' The members returned by the cube for the converted query are passed
                            ' straight to the finder.
                            Dim sib As IList = qp.Parent.Cube.GetMembers(tempMDX, 0)
                            elementFinder.SetElements(sib)
                            elementFinder.ShowElements()
                            zadnjiProcesiraniParametar = ""
                        Else
                            If forView = WinForms.ElementFinderView.ByHierarchies Then
                                ' Without treba the elements already held are shown again.
                                If treba Then
                                    Dim s As New List(Of String)
                                    Dim lista As New Dictionary(Of String, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
                                    Dim ddsib As IList = FindMembers(qp, WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing)
                                    ' Levels are gathered once per distinct hierarchy and keyed by
                                    ' level unique name, as in ef_OnNeedElements.
                                    For Each sib In ddsib
                                        If TypeOf sib Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy Then
                                            Dim ait As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
                                            ait = sib
                                            If Not s.Contains(ait.Heirarchy.UniqueName) Then
                                                s.Add(ait.Heirarchy.UniqueName)
                                                For Each l As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In ait.Heirarchy.Levels
                                                    lista.Add(l.UniqueName, l)
                                                Next
                                            End If
                                        End If
                                    Next
                                    Dim ii(lista.Count - 1) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
                                    lista.Values.CopyTo(ii, 0)
                                    elementFinder.SetElements(ii)
                                    elementFinder.ShowElements()
                                    zadnjiProcesiraniParametar = CurrentParameter.Name
                                Else
                                    elementFinder.ShowElements()
                                End If
                            ElseIf forView = WinForms.ElementFinderView.ByRadio Then
                                ' The radio view reloads members from FindMembers on every
                                ' request, whatever treba says.
                                Dim sib As IList = FindMembers(qp, WinForms.ElementFinderFunction.Members, Integer.MaxValue, Nothing)
                                elementFinder.SetElements(sib)
                                elementFinder.ShowElements()
                                zadnjiProcesiraniParametar = CurrentParameter.Name
                            ElseIf forView = WinForms.ElementFinderView.ByFunctions Then
                                Dim l As New List(Of String)
                                ' Available functions depend on the current value of the
                                ' parameter.
                                l = GetAvailableFunctions(CurrentQueryParameter.MdxParameterCurrentValue)
                                elementFinder.SetElements(l)
                                elementFinder.ShowElements()
                            Else
                                'nema sta
                            End If
                            ' The name is recorded on every path of this branch, so treba stays
                            ' false until the parameter changes.
                            zadnjiProcesiraniParametar = CurrentParameter.Name
                        End If
                    End If
                End If
        End Select
    End Sub

End Class
