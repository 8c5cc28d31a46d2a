' Searches and lists the OLAP elements a query parameter can take, and applies string
' substitutions chosen in a child dialog, as part of the query parameters dialog class. Search
' picks a source by the parameter's item type: members through FindMembers, levels, level
' properties, dimensions, cubes, hierarchies, databases or named sets. It loads the result into
' the element finder control, keeping the form disabled with a wait cursor meanwhile. Two branches
' feed the finder plain strings and return early, while all others fall through to a shared tail
' that loads the returned element list. FilterList narrows a list to the elements named by
' substitution items, and the replacement button writes the child dialog's MDX back into both the
' document and the query parameter.
Imports System.Windows.Forms
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Strings
Imports GarroTix.WinForms

Partial Public Class DialogSelectQueryParameters2
    Inherits Global.GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Returns the element objects found for the parameter; when qparam is omitted the dialog's
    ''' current query parameter is used. An item type matched by no branch leaves the result
    ''' Nothing, which is still passed to the finder and returned.
    ''' </summary>
    Public Function Search(ByVal func As WinForms.ElementFinderFunction, ByVal maxItems As Integer, _
                           ByVal criteria As String, Optional ByVal qparam As QueryParameter = Nothing) As List(Of IBaseOlapElement)

        Dim dp As DocumentParameter = CType(binder.Current, DocumentParameter)
        Dim returnList As List(Of IBaseOlapElement) = Nothing
        Dim qp As QueryParameter

        If qparam Is Nothing Then
            qp = Me.CurrentQueryParameter
        Else
            qp = qparam
        End If

        ' Stays disabled until the exit paths below restore Enabled and the default cursor; the
        ' two early returns do this themselves, every other path through the shared tail.
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try
            'Read the new elements pertaining to this query parameter
            Select Case qp.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.AllDimensionMembers, QueryParameterItemTypeEnumeration.FilterByIsLevelMemberList, _
                   QueryParameterItemTypeEnumeration.FilterByIsMemberList
                    returnList = FindMembers(qp, func, maxItems, criteria)

                Case QueryParameterItemTypeEnumeration.MemberPropertyIdentifier
                    Dim mpUniqueName As String = qp.MdxParameterMemberPropertyUniqueName

                    Dim lev As Level = qp.Parent.Cube.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
                    Dim mpn As String = ParameterCommonRoutines.GetMemberPropertyNameFromUniqueName(qp.MdxParameterMemberPropertyUniqueName)


                    returnList = New List(Of IBaseOlapElement)

                    ' Distinct values of the named property across the level, each then wrapped in
                    ' double quotes, so a value North is listed as "North".
                    Dim memberNodeList As StringCollection = lev.DistinctLevelPropertyValues(mpn, 0)

                    For index As Integer = 0 To memberNodeList.Count - 1
                        memberNodeList(index) = Chr(34) & memberNodeList(index) & Chr(34)
                    Next

                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter
                    Me.elementFinder.SetElements(memberNodeList)
                    Me.elementFinder.ShowElements()

                    ' Returns early with the empty element list so the shared tail does not
                    ' replace the quoted strings in the finder with it.
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Return returnList

                ' Lists the level's properties themselves as elements, not their values.
                Case QueryParameterItemTypeEnumeration.PossibleLevelMembersIncludingMemberProperty

                    Dim lev As Level = qp.Parent.Cube.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)

                    Dim stringList As New StringCollection()

                    returnList = New List(Of IBaseOlapElement)

                    For Each lp As LevelProperty In lev.LevelProperties
                        returnList.Add(lp)
                    Next

                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter

                Case QueryParameterItemTypeEnumeration.LevelsCombo
                    If Me.elementFinder.View = WinForms.ElementFinderView.Filter Then  'in cache allora elabora
                        returnList = GetLevelsFromParameter(qp)

                    Else
                        ' Works on a clone whose default value is the last selected level, so
                        ' FindMembers searches from that level while the original parameter keeps
                        ' its own default.
                        Dim ncp As QueryParameter = qp.Clone(qp.Parent, qp.MdxParameterName)
                        ncp.MdxParameterDefaultValue = lastSelectedLevel
                        Dim tmpi As Integer = 0
                        returnList = FindMembers(ncp, func, maxItems, criteria) 'popolare il controllo cercaelementi
                    End If

                Case QueryParameterItemTypeEnumeration.ListOfDimensions
                    returnList = New List(Of IBaseOlapElement)
                    For Each dim1 As Dimension In qp.Parent.Cube.Dimensions
                        returnList.Add(dim1)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter

                Case QueryParameterItemTypeEnumeration.ListOfCubes
                    Dim sp As Cubes = New Cubes(qp.Parent.Database)
                    returnList = New List(Of IBaseOlapElement)
                    For Each c1 As Cube In qp.Parent.Database.Cubes
                        ' Cubes whose name starts with a dollar sign are left out of the list.
                        If c1.Name.Chars(0) <> "$"c Then
                            sp.Add(c1)
                            returnList.Add(c1)
                        End If
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter

                Case QueryParameterItemTypeEnumeration.HierarchiesForCurrentDimension
                    Dim dn As String = qp.MdxParameterDefaultValue
                    Dim ddn As String = qp.Parent.Cube.GetDimensionUniqueNameFromString(qp.MdxParameterDefaultValue)
                    ' Drops the first and last characters of the unique name, so "[Time]" becomes
                    ' "Time", the form used here to index the cube's Dimensions.
                    ddn = ddn.Substring(1, ddn.Length - 2)
                    returnList = New List(Of IBaseOlapElement)
                    For Each h As Heirarchy In qp.Parent.Cube.Dimensions(ddn).Heirarchies
                        returnList.Add(h)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter

                Case QueryParameterItemTypeEnumeration.ListOfServerNames
                    returnList = New List(Of IBaseOlapElement)
                    For Each d As Database In qp.Parent.Server.Databases
                        returnList.Add(d)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Filter

                Case QueryParameterItemTypeEnumeration.NamedSetList

                    returnList = New List(Of IBaseOlapElement)
                    Dim namedSetsCollection As New List(Of String)
                    For Each nsg As NamedSetGroup In qp.Parent.Cube.DefaultNamedSetGroups
                        For Each ns As NamedSet In nsg.NamedSets
                            Dim tmpcount As Integer = 0
                            ' The default value with its first and last characters removed is
                            ' compared to each set name, so "[Top Ten]" matches a set named Top
                            ' Ten. On a match every set of the same group is listed, both as an
                            ' object and as a bracketed name.
                            If qp.MdxParameterDefaultValue.Substring(1, qp.MdxParameterDefaultValue.Length - 2) = ns.Name Then
                                'HO TROVATO LA NAMED SET CORRETTA.
                                'AGGIUNGI TUTTE LE NAMED SET NELL'ARRAY
                                For Each ns2 As NamedSet In nsg.NamedSets
                                    returnList.Add(ns2)
                                    namedSetsCollection.Add("[" & ns2.Name & "]")
                                Next

                                ' Leaves only the inner loop; later groups are still scanned, so
                                ' another group holding a set of that name would add its sets too.
                                Exit For

                            End If
                        Next
                    Next
                    ' The finder gets the bracketed names while the caller gets the NamedSet
                    ' objects, hence the early return past the shared tail.
                    Me.elementFinder.SetElements(namedSetsCollection)
                    Me.elementFinder.ShowElements()
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Return returnList

            End Select

        Catch ex As Exception
            ' Errors are handed to Ostalo.E and not rethrown; whatever returnList held so far
            ' still reaches the finder and the caller.
            Ostalo.E(ex)
        End Try

        Me.elementFinder.SetElements(returnList)
        Me.elementFinder.ShowElements()
        Me.Enabled = True
        Me.Cursor = Cursors.Default
        Return returnList
    End Function

#Region "Gestione delle liste intermedie"
    ''' <summary>
    ''' Keeps the hierarchies whose unique name equals a substitution key. Output follows the order
    ''' of the substitution items, not of lista, and an element is added once per matching key, so
    ''' repeated keys give repeated entries; an empty substitution list gives an empty array.
    ''' </summary>
    Private Function FilterList(ByVal lista() As IHierarchy, _
                                ByVal sublist As QueryParameterSubstitutionItems) As IHierarchy()

        Dim kj, j, k As Integer
        Dim arr As New List(Of IHierarchy)

        For j = 0 To sublist.Count - 1
            For k = 0 To lista.Length - 1
                If lista(k).UniqueName = sublist.Item(j).MdxSubstitutionKeyName Then
                    arr.Add(lista(k))
                End If
            Next
        Next

        Return arr.ToArray
    End Function

    ''' <summary>
    ''' Same matching and ordering as the array overload, applied to a list of elements and
    ''' returning a new list.
    ''' </summary>
    Private Function FilterList(ByVal lista As List(Of IBaseOlapElement), _
                                ByVal sublist As QueryParameterSubstitutionItems) As List(Of IBaseOlapElement)

        Dim kj, j, k As Integer
        Dim arr As New List(Of IBaseOlapElement)

        For j = 0 To sublist.Count - 1
            For k = 0 To lista.Count - 1
                If lista(k).UniqueName = sublist.Item(j).MdxSubstitutionKeyName Then
                    arr.Add(lista(k))
                End If
            Next
        Next

        Return arr
    End Function

