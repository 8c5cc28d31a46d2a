' Fills the element finder control with candidate elements for the current query parameter. What
' it loads depends on the parameter's item type, its substitution mode and the requested view.
' Simple item types and user queries go to Search. Enumerated text lists, including ones read from
' a spreadsheet, and managed MDX member lists are loaded directly. Member-style parameters get
' levels, hierarchies or functions. The field zadnjiProcesiraniParametar is shared by both
' methods: loads set it to the current parameter's name, and the enumerated and managed MDX paths
' clear it to "". The hierarchy view compares it with the current name to decide whether to
' rebuild its list or only redisplay it.
#Region " Using "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.FormBase
Imports GarroTix.WinForms
Imports GarroTix.Utility

#End Region

Partial Public Class DialogSelectQueryParameters_2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Elements and Elements finder"
#End Region

    ''' <summary>
    ''' Runs when elementFinder raises OnNeedElements. forView is the view the finder is asking
    ''' elements for, and it selects the branch in the final Select Case.
    ''' </summary>
    Private Sub ef_OnNeedElements(ByVal forView As GarroTix.WinForms.ElementFinderView) Handles elementFinder.OnNeedElements
        Dim currentParam As QueryParameter = CurrentQueryParameter
        Dim needElements As Boolean = False

        ' A hidden dialog does nothing: no search runs and zadnjiProcesiraniParametar keeps its
        ' previous value.
        If Me.Visible = False Then
            Exit Sub
        End If

        '
        ' Ako je izvrsena promena trenutnog parametra onda setujemo da treba da se vrati
        ' lista elemenata za nov parametar
        '
        If zadnjiProcesiraniParametar <> CurrentParameter.Name Then
            needElements = True
            '
            ' Ako zelimo da trazimo elemente hijerarhije moramo prethodno da trazimo elemente samog levela.
            '
        ElseIf (currentParam.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemTypeMember) AndAlso (forView = ElementFinderView.Hierarchy) AndAlso (Me.elementFinder.LevelElements Is Nothing) Then
            needElements = True
        End If

        ' These item types, and the user query type just below, hand off to Search with
        ' GetElements and no practical count limit (Int32.MaxValue), then return. needElements and
        ' the substitution mode are never consulted for them.
        Select Case currentParam.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.MdxParameterItemTypeSet, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLevel, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeHierarchy, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralNumeric, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralString, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralDateTime, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeSimpleFunction


                Search(ElementFinderFunction.GetElements, Int32.MaxValue, Nothing, Nothing)
                Return
        End Select

        If currentParam.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemTypeUserQuery Then
            Search(ElementFinderFunction.GetElements, Int32.MaxValue, Nothing, Nothing)

            Return
        End If
        '
        ' Ako se menja tip parametra ili ako je promenjen tip onda parameter se ponovo procesira
        ' U suprotnom se ne procesira, i time se cekira da je vec jednom procesiran
        ' To znaci da taj proces moramo iskljuciti kada menjamo tip ili ako zelimo ponovo da procesiramo parameter


        If (elementFinder.View = ElementFinderView.Level) AndAlso _
           (currentParam.MdxParameterSubstitutionMode <> QueryParameterSubstitutionModeEnumeration.EnumeratedText) AndAlso _
            (currentParam.MdxParameterSubstitutionMode <> QueryParameterSubstitutionModeEnumeration.ManagedMDX) Then
            ' The test uses elementFinder.View, while the Select Case further down uses forView.
            ' So the Level branch below runs only when forView is Level but the finder's own View
            ' is not. When the finder is already in Level view and the mode is neither
            ' EnumeratedText nor ManagedMDX, only the name is recorded and nothing is loaded.
            zadnjiProcesiraniParametar = CurrentParameter.Name
            Return
        End If

        ' Starts from the parameter's own substitution list. Only a list of exactly one item whose
        ' display name begins with "MS EXCEL" is replaced by rows read from a spreadsheet file.
        ' Any other list is shown as it is.
        If currentParam.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EnumeratedText Then
            Dim prepareFromList As QueryParameterSubstitutionItems = currentParam.MdxParameterSubstitutionList()

            If prepareFromList.Count = 1 Then

                '
                ' Excel Definision
                '

                If currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName.StartsWith("MS EXCEL") Then
                    ' In the spreadsheet case the item's key name holds the file path, and its
                    ' display name may carry a sheet name after "|". For example, "MS
                    ' EXCEL|Sheet2" gives workingSheet "Sheet2". Without a "|", workingSheet stays
                    ' Nothing and is passed to LoadExcel that way.
                    Dim excelDisplayName As String = currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName
                    Dim workingSheet As String = Nothing
                    Dim excelPath As String = currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionKeyName

                    Dim flex As New C1.Win.C1FlexGrid.C1FlexGrid
                    ' The replacement list is created before the file check. A missing file or a
                    ' failed load therefore shows an empty or partial list, not the original
                    ' single item.
                    prepareFromList = New QueryParameterSubstitutionItems

                    '
                    ' Putanja do Excel fajla moze biti UNC (\\NETWORK\DBs\...) ili lokalna (C:\DBs\...)
                    '

                    If System.IO.File.Exists(excelPath) Then
                        If excelDisplayName.Contains("|") Then
                            Try
                                '
                                ' Privremena verzija kojom zelimo da omogucimo parsiranje "Sheet" listova u Excel fajlu
                                ' referenciran iz DOM-a
                                '
                                workingSheet = excelDisplayName.Split(New Char() {"|"c})(1)
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                        End If
                        Try
                            flex.LoadExcel(excelPath, workingSheet)
                            ' Reading starts at grid row 1, so row 0 is never read. Column 1
                            ' becomes the display name and column 2 the key. An empty cell yields
                            ' an empty string, so a row with both cells empty still adds an item
                            ' with two empty strings.
                            For row As Integer = 1 To flex.Rows.Count - 1

                                Dim displayName As String = String.Empty
                                Dim keyName As String = String.Empty

                                If (flex(row, 1) Is Nothing) = False Then

                                    displayName = flex(row, 1).ToString
                                End If
                                If (flex(row, 2) Is Nothing) = False Then

                                    keyName = flex(row, 2).ToString
                                End If

                                Dim substitutionItem As New QueryParameterSubstitutionItem(displayName, keyName)

                                prepareFromList.Add(New QueryParameterSubstitutionItem(displayName, keyName))

                            Next
                        Catch ex As Exception
                            ' An exception in LoadExcel or inside the loop ends the loop. Items
                            ' already added stay in the list that is shown below.
                            Ostalo.E(ex)
                        End Try
                    Else

                        ' With no file at the path, the user gets a message box and the finder
                        ' then shows the empty list.
                        MessageBox.Show(String.Format("Excel file {0} is unavailable.", excelPath))
                    End If
                    ' The grid is used only as a loader and is disposed whether or not the file
                    ' existed.
                    flex.Dispose()

                End If

            End If
            elementFinder.SetElements(prepareFromList)
            elementFinder.ShowElements()
            ' Clearing the field makes the next call treat the parameter as changed, so
            ' needElements is True then, unless the parameter's name is itself "". The enumerated
            ' list is rebuilt on every call in any case.
            zadnjiProcesiraniParametar = ""
        ElseIf currentParam.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.ManagedMDX Then

            ' Members come from the cube that owns the parameter, by running the parameter's
            ' substitution MDX, with 0 as the second argument to GetMembers.
            Dim members As IList = currentParam.Parent.Cube.GetMembers(currentParam.QueryParameterSubstitutionMDX.MdxSubstitutionMDX, 0)
            elementFinder.SetElements(members)
            elementFinder.ShowElements()

            zadnjiProcesiraniParametar = ""
        Else
            ' Reached only for item types not handled above and for substitution modes other than
            ' EnumeratedText and ManagedMDX.
            Select Case forView
                Case ElementFinderView.Hierarchy
                    ' The hierarchy list is rebuilt only when needElements is True. Otherwise the
                    ' elements already in the finder are shown again.
                    If needElements = True Then
                        Dim processedHierarchies As New List(Of String)
                        Dim dictHierarchyLevels As New Dictionary(Of String, IHierarchy)
                        Dim result As IList = FindMembers(currentParam, ElementFinderFunction.GetElements, Int32.MaxValue, Nothing)

                        ' Results that are not IHierarchy are skipped. Each distinct hierarchy
                        ' UniqueName is expanded once into its levels. For example, two results
                        ' from the same hierarchy with three levels give three entries, not six.
                        For Each element As Object In result
                            If TypeOf (element) Is IHierarchy Then
                                Dim currentHierarchy As IHierarchy = CType(element, IHierarchy)
                                If processedHierarchies.Contains(currentHierarchy.Heirarchy.UniqueName) = False Then
                                    processedHierarchies.Add(currentHierarchy.Heirarchy.UniqueName)
                                    For Each currentLevel As Level In currentHierarchy.Heirarchy.Levels

                                        ' Levels are keyed by their UniqueName through the
                                        ' BaseObject cast. Dictionary.Add throws on a repeated
                                        ' key, so levels of different hierarchies must have
                                        ' distinct unique names.
                                        dictHierarchyLevels.Add((CType(currentLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject)).UniqueName, CType(currentLevel, IHierarchy))

                                    Next

                                End If
                            End If
                        Next

                        ' The upper bound is Count - 1, so an empty dictionary gives a zero-length
                        ' array, and the finder receives an empty element set.
                        Dim _arrayLevels(dictHierarchyLevels.Count - 1) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy

                        dictHierarchyLevels.Values.CopyTo(_arrayLevels, 0)

                        elementFinder.SetElements(_arrayLevels)
                        elementFinder.ShowElements()
                        zadnjiProcesiraniParametar = CurrentParameter.Name
                    Else
                        elementFinder.ShowElements()
                    End If

                Case ElementFinderView.Level
                    Dim listOfAllChildLevels As IList

                    ' Unlike the hierarchy view, the level view queries FindMembers on every call,
                    ' regardless of needElements.
                    listOfAllChildLevels = FindMembers(currentParam, ElementFinderFunction.GetElements, Int32.MaxValue, Nothing)

                    elementFinder.SetElements(listOfAllChildLevels)
                    elementFinder.ShowElements()
                    zadnjiProcesiraniParametar = CurrentParameter.Name

                Case ElementFinderView.OverView

                    Dim availableFunctions As New List(Of String)
                    ' The functions offered depend on the parameter's current value, not on any
                    ' earlier search result.
                    availableFunctions = GetAvailableFunctions(CurrentQueryParameter.MdxParameterCurrentValue)
                    elementFinder.SetElements(availableFunctions)
                    elementFinder.ShowElements()

                Case Else

            End Select
            ' Runs after every branch of the view Select, including OverView and an unmatched
            ' view. So the name is recorded even when nothing new was loaded.
            zadnjiProcesiraniParametar = CurrentParameter.Name
        End If
    End Sub

    ''' <summary>
    ''' Repeats the handler's steps in the same order but without the Visible check, so callers can
    ''' fill the finder while the dialog is hidden. It reads and writes the same
    ''' zadnjiProcesiraniParametar field as the handler.
    ''' </summary>
    Public Sub ef_OnNeedElements_RAG(ByVal forView As GarroTix.WinForms.ElementFinderView, Optional ByVal xx As Boolean = False)
        Dim currentParam As QueryParameter = CurrentQueryParameter
        Dim needElements As Boolean = False

        '
        ' Ako je izvrsena promena trenutnog parametra onda setujemo da treba da se vrati
        ' lista elemenata za nov parametar
        '
        If zadnjiProcesiraniParametar <> CurrentParameter.Name Then
            needElements = True
            '
            ' Ako zelimo da trazimo elemente hijerarhije moramo prethodno da trazimo elemente samog levela.
            '
        ElseIf (currentParam.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemTypeMember) AndAlso (forView = ElementFinderView.Hierarchy) AndAlso (Me.elementFinder.LevelElements Is Nothing) Then
            needElements = True
        End If

        Select Case currentParam.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.MdxParameterItemTypeSet, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLevel, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeHierarchy, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralNumeric, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralString, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeLiteralDateTime, _
                QueryParameterItemTypeEnumeration.MdxParameterItemTypeSimpleFunction


                ' As in the handler, these types return early, so the rest of this method only
                ' applies to member and similar parameter types.
                Search(ElementFinderFunction.GetElements, Int32.MaxValue, Nothing, Nothing)
                Return
        End Select

        If currentParam.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemTypeUserQuery Then
            Search(ElementFinderFunction.GetElements, Int32.MaxValue, Nothing, Nothing)

            Return
        End If
        '
        ' Ako se menja tip parametra ili ako je promenjen tip onda parameter se ponovo procesira
        ' U suprotnom se ne procesira, i time se cekira da je vec jednom procesiran
        ' To znaci da taj proces moramo iskljuciti kada menjamo tip ili ako zelimo ponovo da procesiramo parameter


        If (elementFinder.View = ElementFinderView.Level) AndAlso _
           (currentParam.MdxParameterSubstitutionMode <> QueryParameterSubstitutionModeEnumeration.EnumeratedText) AndAlso _
            (currentParam.MdxParameterSubstitutionMode <> QueryParameterSubstitutionModeEnumeration.ManagedMDX) Then
            ' The finder's current View, not forView, decides this early exit.
            zadnjiProcesiraniParametar = CurrentParameter.Name
            Return
        End If

        If currentParam.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.EnumeratedText Then
            Dim prepareFromList As QueryParameterSubstitutionItems = currentParam.MdxParameterSubstitutionList()

            If prepareFromList.Count = 1 Then

                '
                ' Excel Definision
                '

                If currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName.StartsWith("MS EXCEL") Then
                    Dim excelDisplayName As String = currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionDisplayName
                    Dim workingSheet As String = Nothing
                    Dim excelPath As String = currentParam.MdxParameterSubstitutionList(0).MdxSubstitutionKeyName

                    Dim flex As New C1.Win.C1FlexGrid.C1FlexGrid
                    ' The spreadsheet rows fully replace the single marker item, never adding to
                    ' it.
                    prepareFromList = New QueryParameterSubstitutionItems

                    '
                    ' Putanja do Excel fajla moze biti UNC (\\NETWORK\DBs\...) ili lokalna (C:\DBs\...)
                    '

                    If System.IO.File.Exists(excelPath) Then
                        If excelDisplayName.Contains("|") Then
                            Try
                                '
                                ' Privremena verzija kojom zelimo da omogucimo parsiranje "Sheet" listova u Excel fajlu
                                ' referenciran iz DOM-a
                                '
                                workingSheet = excelDisplayName.Split(New Char() {"|"c})(1)
                            Catch ex As Exception
                                Ostalo.E(ex)
                            End Try
                        End If
                        Try
                            flex.LoadExcel(excelPath, workingSheet)
                            ' Only rows 1 and up are read, with column 1 as display name and
                            ' column 2 as key.
                            For row As Integer = 1 To flex.Rows.Count - 1

                                Dim displayName As String = String.Empty
                                Dim keyName As String = String.Empty

                                If (flex(row, 1) Is Nothing) = False Then

                                    displayName = flex(row, 1).ToString
                                End If
                                If (flex(row, 2) Is Nothing) = False Then

                                    keyName = flex(row, 2).ToString
                                End If

                                Dim substitutionItem As New QueryParameterSubstitutionItem(displayName, keyName)

                                prepareFromList.Add(New QueryParameterSubstitutionItem(displayName, keyName))

                            Next
                        Catch ex As Exception
                            Ostalo.E(ex)
                        End Try
                    Else

                        MessageBox.Show(String.Format("Excel file {0} is unavailable.", excelPath))
                    End If
                    flex.Dispose()

                End If

            End If
            elementFinder.SetElements(prepareFromList)
            elementFinder.ShowElements()
            ' The cleared field forces needElements to True on the next call.
            zadnjiProcesiraniParametar = ""
        ElseIf currentParam.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.ManagedMDX Then

            Dim members As IList = currentParam.Parent.Cube.GetMembers(currentParam.QueryParameterSubstitutionMDX.MdxSubstitutionMDX, 0)
            elementFinder.SetElements(members)
            elementFinder.ShowElements()

            zadnjiProcesiraniParametar = ""
        Else
            Select Case forView
                Case ElementFinderView.Hierarchy
                    If needElements = True Then
                        Dim processedHierarchies As New List(Of String)
                        Dim dictHierarchyLevels As New Dictionary(Of String, IHierarchy)
                        ' The hierarchy results are expanded into their levels exactly as in the
                        ' handler, with one pass per distinct hierarchy unique name.
                        Dim result As IList = FindMembers(currentParam, ElementFinderFunction.GetElements, Int32.MaxValue, Nothing)

                        For Each element As Object In result
                            If TypeOf (element) Is IHierarchy Then
                                Dim currentHierarchy As IHierarchy = CType(element, IHierarchy)
                                If processedHierarchies.Contains(currentHierarchy.Heirarchy.UniqueName) = False Then
                                    processedHierarchies.Add(currentHierarchy.Heirarchy.UniqueName)
                                    For Each currentLevel As Level In currentHierarchy.Heirarchy.Levels

                                        dictHierarchyLevels.Add((CType(currentLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject)).UniqueName, CType(currentLevel, IHierarchy))

                                    Next

                                End If
                            End If
                        Next

                        Dim _arrayLevels(dictHierarchyLevels.Count - 1) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy

                        dictHierarchyLevels.Values.CopyTo(_arrayLevels, 0)

                        elementFinder.SetElements(_arrayLevels)
                        elementFinder.ShowElements()
                        zadnjiProcesiraniParametar = CurrentParameter.Name
                    Else
                        elementFinder.ShowElements()
                    End If

                Case ElementFinderView.Level
                    Dim listOfAllChildLevels As IList

                    ' This list is replaced on every call for the level view.
                    listOfAllChildLevels = FindMembers(currentParam, ElementFinderFunction.GetElements, Int32.MaxValue, Nothing)

                    elementFinder.SetElements(listOfAllChildLevels)
                    elementFinder.ShowElements()
                    zadnjiProcesiraniParametar = CurrentParameter.Name

                Case ElementFinderView.OverView

                    Dim availableFunctions As New List(Of String)
                    availableFunctions = GetAvailableFunctions(CurrentQueryParameter.MdxParameterCurrentValue)
                    elementFinder.SetElements(availableFunctions)
                    elementFinder.ShowElements()

                Case Else

            End Select
            ' The current parameter's name is recorded after any view, which is what later keeps
            ' the hierarchy view from rebuilding for the same parameter.
            zadnjiProcesiraniParametar = CurrentParameter.Name
        End If
    End Sub

End Class
