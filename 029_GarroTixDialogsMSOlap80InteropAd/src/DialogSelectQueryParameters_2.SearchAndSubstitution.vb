' Search and substitution for the query-parameter dialog. Search looks at the current query
' parameter's item type, gathers the matching OLAP elements (members, levels, properties,
' dimensions, cubes, hierarchies, databases or named sets), shows them in the element finder and
' returns them. FilterList narrows such lists to the substitution items' keys. The replacement
' button opens a substitution dialog for String parameters only, and a confirmed result is written
' to both the document parameter and the query parameter.
Imports GarroTix.Dialogs.MSOlap80.Common.Constants
Imports GarroTix
Imports GarroTix.Utility
Imports GarroTix.Controls
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80.C1Controls.FlexGrid
Imports GarroTix.Dialogs.MSOlap80.Common
Imports GarroTix.Strings
Imports GarroTix.Utility.Messages
Imports GarroTix.Utility.Documents.Parameters

Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.MdxEditorControl

Partial Public Class DialogSelectQueryParameters_2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Variables"
#End Region

#Region "Properties"

#End Region


    ''' <summary>
    ''' Returns the elements it shows in elementFinder. The property-value and named-set branches
    ''' instead show strings and return early, the first with an empty list. func, maxItems and
    ''' criteria are used only by the member searches.
    ''' </summary>
    Public Function Search(ByVal func As GarroTix.WinForms.ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String, Optional ByVal qparam As QueryParameter = Nothing) As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)

        Dim Dp As DocumentParameter
        Dp = CType(binder.Current, DocumentParameter)

        Dim cQp As QueryParameter
        ' An explicit qparam lets a caller search for a parameter other than the one selected in
        ' the dialog.
        If (qparam Is Nothing) Then
            cQp = CurrentQueryParameter
        Else
            cQp = qparam
        End If

        Dim items As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = Nothing
        ' The form stays disabled with a wait cursor while elements load. Each exit path,
        ' including both early returns and the tail after the Try, turns it back on.
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try

            Select Case cQp.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.Member, QueryParameterItemTypeEnumeration.Members, QueryParameterItemTypeEnumeration.AllMember
                    items = FindMembers(cQp, func, maxItems, criteria)
                Case QueryParameterItemTypeEnumeration.LevelMemberPropertyValue
                    Dim levelName As String = cQp.MdxParameterMemberPropertyUniqueName
                    Dim Lev As Level = cQp.Parent.Cube.GetLevelFromString(cQp.MdxParameterMemberPropertyLevelName)
                    Dim propName As String = ParameterCommonRoutines.GetMemberPropertyNameFromUniqueName(cQp.MdxParameterMemberPropertyUniqueName)
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    ' Each distinct value of the named member property on the level is returned as
                    ' a string, not as an OLAP element.
                    Dim strColl As StringCollection = Lev.DistinctLevelPropertyValues(propName, 0)
                    ' Each value is wrapped in double quotes in place. For example, Red becomes
                    ' "Red" before the strings are handed to the finder.
                    For x As Integer = 0 To strColl.Count - 1
                        strColl(x) = """" + strColl.Item(x) + """"
                    Next x
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                    Me.elementFinder.SetElements(strColl)
                    Me.elementFinder.ShowElements()
                    ' This branch returns before the common tail, so it must re-enable the form
                    ' and reset the cursor itself.
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Return items

                Case QueryParameterItemTypeEnumeration.MemberProperty
                    Dim Lev As Level = cQp.Parent.Cube.GetLevelFromString(cQp.MdxParameterMemberPropertyLevelName)
                    Dim strColl As New StringCollection
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    For Each prope As LevelProperty In Lev.LevelProperties
                        items.Add(prope)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                Case QueryParameterItemTypeEnumeration.Level
                    ' The Classic view lists the parameter's levels. Other views search members
                    ' instead, using a clone whose default value is lastSelectedLevel, so cQp
                    ' itself is not changed.
                    If (Me.elementFinder.View = WinForms.ElementFinderView.Classic) Then
                        items = GetLevelsFromParameter(cQp) 'filtriraj
                    Else
                        Dim q As QueryParameter = cQp.Clone(cQp.Parent, cQp.MdxParameterName)
                        q.MdxParameterDefaultValue = Me.lastSelectedLevel
                        Dim len As Integer = 0
                        items = FindMembers(q, func, maxItems, criteria)
                    End If
                Case QueryParameterItemTypeEnumeration.Dimension
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    For Each dimX As Dimension In cQp.Parent.Cube.Dimensions
                        items.Add(dimX)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                Case QueryParameterItemTypeEnumeration.Cube

                    Dim cubes As New Cubes(cQp.Parent.Database)
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    For Each cub As Cube In cQp.Parent.Database.Cubes
                        ' Cubes whose name begins with "$" are left out. An empty name would make
                        ' Name(0) throw, and the Catch below would handle it.
                        If (cub.Name(0) <> "$"c) Then   'nemoj dodavati kubove koji počinju sa $
                            cubes.Add(cub)
                            items.Add(cub)
                        End If
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                Case QueryParameterItemTypeEnumeration.HeirarchiesOfDimension
                    Dim defaultDimension As String = cQp.MdxParameterDefaultValue
                    Dim dimName As String = cQp.Parent.Cube.GetDimensionUniqueNameFromString(cQp.MdxParameterDefaultValue)
                    ' The first and last characters of the unique name are stripped before it is
                    ' used as a key into Dimensions. For example, "[Time]" becomes "Time".
                    dimName = dimName.Substring(1, dimName.Length - 2)
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    For Each h As Heirarchy In cQp.Parent.Cube.Dimensions(dimName).Heirarchies
                        items.Add(h)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                Case QueryParameterItemTypeEnumeration.Server
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    For Each db As Database In cQp.Parent.Server.Databases
                        items.Add(db)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Attributes
                Case QueryParameterItemTypeEnumeration.NamedSet
                    items = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    Dim ns As New List(Of String)
                    For Each nsg As NamedSetGroup In cQp.Parent.Cube.DefaultNamedSetGroups
                        For Each nset As NamedSet In nsg.NamedSets
                            Dim cnt As Integer = 0
                            ' The default value is stripped of its first and last characters and
                            ' compared with each set name. On a match, every set of that group is
                            ' added and the inner loop exits, but later groups are still checked.
                            If cQp.MdxParameterDefaultValue.Substring(1, cQp.MdxParameterDefaultValue.Length - 2) = nset.Name Then
                                For Each nx As NamedSet In nsg.NamedSets
                                    items.Add(nx)
                                    ' The finder receives bracketed names, so a set named Top10 is
                                    ' shown as [Top10].
                                    ns.Add("[" + nx.Name + "]")

                                Next
                                Exit For
                            End If
                        Next
                    Next
                    Me.elementFinder.SetElements(ns)
                    Me.elementFinder.ShowElements()
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Return items
            End Select

        Catch ex As Exception
            ' After the exception is handled, control falls through to the common tail, so the
            ' form is re-enabled even on failure. items may then be Nothing or partly filled.
            Ostalo.E(ex)
        End Try

        ' Item types with no Case here, such as String or Set, leave items as Nothing, and that is
        ' what the finder receives and Search returns.
        Me.elementFinder.SetElements(items)
        Me.elementFinder.ShowElements()
        Me.Enabled = True
        Me.Cursor = Cursors.Default

        Return items
    End Function


    ''' <summary>
    ''' Keeps the hierarchies whose UniqueName equals some substitution item's
    ''' MdxSubstitutionKeyName. The result follows the substitution order: keys B, A against [A, B,
    ''' C] give [B, A]. An empty substitution list gives an empty array, and a key listed twice adds
    ''' its match twice.
    ''' </summary>
    Private Function FilterList(ByVal lista() As IHierarchy, ByVal sublist As QueryParameterSubstitutionItems) As IHierarchy()
        Dim cx1 As Integer = 0
        Dim cx2 As Integer = 0
        Dim cx3 As Integer = 0
        Dim retlist As New List(Of IHierarchy)
        For cx2 = 0 To sublist.Count - 1
            For cx3 = 0 To lista.Length - 1
                If (lista(cx3).UniqueName = sublist(cx2).MdxSubstitutionKeyName) Then
                    retlist.Add(lista(cx3))
                End If
            Next
        Next
        Return retlist.ToArray
    End Function

    ''' <summary>
    ''' This overload does the same for a list of OLAP elements. It matches on UniqueName, and the
    ''' result follows the substitution item order.
    ''' </summary>
    Private Function FilterList(ByVal lista As List(Of IBaseOlapElement), ByVal sublist As QueryParameterSubstitutionItems) As List(Of IBaseOlapElement)
        Dim cx1 As Integer = 0
        Dim cx2 As Integer = 0
        Dim cx3 As Integer = 0
        Dim retlist As New List(Of IBaseOlapElement)
        For cx2 = 0 To sublist.Count - 1
            For cx3 = 0 To lista.Count - 1
                If (lista.Item(cx3).UniqueName = sublist(cx2).MdxSubstitutionKeyName) Then
                    retlist.Add(lista(cx3))
                End If
            Next
        Next
        Return retlist
    End Function


    Private Sub btnReplacementDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplacementDialog.Click


        Dim dp As DocumentParameter = CurrentParameter
        Dim qp As QueryParameter = CurrentQueryParameter

        Dim mipt As QueryParameterItemTypeEnumeration = qp.MdxParameterItemType
        ' Only String parameters open the substitution dialog. Set and every other item type do
        ' nothing here.
        If (mipt = QueryParameterItemTypeEnumeration.String) Then
            StringSubstitution(dp, qp)
        ElseIf (mipt = QueryParameterItemTypeEnumeration.Set) Then
            'ne radi se o Setu u ovom dijalogu jer se setovi definiraju u Query Designeru,
            'u ovom dijalogu se definiraju zamjene za puno ime dimenzije (ili level, property, numeric)
        End If


    End Sub

    Private Sub StringSubstitution(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)

        ' The substitution dialog is built for this query parameter and shares this form's image
        ' lists. It is shown modally, centred on this form.
        Dim dlgSubstitution As New DialogPopupParamListView(qp)
        dlgSubstitution.StartPosition = FormStartPosition.CenterParent
        dlgSubstitution.ImageList16 = Me.ImageList16
        dlgSubstitution.ImageList16Olap = Me.ImageList16Olap
        dlgSubstitution.InitialiseControlState()
        dlgSubstitution.ShowDialog(Me)

        ' On OK, the dialog's MdxCommand becomes the current value of both the document parameter
        ' and the query parameter, so the two stay in step, and then the current MDX is
        ' reinitialised.
        If (dlgSubstitution.DialogOk = True) Then
            'postavi vrijednost
            dp.Value.CurrentValue = dlgSubstitution.MdxCommand
            qp.MdxParameterCurrentValue = dlgSubstitution.MdxCommand
            Me.InitialiseCurrentMdx(Nothing)
        End If

        ' The dialog is closed, removed from this form's owned forms and disposed whether or not
        ' it was confirmed.
        dlgSubstitution.Close()
        Me.RemoveOwnedForm(dlgSubstitution)
        dlgSubstitution.Dispose()
        dlgSubstitution = Nothing

    End Sub


End Class
