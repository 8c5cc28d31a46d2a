' Handles two context-menu commands of the cube table view and a few small panel and drop-zone
' helpers. The first command replaces the hierarchy of a clicked member with a level and members
' the user picks. The second toggles NON EMPTY on the axis that holds a clicked member. Both read
' the clicked item from the menu item's Tag and work out its axis. When table operations exist and
' a base MDX is stored under TableOperationsBaseMDX, they first rebuild a working QueryTableResult
' from that base, leaving out measures whose captions contain SUMA_STRING or AVG_STRING. Each
' handler then records a QueryHistory entry in mvarQueryInternalBase and runs the new MDX through
' LetsExecute, unless the NON EMPTY handler is in designer mode.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Strings
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "Members"


#End Region

#Region "Menu 031: Replace Dimension Only"
    ''' <summary>
    ''' Builds and runs an MDX query that swaps the hierarchy of the clicked member for a
    ''' user-chosen level. The steps run in order: resolve the source hierarchy from the Tag, pick a
    ''' level, pick its members, generate the replacement MDX on the member's axis, then execute it.
    ''' Every step that yields nothing, or that the user cancels, ends the handler without changing
    ''' the current query.
    ''' </summary>
    Private Sub OnMenuReplaceDimensionOnly(ByVal MySender As Object, ByVal e As System.EventArgs) Handles MenuReplaceDimensionOnly.Click


        ' The check compares exact types, so a subclass of ToolStripMenuItem is rejected as well.
        If MySender Is Nothing OrElse MySender.GetType IsNot GetType(ToolStripMenuItem) Then
            Exit Sub
        End If

        Dim myResult As ToolStripMenuItem
        myResult = CType(MySender, ToolStripMenuItem)

        If myResult Is Nothing Then Exit Sub
        If myResult.Tag Is Nothing Then Exit Sub

        ' Get the selected HEIRARCHY Object
        Dim myHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        ' Only one of these two is set, depending on the Tag type. Which one is set later decides
        ' how the member's axis is found.
        Dim mySenderQueryTableParserMember As QueryTableParserMember = Nothing
        Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
        Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level


        Select Case True

            ' A parser member already carries its level, so its hierarchy comes straight from it.
            ' Exact type comparison means subclasses fall through to Case Else and exit.
            Case myResult.Tag.GetType Is GetType(QueryTableParserMember)
                mySenderQueryTableParserMember = CType(myResult.Tag, QueryTableParserMember)
                myLevel = mySenderQueryTableParserMember.Level
                myHeirarchy = myLevel.Heirarchy

            ' A raw ADOMD member has to be looked up in the current cube to find its level. An
            ' unknown member ends the handler.
            Case myResult.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                myMember = CType(myResult.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                myLevel = mvarCurrentCube.GetParentLevel(myMember)
                If myLevel Is Nothing Then Exit Sub
                myHeirarchy = myLevel.Heirarchy

            Case Else
                Exit Sub

        End Select

        If myHeirarchy Is Nothing Then Exit Sub


        If QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub





        Dim myRowsDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings = Nothing
        Dim myColumnsDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings = Nothing
        myLevel = Nothing

        ' GetDimensions is given both lists. The slicer step below extends them, and they then
        ' seed the level dialog.
        QueryTableResult.GetDimensions(myRowsDimensions, myColumnsDimensions)

        ' Check if there is SLICER and if yes, add it's dimensions to rows or columns DEFAULT MEMBERS
        If QueryTableResult.WhereClause <> "" Then

            ' Any exception while walking the filter axis is swallowed, so the dialog still opens
            ' with whatever lists were built so far.
            Try
                If Not QueryTableResult.CellSet.FilterAxis Is Nothing Then

                    For Each myPosition As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                        For Each mySlicerMember As Microsoft.AnalysisServices.AdomdClient.Member In myPosition.Members
                            myLevel = Nothing

                            ' The level is looked up from the slicer member's LevelName. Members
                            ' whose level the cube cannot resolve are skipped.
                            myLevel = mvarCurrentCube.LevelFromUniqueName(mySlicerMember.LevelName)

                            If Not myLevel Is Nothing Then

                                Dim myStrDefaultMember As String = ""
                                myStrDefaultMember = myLevel.Heirarchy.DefaultMember

                                If Not myStrDefaultMember = "" Then
                                    If Not mySlicerMember.UniqueName.Equals(myStrDefaultMember) Then
                                        Dim myQueryStringDimension As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString(myLevel.Dimension.UniqueName, myLevel.Dimension.UniqueName)
                                        Dim myQueryStringHeirarchy As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString(myLevel.Heirarchy.UniqueName, myLevel.Heirarchy.UniqueName)
                                        ' The dimension unique name goes into the row list and the
                                        ' hierarchy unique name into the column list. Both are
                                        ' passed to the dialog together.
                                        myRowsDimensions.Add(myQueryStringDimension, True)
                                        myColumnsDimensions.Add(myQueryStringHeirarchy, True)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception

            End Try
        End If


        ' NOW: We have the heirarchy - let's continue
        myLevel = Nothing


        Dim Dialog As DialogSelectDimensionLevel
        Dialog = New DialogSelectDimensionLevel(mvarCurrentCube)
        Dialog.ImageList16 = ImageList16
        Dialog.ImageList16Olap = ImageList16Olap
        Dialog.TreeViewDimensions.ImageList = Me.ImageList16Olap
        ' The dialog is initialised with the lists built above before it is shown modally.
        Dialog.InitialiseControlState(myRowsDimensions, myColumnsDimensions)
        Dialog.ShowDialog(Me)
        If Dialog.DialogOk = True Then
            myLevel = Dialog.Level
        End If
        Dialog.Close()
        Dialog.Dispose()
        Dialog = Nothing


        ' Cancelling the level dialog ends the command here.
        If myLevel Is Nothing Then Exit Sub

        Dim MDX_COMMAND As String = ""
        Dim myNewMembersList As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing

        ' NOW: Dialog Select Members
        Dim myDialogSelectMembers As DialogSelectMembersWarning
        ' myResultOk records that the member dialog was confirmed even when no MDX string came out
        ' of it yet. The multi-member path below depends on this.
        Dim myResultOk As Boolean = False
        myDialogSelectMembers = New DialogSelectMembersWarning(myLevel, "TableSource")
        myDialogSelectMembers.ImageList16 = Me.ImageList16
        myDialogSelectMembers.ImageList16Olap = Me.ImageList16Olap
        ' The member dialog opens with all members preselected for the chosen level.
        myDialogSelectMembers.AllMembers = True
        myDialogSelectMembers.SelectedLanguage = SelectedLanguage
        myDialogSelectMembers.ResetLocalization()
        myDialogSelectMembers.SetButtonIcons()
        myDialogSelectMembers.ShowDialog(Me)

        If myDialogSelectMembers.DialogOk = True Then

            myResultOk = True

            Select Case True

                ' The first true case wins. An "all" selection becomes the level's .AllMembers
                ' set, e.g. [Geo].[Country].AllMembers.
                Case myDialogSelectMembers.IsAllSelected
                    MDX_COMMAND = myLevel.UniqueName & ".AllMembers"

                Case myDialogSelectMembers.IsRestrictionSelected
                    ' Select MEMBER
                    myNewMembersList = myDialogSelectMembers.Members
                    If myNewMembersList Is Nothing OrElse myNewMembersList.Count > 1 Then
                        Exit Select
                    End If

                    MDX_COMMAND = myDialogSelectMembers.MDXCommand

                Case myDialogSelectMembers.IsComplexSelected
                    ' COMPLEX SELECTION
                    myNewMembersList = myDialogSelectMembers.Members
                    ' Same rule as the restriction case: one member or fewer uses the dialog's
                    ' MDX, and several are sent on to the organize dialog.
                    If myNewMembersList Is Nothing OrElse myNewMembersList.Count > 1 Then
                        Exit Select
                    End If


                    MDX_COMMAND = myDialogSelectMembers.MDXCommand


            End Select

        End If

        myDialogSelectMembers.Close()
        myDialogSelectMembers.Dispose()
        myDialogSelectMembers = Nothing

        ' Reached only after a confirmed selection of several members. The user orders them in
        ' DialogOrganizeSearchMembers, and that dialog's MdxCommand becomes the set expression.
        If myResultOk = True AndAlso MDX_COMMAND = "" Then
            If myNewMembersList IsNot Nothing AndAlso myNewMembersList.Count > 1 Then
                Dim myNewMemberList As ArrayList = Nothing
                Dim DialogOrganizeSearchMembers As DialogOrganizeSearchMembers

                Dim myLevelHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = myLevel.Heirarchy

                DialogOrganizeSearchMembers = New DialogOrganizeSearchMembers(myLevelHeirarchy, myNewMembersList, False)
                DialogOrganizeSearchMembers.ImageList16 = Me.ImageList16
                DialogOrganizeSearchMembers.ImageList16Olap = Me.ImageList16Olap
                DialogOrganizeSearchMembers.SetButtonIcons()
                DialogOrganizeSearchMembers.ShowDialog(Me)
                If DialogOrganizeSearchMembers.DialogOk = True Then
                    MDX_COMMAND = DialogOrganizeSearchMembers.MdxCommand
                End If
                DialogOrganizeSearchMembers.Close()
                DialogOrganizeSearchMembers.Dispose()
                DialogOrganizeSearchMembers = Nothing
            End If
        End If


        ' An empty set expression here means the user cancelled, or nothing usable was chosen.
        If MDX_COMMAND = "" Then Exit Sub


        ' WhichAxis is 0 for columns and 1 for rows. The sum-and-average step uses it to pick
        ' which hierarchy list to edit.
        Dim WhichAxis As Integer = 0
        Dim TableOperationsMDX As String = ""
        Dim myProtocolData As String = ""


        Dim QueryTableResult_ As QueryTableResult
        ' When table operations exist and a base MDX was stored, the replacement is generated from
        ' a fresh result built on that base rather than on the displayed query. Measures whose
        ' captions contain SUMA_STRING or AVG_STRING are left out of it.
        If Not QueryTableResult.TableOperationsList.Count <= 0 AndAlso
       Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            Dim myTableOperationsBaseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

            Dim myCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = QueryTableResult.SelectedCube
            QueryTableResult_ = New QueryTableResult(myCube, myTableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

            QueryTableResult_.DisplayMode = QueryTableResult.DisplayMode
            ' The fresh result shares the live TableOperationsList and DisplayMode, so later
            ' calculations see the same operations.
            QueryTableResult_.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                        QueryTableResult_.QueryMeasures.Add(qm)
                    End If
                Next

            Catch ex As Exception

            End Try

        Else
            ' Without stored operations, the displayed result is used directly.
            QueryTableResult_ = QueryTableResult
        End If

        ' The axis comes from the parser member's TableAxisIndex when one exists, otherwise from
        ' GetTableAxisIndex on the raw member. An axis that is neither row nor column leaves
        ' TableOperationsMDX empty, and nothing is executed.
        Select Case True
            Case Not mySenderQueryTableParserMember Is Nothing
                'Personalized Measure Menu
                Select Case mySenderQueryTableParserMember.TableAxisIndex
                    Case TableAxisIndexEnum.Column
                        Dim COL_OBJ As CPStrings
                        COL_OBJ = New CPStrings
                        ' The current column hierarchies are collected into COL_OBJ.
                        ' GetReplaceDimensionMdx then rebuilds the column axis with myHeirarchy
                        ' replaced by the set in MDX_COMMAND.
                        QueryTableResult_.ExtractColumnDimensions(COL_OBJ, True)
                        TableOperationsMDX = QueryTableResult_.GetReplaceDimensionMdx(myHeirarchy, COL_OBJ, MDX_COMMAND, myProtocolData, TableAxisIndexEnum.Column, "", True, True)
                    Case TableAxisIndexEnum.Row
                        Dim COL_OBJ As CPStrings
                        COL_OBJ = New CPStrings
                        WhichAxis = 1
                        ' This is the row counterpart. WhichAxis is set to 1 so the later
                        ' hierarchy swap edits the row list.
                        QueryTableResult_.ExtractRowDimensions(COL_OBJ, True)
                        TableOperationsMDX = QueryTableResult_.GetReplaceDimensionMdx(myHeirarchy, COL_OBJ, MDX_COMMAND, myProtocolData, TableAxisIndexEnum.Row, "", True, True)
                    Case Else
                End Select
            Case Not myMember Is Nothing
                'GENERAL Measure menu - menu 27b
                Select Case GetTableAxisIndex(myMember)
                    Case TableAxisIndexEnum.Column
                        Dim COL_OBJ As CPStrings
                        COL_OBJ = New CPStrings
                        ' Same column-axis generation as above, reached from the general member
                        ' menu.
                        QueryTableResult_.ExtractColumnDimensions(COL_OBJ, True)
                        TableOperationsMDX = QueryTableResult_.GetReplaceDimensionMdx(myHeirarchy, COL_OBJ, MDX_COMMAND, myProtocolData, TableAxisIndexEnum.Column, "", True, True)
                    Case TableAxisIndexEnum.Row
                        Dim COL_OBJ As CPStrings
                        COL_OBJ = New CPStrings
                        WhichAxis = 1
                        ' Same row-axis generation as above, reached from the general member menu.
                        QueryTableResult_.ExtractRowDimensions(COL_OBJ, True)
                        TableOperationsMDX = QueryTableResult_.GetReplaceDimensionMdx(myHeirarchy, COL_OBJ, MDX_COMMAND, myProtocolData, TableAxisIndexEnum.Row, "", True, True)
                    Case Else
                End Select
        End Select


        ' CELL PROPERTIES
        If QueryTableResult_.CellPropertiesClause <> "" AndAlso TableOperationsMDX <> "" Then
            ' A CELL PROPERTIES clause from the source query is carried over after a blank line,
            ' so the new query returns the same cell properties.
            TableOperationsMDX = TableOperationsMDX & vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine _
            & QueryTableResult_.CellPropertiesClause
        End If

        If Not TableOperationsMDX = "" Then

            ' A history entry of type ReplaceDimension is created before execution. It is named
            ' after the new level's dimension, plus its hierarchy when the two unique names
            ' differ.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ReplaceDimension)

            If Not myLevel Is Nothing Then
                If myLevel.DimensionUniqueName <> myLevel.HierarchyUniqueName Then
                    ' When the hierarchy differs from its dimension, both names are joined, e.g.
                    ' "Geo.Country". Otherwise only the dimension name is used.
                    mvarQueryInternalBase.ShortName = myLevel.Dimension.Name & "." & myLevel.Heirarchy.Name
                    mvarQueryInternalBase.ItemUniqueName = myLevel.Dimension.UniqueName & "." & myLevel.Heirarchy.UniqueName
                Else
                    mvarQueryInternalBase.ShortName = myLevel.Dimension.Name
                    mvarQueryInternalBase.ItemUniqueName = myLevel.Dimension.UniqueName
                End If


                ' The friendly label is the localized replace text followed by the short name in
                ' parentheses.
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0006_REPLACE_DIMENSION & "(" & mvarQueryInternalBase.ShortName & ")"
            End If


            'FIRST CHECK WE DO HAVE TABLE OPERATIONS
            If TestingMod_SumAndAverage Then

                ' The freshly generated MDX becomes the new stored base before the operation rows
                ' and columns are added. A new result object is then built over that base to drive
                ' AdditionalRowsAndColumnsCalculation.
                If QueryTableResult.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", TableOperationsMDX)

                    Dim myTableOperationsBaseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                    Dim myCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = QueryTableResult_.SelectedCube
                    Dim QueryTableResult__ As New QueryTableResult(myCube, myTableOperationsBaseMDX, QueryTableResult_.CPRowQueryHierarchies, QueryTableResult_.CPColumnQueryHierarchies, False)

                    QueryTableResult__.TableOperationsList = QueryTableResult_.TableOperationsList

                    Try
                        ' The measures copied here come from the displayed result, with the same
                        ' caption filter as before.
                        For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                                QueryTableResult__.QueryMeasures.Add(qm)
                            End If
                        Next

                        ' The replaced hierarchy is removed from the matching axis list by unique
                        ' name, and the new level's hierarchy is appended to it. If no list entry
                        ' matches, the new hierarchy is only appended.
                        Select Case WhichAxis
                            Case 1
                                For Each ch As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult__.CPRowQueryHierarchies
                                    If ch.UniqueName.Equals(myHeirarchy.UniqueName) Then
                                        QueryTableResult__.CPRowQueryHierarchies.Remove(ch)
                                        ' Exit For right after Remove stops the loop before the
                                        ' modified collection is enumerated again.
                                        Exit For
                                    End If
                                Next
                                QueryTableResult__.CPRowQueryHierarchies.Add(myLevel.Heirarchy)

                            Case 0
                                For Each ch As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult__.CPColumnQueryHierarchies
                                    If ch.UniqueName.Equals(myHeirarchy.UniqueName) Then
                                        QueryTableResult__.CPColumnQueryHierarchies.Remove(ch)
                                        Exit For
                                    End If
                                Next
                                QueryTableResult__.CPColumnQueryHierarchies.Add(myLevel.Heirarchy)
                        End Select




                    Catch ex As Exception

                    End Try

                    ' The field keeps the plain generated MDX, while the executed text gains the
                    ' operation rows and columns.
                    TableOperationsBaseMDX = TableOperationsMDX
                    TableOperationsMDX = AdditionalRowsAndColumnsCalculation(MySender, e, QueryTableResult__, TableOperationsMDX)


                End If
            End If

            ' This is the single execution point for the replace command. It runs whichever MDX
            ' results from the steps above.
            LetsExecute(TableOperationsMDX)

        End If
    End Sub
#End Region

#Region "Menu 27a) Nonempty row/column"

    ''' <summary>
    ''' Toggles NON EMPTY on the axis that holds the clicked member. If the axis already has NON
    ''' EMPTY it is removed, otherwise it is added. The resulting MDX is either executed or, in
    ''' designer mode, forwarded to DesignerCommandClick.
    ''' </summary>
    Private Sub OnMenuHandleNONEMPTY(ByVal MySender As Object, ByVal e As System.EventArgs) Handles MenuHandleNONEMPTY.Click


        If MySender Is Nothing OrElse MySender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
            Exit Sub
        End If

        Dim myResult As System.Windows.Forms.ToolStripMenuItem
        myResult = CType(MySender, System.Windows.Forms.ToolStripMenuItem)

        If myResult Is Nothing Then Exit Sub
        If myResult.Tag Is Nothing Then Exit Sub

        Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
        Select Case True
            ' A parser member is unwrapped to its ADOMD member, so both Tag types follow the same
            ' path from here.
            Case myResult.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                myMember = CType(myResult.Tag, QueryTableParserMember).Member

            Case myResult.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                myMember = CType(myResult.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

            Case Else
                Exit Sub

        End Select

        If myMember Is Nothing Then Exit Sub

        ' The member's hierarchy unique name is passed on to the MDX generator and the designer
        ' command. If it cannot be found, the handler stops.
        Dim myHeirarchyUniqueName As String = mvarCurrentCube.GetParentHeirarchyUniqueName(myMember)
        If String.IsNullOrEmpty(myHeirarchyUniqueName) Then Exit Sub

        Dim COL_OBJ As CPStrings
        COL_OBJ = New CPStrings

        Dim IsNONEMPTYdefined As Boolean = False
        Dim WhichAxis As Integer = 0
        Dim MDX As String = String.Empty

        ' Transform  table if there are operations
        Dim myQueryTableResult As QueryTableResult
        ' This rebuilds a working result from the stored base MDX, as in the replace handler, so
        ' the toggle applies to the base query and not to the one with operations added.
        If Not QueryTableResult.TableOperationsList.Count <= 0 AndAlso
       Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            Dim myTableOperationsBaseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

            Dim myCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = QueryTableResult.SelectedCube
            myQueryTableResult = New QueryTableResult(myCube, myTableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

            myQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
            myQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                        myQueryTableResult.QueryMeasures.Add(qm)
                    End If
                Next

            Catch ex As Exception

            End Try

        Else
            myQueryTableResult = QueryTableResult
        End If


        ' The axis is 1 for rows and 0 for columns. IsNONEMPTYdefined reports the current state,
        ' which GetRemoveNONEMPTYfromColumnsMDX receives so it can remove or add NON EMPTY. Any
        ' other axis leaves MDX empty and WhichAxis at 0.
        Select Case GetTableAxisIndex(myMember)

            Case TableAxisIndexEnum.Row
                If myQueryTableResult.IsNonEmptyDefinedOnRow Then
                    WhichAxis = 1
                    IsNONEMPTYdefined = True
                Else
                    WhichAxis = 1
                    IsNONEMPTYdefined = False
                End If
                MDX = myQueryTableResult.GetRemoveNONEMPTYfromColumnsMDX(COL_OBJ, myHeirarchyUniqueName, WhichAxis, IsNONEMPTYdefined)

            Case TableAxisIndexEnum.Column
                If myQueryTableResult.IsNonEmptyDefinedOnColumn Then
                    WhichAxis = 0
                    IsNONEMPTYdefined = True
                Else
                    WhichAxis = 0
                    IsNONEMPTYdefined = False
                End If
                MDX = myQueryTableResult.GetRemoveNONEMPTYfromColumnsMDX(COL_OBJ, myHeirarchyUniqueName, WhichAxis, IsNONEMPTYdefined)

        End Select


        ' In designer mode the flag is cleared before DesignerCommandClick runs. The command
        ' passes "NonEmptyColumn" or "NonEmptyRow" with the hierarchy name, and no MDX is executed
        ' here.
        CheckForDesigner()
        If IsItDesigner Then
            Try
                IsItDesigner = False
                If WhichAxis = 0 Then
                    DesignerCommandClick(MySender, Nothing, "NonEmptyColumn", False, myHeirarchyUniqueName, Nothing, "10", "Col", Nothing, Nothing)
                ElseIf WhichAxis = 1 Then
                    DesignerCommandClick(MySender, Nothing, "NonEmptyRow", False, myHeirarchyUniqueName, Nothing, "10", "Row", Nothing, Nothing)
                End If
            Catch ex As Exception
                ' Designer errors are passed to Utility.E rather than escaping the click handler.
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else

            If MDX <> "" Then
                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If

                ' A NonEmpty history entry replaces any previous one.
                mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.NonEmpty)

                Dim DescriptionText As String = ""
                Dim ShortText As String = ""

                ' The four branches cover every mix of axis and current state. For example, rows
                ' without NON EMPTY give the add-row text with the row label. FriendlyName then
                ' becomes that text followed by " (" and the label and ")".
                If WhichAxis = 1 AndAlso Not IsNONEMPTYdefined Then
                    DescriptionText = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_ROW
                    ShortText = My.Resources.CubePlayerLocalization.Z0005_ROW
                ElseIf WhichAxis = 1 AndAlso IsNONEMPTYdefined Then
                    DescriptionText = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_ROW
                    ShortText = My.Resources.CubePlayerLocalization.Z0005_ROW
                ElseIf WhichAxis = 0 AndAlso Not IsNONEMPTYdefined Then
                    DescriptionText = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_ADD_COL
                    ShortText = My.Resources.CubePlayerLocalization.Z0005_COLUMN
                ElseIf WhichAxis = 0 AndAlso IsNONEMPTYdefined Then
                    DescriptionText = My.Resources.CubePlayerLocalization.Z0010_NONEMPTY_REMOVE_COL
                    ShortText = My.Resources.CubePlayerLocalization.Z0005_COLUMN
                End If

                mvarQueryInternalBase.ShortName = ShortText
                mvarQueryInternalBase.ItemUniqueName = ShortText
                mvarQueryInternalBase.FriendlyName = DescriptionText & " (" & ShortText & ")"


                ' This follows the replace handler: the toggled MDX becomes the stored base, and
                ' the executed text is then extended by AdditionalRowsAndColumnsCalculation.
                If TestingMod_SumAndAverage Then


                    If myQueryTableResult.TableOperationsList.Count > 0 Then

                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDX)
                        TableOperationsBaseMDX = MDX
                        MDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, myQueryTableResult, MDX)
                    End If
                End If

                LetsExecute(MDX)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shows txt in the info panel. It does nothing in dashboard mode.
    ''' </summary>
    Public Sub InfoPanel_Show(ByVal txt As String)
        If IsItDashboard Then Exit Sub
        If Not pnlInfo.Visible Then pnlInfo.Visible = True
        lblInfo.Dock = System.Windows.Forms.DockStyle.Fill
        lblInfo.Text = txt
        Try
            ' Refresh repaints the label at once, so the text appears even during long work on the
            ' UI thread. Any failure is ignored.
            lblInfo.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub InfoPanel_Hide()
        If pnlInfo.Visible Then pnlInfo.Visible = False
    End Sub

#Region "EVENT"

    ''' <summary>
    ''' Drops on the inner drop zone are raised again as OnTableDrop, with the same zone name and
    ''' arguments.
    ''' </summary>
    Private Sub DropZone1_OnDropZoneDrop(ByVal zoneName As String, ByVal e As System.Windows.Forms.DragEventArgs) Handles DropZone1.OnDropZoneDrop
        RaiseEvent OnTableDrop(zoneName, e)
    End Sub

    ''' <summary>
    ''' Exposes the inner drop zone so callers can configure it.
    ''' </summary>
    Public ReadOnly Property DropZone() As GarroTix.WinForms.DropZone
        Get
            Return DropZone1
        End Get
    End Property


#End Region
End Class
End Namespace
