' Relays table-operation state between this grid source and the parent form's current editor, and
' turns a drill-down menu click into a new MDX query that is then executed. The interface members
' read and write the base MDX and the packed operations list on the editor, returning False or an
' empty string instead of throwing when the parent form is not a FormQueryResultsSource. The
' drill-down handler picks a query context, reads the clicked level and its owning member from the
' menu tree, and either hands the request to designer mode or builds insert-dimension MDX for the
' member's axis. It records a QueryHistory entry, may layer table operations on top, and passes
' the result to LetsExecute. The field TableOperationsBaseMDX links calls: the base saved at the
' end of one drill-down is the query the next one rebuilds its context from.
Option Explicit On
Option Strict On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.CellRange


Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Utility.ToDataTable

Imports GarroTix.Forms.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd

  Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "IQueryGridSyle"

    ''' <summary>
    ''' Stores the base MDX on the parent form's current editor, reporting False rather than
    ''' throwing when there is no parent form, it is another form type, or the editor is missing.
    ''' </summary>
    Public Function TableOperationsMDX_Set(ByVal newMDX As String) As Boolean Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.TableOperationsMDX_Set
      Try
        ' A failed cast or a null ParentForm or CurrentEditor lands in the Catch, so nothing is
        ' written.
        CType(Me.ParentForm, FormQueryResultsSource).CurrentEditor.TableOperationsBaseMDX = newMDX
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function

    ''' <summary>
    ''' Reads the base MDX back from the same editor property that TableOperationsMDX_Set writes.
    ''' </summary>
    Public Function TableOperationsMDX_Get() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.TableOperationsMDX_Get
      ' Stays empty when the parent form or its editor cannot be reached, so callers never receive
      ' Nothing because of a failed lookup.
      Dim _result As String = ""
      Try
        _result = CType(Me.ParentForm, FormQueryResultsSource).CurrentEditor.TableOperationsBaseMDX
      Catch ex As Exception

      End Try
      Return _result
    End Function

    ''' <summary>
    ''' Joins the operations into one string and, when the parent form is a FormQueryResultsSource,
    ''' also stores it on that form's current editor. An empty list gives an empty string.
    ''' </summary>
    Public Function TableOperationsList_Pack(ByRef tableListOperations As System.Collections.Generic.List(Of String)) As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.TableOperationsList_Pack
      Dim _list As New System.Collections.Generic.List(Of String)
      Dim allstring As String = ""
      For Each _st As String In tableListOperations
        ' The separator is appended after every item, the last one included, so the joined string
        ' always ends with one separator.
        allstring += _st + TableOperation_Separator
      Next
      ' The final 10 characters are cut off. A joined string of 10 characters or fewer is kept
      ' whole, with its trailing separator.
      If allstring.Length > 10 Then
        allstring = allstring.Substring(0, allstring.Length - 10)
      End If

      ' Checks the form by its Name string, not its type, so another form class with that name
      ' would pass and then fail in the CType.
      If Not Me.ParentForm Is Nothing AndAlso Me.ParentForm.Name = "FormQueryResultsSource" Then
        CType(Me.ParentForm, FormQueryResultsSource).CurrentEditor.TableOperationsListPacked = allstring
      End If

      Return allstring
    End Function
#End Region

#Region "InternalDrillDownNextLevel"

    ''' <summary>
    ''' Handles the level items of the drill-down context menu. The item's Tag holds the target
    ''' Server.Level, and its owner item, or the owner's owner, holds the member the drill starts
    ''' from.
    ''' </summary>
    Protected Friend Overridable Sub OnMenuInternalDrillDownNextLevel(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim reMDXIsNeeded As Boolean = False
      Dim myMdx As String = ""
      Dim insertClause As String = ""


      ' Defaults to the current result context. It is replaced below only when table operations
      ' have already changed the running query.
      Dim myQueryContext As QueryTableResult = QueryTableResult
      ' With operations applied, the current context reflects the query with summary rows and
      ' columns added. Rebuilding from the saved base MDX lets the drill work on the plain query.
      If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(TableOperationsBaseMDX) Then
        'Prishlos peresozdat queryContext s ukazannimi cubes
        Dim ee As String = TableOperationsBaseMDX
        Dim NewCube As Server.Cube = QueryTableResult.SelectedCube
        ' The rebuilt context keeps the cube and the row and column hierarchies of the current
        ' result, so the axis lookups below still find them.
        Dim newQueryContext As New QueryTableResult(NewCube, ee, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies)
        newQueryContext.TableOperationsList = QueryTableResult.TableOperationsList
        newQueryContext.DisplayMode = QueryTableResult.DisplayMode


        Try
          For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
            ' Measures whose captions contain the sum or average markers are skipped, so a measure
            ' named "Sales SUM" stays out of the rebuilt context. Any exception while copying
            ' leaves the context with only the measures copied so far.
            If qm.MeasureCaption.Contains(SUMA_STRING) OrElse qm.MeasureCaption.Contains(AVG_STRING) Then
            Else
              newQueryContext.QueryMeasures.Add(qm)
            End If
          Next
        Catch exm As Exception

        End Try
        myQueryContext = newQueryContext
      End If

      Try

        If sender Is Nothing Then Exit Sub
        ' Exact type checks are used, so a control derived from ToolStripMenuItem or a Tag derived
        ' from Server.Level is rejected. These guards leave the method without executing anything.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If itm Is Nothing Then Exit Sub
        If itm.Tag Is Nothing Then Exit Sub
        If itm.Tag.GetType IsNot GetType(Server.Level) Then Exit Sub   '' Level

        If itm.OwnerItem Is Nothing Then Exit Sub
        If itm.OwnerItem.Tag Is Nothing Then Exit Sub

        Dim el As Server.Level = CType(itm.Tag, Server.Level)

        Dim selectDescendants As Boolean = False
        Dim selectHierarchy As Boolean = False
        Dim itemtextval As String = "(-) "
        ' The item text prefix chooses the mode. "(+)" turns on descendants, "(H)" turns on
        ' hierarchy mode, and any other text keeps both off and labels the history entry "(-) ".
        If itm.Text.StartsWith("(+)") Then selectDescendants = True : itemtextval = "(+) " Else If itm.Text.StartsWith("(H)") Then selectDescendants = False : itemtextval = "(H) " : selectHierarchy = True

        Dim dimensionname As String = ""
        Dim uniq As String = ""

        ' Only works out the member's unique name and its axis as "Row" or "Col" for designer
        ' mode. An axis index that is neither row nor column leaves dimensionname empty.
        Select Case itm.OwnerItem.Tag.GetType
          Case GetType(QueryTableParserMember)
            Dim tpm As QueryTableParserMember = CType(itm.OwnerItem.Tag, QueryTableParserMember)
            uniq = tpm.UniqueName
            Select Case tpm.TableAxisIndex
              Case QueryContext.TableAxisIndexEnum.ROW_INDEX : dimensionname = "Row"
              Case QueryContext.TableAxisIndexEnum.COL_INDEX : dimensionname = "Col"
            End Select
          Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
            Dim tpm As Microsoft.AnalysisServices.AdomdClient.Member = CType(itm.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
            uniq = tpm.UniqueName
            Select Case Me.GetTableAxisIndex(tpm)
              Case QueryContext.TableAxisIndexEnum.ROW_INDEX : dimensionname = "Row"
              Case QueryContext.TableAxisIndexEnum.COL_INDEX : dimensionname = "Col"
            End Select
          ' When the owner item's Tag is neither member type, the member is looked for one menu
          ' level higher.
          Case Else
            If Not itm.OwnerItem.OwnerItem Is Nothing Then
              Select Case itm.OwnerItem.OwnerItem.Tag.GetType
                Case GetType(QueryTableParserMember)
                  Dim tpm As QueryTableParserMember = CType(itm.OwnerItem.OwnerItem.Tag, QueryTableParserMember)
                  uniq = tpm.UniqueName
                  Select Case tpm.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.ROW_INDEX : dimensionname = "Row"
                    Case QueryContext.TableAxisIndexEnum.COL_INDEX : dimensionname = "Col"
                  End Select
                Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                  Dim tpm As Microsoft.AnalysisServices.AdomdClient.Member = CType(itm.OwnerItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                  uniq = tpm.UniqueName
                  Select Case Me.GetTableAxisIndex(tpm)
                    Case QueryContext.TableAxisIndexEnum.ROW_INDEX : dimensionname = "Row"
                    Case QueryContext.TableAxisIndexEnum.COL_INDEX : dimensionname = "Col"
                  End Select
              End Select
            End If
        End Select

        ' In designer mode the drill is only forwarded as a "DDLevel" command, and no MDX is built
        ' or run here.
        CheckForDesigner()
        If IsItDesigner Then
          Try
            ' The flag is cleared before the call, so it stays false even when
            ' DesignerCommandClick throws.
            IsItDesigner = False
            ' Sends the literal "10", with "H" added in hierarchy mode, so a hierarchy click
            ' passes "10H".
            DesignerCommandClick(sender, Nothing, "DDLevel", selectDescendants, uniq, el, "10" & If(selectHierarchy, "H", ""), dimensionname, Nothing, Nothing)
          Catch exd As Exception
            Orion.Utility.E(exd)
          End Try
          Exit Sub
        End If

        ' Repeats the tag dispatch above, this time to build the MDX. The member type decides how
        ' the axis hierarchy list is gathered.
        Select Case itm.OwnerItem.Tag.GetType
          Case GetType(QueryTableParserMember)

            Dim tpm As QueryTableParserMember = CType(itm.OwnerItem.Tag, QueryTableParserMember)

            If Not mvarQueryInternalBase Is Nothing Then : mvarQueryInternalBase = Nothing : End If
            ' Each click replaces the pending history entry with a new drill-down-next-level entry
            ' under the same history parent.
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillDown_NextLevel)
            mvarQueryInternalBase.ShortName = el.Caption
            mvarQueryInternalBase.ItemUniqueName = el.UniqueName
            ' For a "(+)" click on level Month this gives "DD (+) " followed by the localized
            ' level word and "(Month)".
            mvarQueryInternalBase.FriendlyName = "DD " & itemtextval & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & el.Caption & ")"

            Select Case tpm.TableAxisIndex
              Case QueryContext.TableAxisIndexEnum.ROW_INDEX
                Dim cps As New Strings.CPStrings
                myQueryContext.ExtractRowDimensions(cps, True)
                ' Lists the axis hierarchies with ExtractRowDimensions, then builds the descendant
                ' clause from the member's hierarchy, the target level, the member and the count
                ' of those hierarchies. GetInsertDimensionMdx puts that clause on the row axis in
                ' place of the member's hierarchy.
                insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ROW_INDEX).GetDescendantLevelString(tpm.HierarchyUniqueName, el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                myMdx = myQueryContext.GetInsertDimensionMdx(tpm.Level.Heirarchy, cps, insertClause, "", QueryContext.TableAxisIndexEnum.ROW_INDEX, True, True)
              Case QueryContext.TableAxisIndexEnum.COL_INDEX
                Dim cps As New Strings.CPStrings
                myQueryContext.ExtractColumnDimensions(cps, True)
                insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.COL_INDEX).GetDescendantLevelString(tpm.HierarchyUniqueName, el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                myMdx = myQueryContext.GetInsertDimensionMdx(tpm.Level.Heirarchy, cps, insertClause, "", QueryContext.TableAxisIndexEnum.COL_INDEX, True, True)
            End Select

          Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
            Dim tpm As Microsoft.AnalysisServices.AdomdClient.Member = CType(itm.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
            If Not mvarQueryInternalBase Is Nothing Then : mvarQueryInternalBase = Nothing : End If
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillDown_NextLevel)
            mvarQueryInternalBase.ShortName = el.Caption
            mvarQueryInternalBase.ItemUniqueName = el.UniqueName
            mvarQueryInternalBase.FriendlyName = "DD " & itemtextval & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & el.Caption & " )"


            ' An ADOMD member carries no axis of its own, so GetTableAxisIndex resolves it, and
            ' its hierarchy unique name comes from mvarCurrentCube.
            Select Case Me.GetTableAxisIndex(tpm)
              Case QueryContext.TableAxisIndexEnum.ROW_INDEX
                ' A missing or empty hierarchy list only leaves the Select, so myMdx stays empty.
                If myQueryContext.CPRowQueryHierarchies Is Nothing Then Exit Select
                If myQueryContext.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                Dim cps As New Strings.CPStrings
                For Each hr As Server.Heirarchy In myQueryContext.CPRowQueryHierarchies
                  cps.Add(hr.UniqueName)
                Next
                ' The hierarchy names are taken directly from CPRowQueryHierarchies here, not from
                ' ExtractRowDimensions as in the parser-member branch.
                insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ROW_INDEX).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm), el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                ' The parent hierarchy's unique name is also the key used to fetch that Heirarchy
                ' from the row hierarchy collection.
                myMdx = myQueryContext.GetInsertDimensionMdx(myQueryContext.CPRowQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm)), cps, insertClause, "", QueryContext.TableAxisIndexEnum.ROW_INDEX, True, True)
              Case QueryContext.TableAxisIndexEnum.COL_INDEX
                If myQueryContext.CPColumnQueryHierarchies Is Nothing Then Exit Select
                If myQueryContext.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                Dim cps As New Strings.CPStrings
                For Each hr As Server.Heirarchy In myQueryContext.CPColumnQueryHierarchies
                  cps.Add(hr.UniqueName)
                Next
                insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.COL_INDEX).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm), el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                myMdx = myQueryContext.GetInsertDimensionMdx(myQueryContext.CPColumnQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm)), cps, insertClause, "", QueryContext.TableAxisIndexEnum.COL_INDEX, True, True)
            End Select

          ' Same building as above, but the member is taken from the owner's owner item.
          Case Else
            If Not itm.OwnerItem.OwnerItem Is Nothing Then
              ' Next level on dimension member
              Select Case itm.OwnerItem.OwnerItem.Tag.GetType
                Case GetType(QueryTableParserMember)

                  Dim tpm As QueryTableParserMember = CType(itm.OwnerItem.OwnerItem.Tag, QueryTableParserMember)

                  If Not mvarQueryInternalBase Is Nothing Then : mvarQueryInternalBase = Nothing : End If
                  mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillDown_NextLevel)
                  mvarQueryInternalBase.ShortName = el.Caption
                  mvarQueryInternalBase.ItemUniqueName = el.UniqueName
                  mvarQueryInternalBase.FriendlyName = "DD " & itemtextval & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & el.Caption & ")"

                  Select Case tpm.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.ROW_INDEX
                      Dim cps As New Strings.CPStrings
                      myQueryContext.ExtractRowDimensions(cps, True)
                      insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ROW_INDEX).GetDescendantLevelString(tpm.HierarchyUniqueName, el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                      myMdx = myQueryContext.GetInsertDimensionMdx(tpm.Level.Heirarchy, cps, insertClause, "", QueryContext.TableAxisIndexEnum.ROW_INDEX, True, True)
                    Case QueryContext.TableAxisIndexEnum.COL_INDEX
                      Dim cps As New Strings.CPStrings
                      myQueryContext.ExtractColumnDimensions(cps, True)
                      insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.COL_INDEX).GetDescendantLevelString(tpm.HierarchyUniqueName, el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                      myMdx = myQueryContext.GetInsertDimensionMdx(tpm.Level.Heirarchy, cps, insertClause, "", QueryContext.TableAxisIndexEnum.COL_INDEX, True, True)
                  End Select

                Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                  Dim tpm As Microsoft.AnalysisServices.AdomdClient.Member = CType(itm.OwnerItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                  If Not mvarQueryInternalBase Is Nothing Then : mvarQueryInternalBase = Nothing : End If
                  mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillDown_NextLevel)
                  mvarQueryInternalBase.ShortName = el.Caption
                  mvarQueryInternalBase.ItemUniqueName = el.UniqueName
                  mvarQueryInternalBase.FriendlyName = "DD " & itemtextval & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & el.Caption & " )"


                  Select Case Me.GetTableAxisIndex(tpm)
                    Case QueryContext.TableAxisIndexEnum.ROW_INDEX
                      If myQueryContext.CPRowQueryHierarchies Is Nothing Then Exit Select
                      If myQueryContext.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                      Dim cps As New Strings.CPStrings
                      For Each hr As Server.Heirarchy In myQueryContext.CPRowQueryHierarchies
                        cps.Add(hr.UniqueName)
                      Next
                      insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.ROW_INDEX).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm), el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                      myMdx = myQueryContext.GetInsertDimensionMdx(myQueryContext.CPRowQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm)), cps, insertClause, "", QueryContext.TableAxisIndexEnum.ROW_INDEX, True, True)
                    Case QueryContext.TableAxisIndexEnum.COL_INDEX
                      If myQueryContext.CPColumnQueryHierarchies Is Nothing Then Exit Select
                      If myQueryContext.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                      Dim cps As New Strings.CPStrings
                      For Each hr As Server.Heirarchy In myQueryContext.CPColumnQueryHierarchies
                        cps.Add(hr.UniqueName)
                      Next
                      insertClause = myQueryContext.QueryAxisObjects(QueryContext.TableAxisIndexEnum.COL_INDEX).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm), el.UniqueName, tpm.UniqueName, cps.Count, selectDescendants, selectHierarchy)
                      myMdx = myQueryContext.GetInsertDimensionMdx(myQueryContext.CPColumnQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(tpm)), cps, insertClause, "", QueryContext.TableAxisIndexEnum.COL_INDEX, True, True)
                  End Select
              End Select
            End If
        End Select

        ' The cell properties clause is appended only to MDX that was actually built, so an empty
        ' myMdx stays empty.
        If Not String.IsNullOrEmpty(myMdx) Then
          If Not myQueryContext.CellPropertiesClause = "" Then
            ' A clause such as "VALUE, FORMATTED_VALUE" is appended after a blank line as CELL
            ' PROPERTIES on its own line, then the clause on the next line.
            myMdx &= vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + myQueryContext.CellPropertiesClause
          End If
        End If
      Catch ex As Exception
        ' An exception anywhere in building is logged and ends the method, so a half-built query
        ' is never executed.
        Orion.Utility.E(ex)
        Exit Sub
      End Try


      ' When table operations are active, the drilled MDX is first saved as the new base. The
      ' operations are then applied on top of it.
      If TestingMod_SumAndAverage Then
        If myQueryContext.TableOperationsList.Count > 0 Then
          ' The base is written to the table style and to the field. The field is what the rebuild
          ' at the top of this method reads on the next drill.
          IQueryTableStyle.SetValue("TableOperationsBaseMDX", myMdx)
          TableOperationsBaseMDX = myMdx
          ' The query that runs now includes the summary rows and columns, while the saved base
          ' does not.
          myMdx = AdditionalRowsAndColumnsCalculation(sender, e, myQueryContext, myMdx)
        End If

      End If

      ' Runs even when a guard left myMdx empty.
      LetsExecute(myMdx)

    End Sub


#End Region


  End Class


End Namespace