#End Region

#Region "ParameterSubstitution"

    Private Sub btnReplacementDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplacementDialog.Click

        Dim dp As DocumentParameter = Me.CurrentParameter
        Dim qp As QueryParameter = Me.CurrentQueryParameter

        ' Only string substitution opens a dialog here; other item types leave the parameter
        ' unchanged.
        Select Case qp.MdxParameterItemType

            Case QueryParameterItemTypeEnumeration.StringSubstitution
                StringSubstitution(dp, qp)

            Case QueryParameterItemTypeEnumeration.SetSubstitution

        End Select

    End Sub

    ''' <summary>
    ''' Shows the parameter list dialog modally, centered over this form and sharing this form's
    ''' image lists.
    ''' </summary>
    Private Sub StringSubstitution(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)

        Dim dialog As New DialogPopupParamListView(qp)
        dialog.StartPosition = FormStartPosition.CenterParent
        dialog.ImageList16 = Me.ImageList16
        dialog.ImageList16Olap = Me.ImageList16Olap
        dialog.InitialiseControlState()
        dialog.ShowDialog(Me)

        ' On OK the dialog's MDX becomes the current value of both the document parameter and the
        ' query parameter, keeping the two in step, and the current MDX is then rebuilt.
        If dialog.DialogOk = True Then
            dp.Value.CurrentValue = dialog.MdxCommand
            qp.MdxParameterCurrentValue = dialog.MdxCommand
            Me.InitialiseCurrentMdx(Nothing)
        End If

        ' The dialog is closed, detached from this form's owned forms and disposed whether or not
        ' OK was pressed.
        dialog.Close()
        Me.RemoveOwnedForm(dialog)
        dialog.Dispose()
        dialog = Nothing

    End Sub

#End Region

End Class
