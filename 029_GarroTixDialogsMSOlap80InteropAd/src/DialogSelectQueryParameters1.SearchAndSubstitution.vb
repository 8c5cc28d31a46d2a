' Fills an element finder with candidate OLAP items for the current query parameter and opens an
' editor for string-substitution parameters. Search disables the form and shows a wait cursor,
' then picks candidates by the parameter's item type: members through FindMembers, level property
' values, level properties, levels, dimensions, cubes, hierarchies, databases or named sets. It
' pushes the result into elementFinder, shows it and restores the form. The two FilterList
' overloads keep only items whose unique name equals a substitution key. The replacement button
' sends string-substitution parameters to a popup, whose MDX result is written back to both the
' document parameter and the query parameter.
#If Not CF Then
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Connectors.MSOlap80.Common

Partial Public Class DialogSelectQueryParameters1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Funzione utilizzata per la ricerca in base a diverse funzioni di raggruppamento.
    ''' Restituisce la lista di Levels, Mesures,Dimensions,NamedSets del Cubo corrente.
    ''' E' possibile effettuare anche ricerche solo sul testo ritornando diversi tipi di elementi.
    ''' </summary>
    ''' <param name="func">Funzione di ricerca da utilizzare</param>
    ''' <param name="maxItems">Numero massimi di elementi in output</param>
    ''' <param name="criteria">Testo utilizzato per filtrare (nel caso di ricerche per testo)</param>
    ''' <param name="qparam">Qparam sui quali ricercare, utilizza quello corrente se non specificato</param>
    ''' <returns>Lista di Elementi corrispondenti al criteri richiesti</returns>
    Public Function Search(ByVal func As WinForms.ElementFinderFunction _
                         , ByVal maxItems As Integer _
                         , ByVal criteria As String _
                         , Optional ByVal qparam As QueryParameter = Nothing _
                           ) As List(Of Server.IBaseOlapElement)

        Dim dp As DocumentParameter = CType(Me.binder.Current, DocumentParameter)
        Dim lista As List(Of Server.IBaseOlapElement)
        Dim qp As QueryParameter
        ' When no parameter is passed, the search runs against the parameter currently selected in
        ' the dialog.
        If qparam Is Nothing Then
            qp = Me.CurrentQueryParameter
        Else
            qp = qparam
        End If
        lista = Nothing
        ' The form stays disabled until one of the three exits below; the Catch lets the method
        ' reach the final re-enable even after an error.
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Item types with no case here leave lista as Nothing, and that Nothing is what is
            ' handed to the finder and returned.
            Select Case qp.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.Element, QueryParameterItemTypeEnumeration.Element_List, QueryParameterItemTypeEnumeration.Element_Name
                    lista = Me.FindMembers(qp, func, maxItems, criteria)

                Case QueryParameterItemTypeEnumeration.Member_Property
                    Dim s As String
                    Dim l As Server.Level
                    Dim pn As String
                    ' The property name is taken from the unique name, while the level that owns
                    ' the values comes from a separate level-name field.
                    s = qp.MdxParameterMemberPropertyUniqueName
                    l = qp.Parent.Cube.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
                    pn = ParameterCommonRoutines.GetMemberPropertyNameFromUniqueName(qp.MdxParameterMemberPropertyUniqueName)
                    lista = New List(Of Server.IBaseOlapElement)
                    Dim vals As Strings.StringCollection = l.DistinctLevelPropertyValues(pn, 0)
                    For j As Integer = 0 To vals.Count - 1
                        ' Each distinct value is wrapped in double quotes, so Rome is listed as
                        ' "Rome".
                        vals(j) = Chr(34) & vals(j) & Chr(34)
                    Next
                    ' The quoted strings go to the finder directly, while the caller receives an
                    ' empty list.
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels
                    Me.elementFinder.SetElements(vals)
                    Me.elementFinder.ShowElements()
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    ' Returning here skips the final SetElements(lista), which would replace the
                    ' string values with the empty object list.
                    Return lista
                Case QueryParameterItemTypeEnumeration.Level_Property
                    Dim l As Server.Level
                    Dim vs As New Strings.StringCollection

                    l = qp.Parent.Cube.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
                    lista = New List(Of Server.IBaseOlapElement)
                    For Each lp As Server.LevelProperty In l.LevelProperties
                        lista.Add(lp)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels

                Case QueryParameterItemTypeEnumeration.Level
                    ' In the structured view the levels themselves are listed. In other views a
                    ' clone of the parameter gets lastSelectedLevel as its default value, so
                    ' FindMembers searches that level's members.
                    If Me.elementFinder.View = WinForms.ElementFinderView.OlapStructured Then
                        lista = GetLevelsFromParameter(qp)
                    Else
                        Dim qp1 As QueryParameter
                        Dim i As Integer
                        qp1 = qp.Clone(qp.Parent, qp.MdxParameterName)
                        qp1.MdxParameterDefaultValue = Me.lastSelectedLevel
                        i = 0
                        lista = Me.FindMembers(qp1, func, maxItems, criteria)
                    End If

                Case QueryParameterItemTypeEnumeration.Dimension
                    lista = New List(Of Server.IBaseOlapElement)
                    For Each dd As Server.Dimension In qp.Parent.Cube.Dimensions
                        lista.Add(dd)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels

                Case QueryParameterItemTypeEnumeration.Cube
                    Dim cubes As Server.Cubes
                    Dim d1 As Server.Database = qp.Parent.Database
                    cubes = New Server.Cubes(d1)
                    lista = New List(Of Server.IBaseOlapElement)
                    For Each dd As Server.Cube In qp.Parent.Database.Cubes
                        'Se il nome non inizia per $...
                        If Not (dd.Name.Chars(0) = "$"c) Then
                            cubes.Add(dd)
                            lista.Add(dd)
                        End If
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels

                Case QueryParameterItemTypeEnumeration.Hierarchy
                    Dim s As String
                    Dim d As String
                    s = qp.MdxParameterDefaultValue


                    d = qp.Parent.Cube.GetDimensionUniqueNameFromString(qp.MdxParameterDefaultValue)
                    ' Drops the first and last characters of the dimension unique name, so [Time]
                    ' becomes Time, the key used to index Dimensions.
                    d = d.Substring(1, d.Length - 2)
                    lista = New List(Of Server.IBaseOlapElement)
                    For Each h As Server.Heirarchy In qp.Parent.Cube.Dimensions(d).Heirarchies
                        lista.Add(h)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels

                Case QueryParameterItemTypeEnumeration.Server
                    lista = New List(Of Server.IBaseOlapElement)
                    For Each d As Server.Database In qp.Parent.Server.Databases()
                        lista.Add(d)
                    Next
                    Me.elementFinder.AllowedViews = WinForms.ElementFinderAllowedViews.Levels
                Case QueryParameterItemTypeEnumeration.NamedSet
                    Dim values As List(Of String)
                    lista = New List(Of Server.IBaseOlapElement)
                    values = New List(Of String)
                    For Each nsg As Server.NamedSetGroup In qp.Parent.Cube.DefaultNamedSetGroups
                        For Each ns As Server.NamedSet In nsg.NamedSets
                            Dim i As Integer = 0
                            ' The default value loses its outer characters, so [Top10] is compared
                            ' as Top10. On a match, every set of that group is added and the inner
                            ' loop exits. The outer loop keeps scanning other groups, which can
                            ' add more sets.
                            If qp.MdxParameterDefaultValue.Substring(1, qp.MdxParameterDefaultValue.Length - 2) = ns.Name Then
                                For Each set1 As Server.NamedSet In nsg.NamedSets
                                    lista.Add(set1)
                                    values.Add("[" & set1.Name & "]")
                                Next
                                Exit For
                            End If
                        Next
                    Next
                    ' As with member properties, the finder shows bracketed names rather than
                    ' objects, and the early return keeps them from being overwritten.
                    Me.elementFinder.SetElements(values)
                    Me.elementFinder.ShowElements()
                    Me.Enabled = True
                    Me.Cursor = Cursors.Default
                    Return lista
            End Select
        Catch ex As Exception
            ' After the error is reported, execution continues with whatever lista already holds,
            ' possibly a partly filled list.
            Ostalo.E(ex)
        End Try
        Me.elementFinder.SetElements(lista)
        Me.elementFinder.ShowElements()
        Me.Enabled = True
        Me.Cursor = Cursors.Default
        Return lista

    End Function

    ''' <summary>
    ''' Output order follows the substitution list, not the input. With keys [B],[A] and hierarchies
    ''' [A],[B], the result is [B],[A]. A hierarchy matching several keys appears once per match,
    ''' and unmatched keys add nothing.
    ''' </summary>
    Private Function FilterList(ByVal lista() As Server.IHierarchy _
                                           , ByVal sublist As QueryParameterSubstitutionItems) As Server.IHierarchy()

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim z As Integer = 0
        Dim out As List(Of Server.IHierarchy)

        out = New List(Of Server.IHierarchy)

        For i = 0 To sublist.Count - 1
            For j = 0 To lista.Length - 1
                If lista(j).UniqueName = sublist(i).MdxSubstitutionKeyName Then out.Add(lista(j))
            Next
        Next

        Return out.ToArray
    End Function

    ''' <summary>
    ''' Same matching as the array overload, for the generic element list: key order, one copy per
    ''' match.
    ''' </summary>
    Private Function FilterList(ByVal lista As List(Of Server.IBaseOlapElement) _
                                           , ByVal sublist As QueryParameterSubstitutionItems) As List(Of Server.IBaseOlapElement)

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim z As Integer = 0
        Dim out As List(Of Server.IBaseOlapElement)

        out = New List(Of Server.IBaseOlapElement)

        For i = 0 To sublist.Count - 1
            For j = 0 To lista.Count - 1
                If lista(j).UniqueName = sublist(i).MdxSubstitutionKeyName Then out.Add(lista(j))
            Next
        Next

        Return out
    End Function

    Private Sub btnReplacementDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplacementDialog.Click
        Dim dp As DocumentParameter = Me.CurrentParameter
        Dim qp As QueryParameter = Me.CurrentQueryParameter
        ' Only the StringSubstitution item type opens an editor from this button.
        Select Case qp.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.StringSubstitution
                Me.StringSubstitution(dp, qp)

            Case QueryParameterItemTypeEnumeration.StringCollectionSubstitution
        End Select

    End Sub

    Private Sub StringSubstitution(ByVal dp As DocumentParameter _
                                 , ByVal qp As QueryParameter _
                                   )
        Dim dlg As DialogPopupParamListView
        ' The popup is built around the query parameter and shares this form's image lists so its
        ' icons match.
        dlg = New DialogPopupParamListView(qp)
        dlg.StartPosition = FormStartPosition.CenterParent
        dlg.ImageList16 = Me.ImageList16
        dlg.ImageList16Olap = Me.ImageList16Olap
        dlg.InitialiseControlState()
        dlg.ShowDialog(Me)
        ' Only a confirmed dialog changes anything. The same MDX goes to the document parameter's
        ' current value and the query parameter. The current MDX is then rebuilt so the dialog
        ' reflects the substitution.
        If dlg.DialogOk Then
            dp.Value.CurrentValue = dlg.MdxCommand
            qp.MdxParameterCurrentValue = dlg.MdxCommand
            Me.InitialiseCurrentMdx(Nothing)
        End If
        ' A form shown with ShowDialog is hidden, not disposed, when closed, so it is closed,
        ' detached from this owner and disposed explicitly.
        dlg.Close()
        Me.RemoveOwnedForm(dlg)
        dlg.Dispose()
        dlg = Nothing

    End Sub

End Class
#End If
