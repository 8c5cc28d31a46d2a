' Replaces one hierarchy on the cube grid's rows or columns with a level the user picks, then runs
' the rebuilt MDX. The menu item's Tag is the clicked grid item, and it yields the hierarchy being
' replaced. A dimension/level dialog, a member-set dialog and, for several members, an ordering
' dialog run in turn, and each can cancel the operation. GetReplaceDimensionMdx on the current or
' a rebuilt QueryTableResult then produces the new MDX. The MDX is recorded as a ReplaceDimension
' history entry, optionally reworked for the sum/average table operations, and handed to
' LetsExecute.
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.My.Resources

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Forms.FormBase

Imports GarroTix.Strings
Imports GarroTix.Utility
Imports GarroTix.Common
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


        'Testing Sumas y Promedios, EN PROCESO DE TESTEO

#Region " Grid gestures "

        ''' <summary>
        ''' Handles the replace-dimension menu click. It returns silently at any guard, on any
        ''' cancelled dialog, or when no MDX can be built, so the grid only changes when a full MDX
        ''' string results.
        ''' </summary>
        Private Sub OnMenuReplaceDimension(ByVal MySender As Object, ByVal e As System.EventArgs) Handles MenuReplaceDimension.Click
            If MySender Is Nothing Then Return
            ' The type test is exact, so a subclass of ToolStripMenuItem is ignored just as a
            ' non-menu sender is.
            If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Return
            Dim ObjectMenu As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
            If ObjectMenu Is Nothing Then Return
            If ObjectMenu.Tag Is Nothing Then Return
            Dim Heirarchy As Heirarchy = Nothing
            Dim QueryTableParserMember As QueryTableParserMember = Nothing
            Dim Member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            ' TypeMember is always True, so each Select Case below runs the first Case whose
            ' Boolean expression is True. If the Tag is neither type, no case runs, Heirarchy
            ' stays Nothing and the check after the block returns.
            Dim TypeMember As Boolean = True
            Select Case TypeMember
                Case ObjectMenu.Tag.GetType Is GetType(QueryTableParserMember)
                    QueryTableParserMember = CType(ObjectMenu.Tag, QueryTableParserMember)
                    Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = QueryTableParserMember.Level
                    Heirarchy = myLevel.Heirarchy
                Case ObjectMenu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Member = CType(ObjectMenu.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    ' An ADOMD member carries no level of this project's model, so the cube
                    ' resolves it. If no parent level is found, nothing is replaced.
                    Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = mvarCurrentCube.GetParentLevel(Member)
                    If myLevel Is Nothing Then Return
                    Heirarchy = myLevel.Heirarchy
            End Select
            ' These guards must pass before any dialog is shown: the current result, its cell set
            ' and the cube are all read later without further checks.
            If Heirarchy Is Nothing Then Return
            If QueryTableResult Is Nothing Then Return
            If mvarCurrentCube Is Nothing Then Return
            If QueryTableResult.CellSet Is Nothing Then Return

            Dim SelectedColumnsQueryDimensions As QueryStrings = Nothing
            Dim SelectedRowsQueryDimensions As QueryStrings = Nothing

            Dim Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

            'Me seleccionan los niveles del cubo
            'Se crea un nuevo dialogo y se inicializa el estado anterior
            QueryTableResult.GetDimensions(SelectedColumnsQueryDimensions, SelectedRowsQueryDimensions)

            ' A non-empty WHERE clause means the query has a slicer. Each slicer member that is
            ' not its hierarchy's default member is added to the selected lists, so the level
            ' dialog shows those dimensions as already in use.
            If QueryTableResult.WhereClause <> "" Then 'Consider slicer
                Try
                    If Not QueryTableResult.CellSet.FilterAxis Is Nothing Then
                        For Each Position As Position In QueryTableResult.CellSet.FilterAxis.Positions
                            For Each SlicerMember As Microsoft.AnalysisServices.AdomdClient.Member In Position.Members
                                Level = Nothing
                                ' Slicer members whose level the cube cannot resolve are skipped.
                                Level = mvarCurrentCube.LevelFromUniqueName(SlicerMember.LevelName)
                                If Not Level Is Nothing Then
                                    Dim DefaultMember As String = ""
                                    DefaultMember = Level.Heirarchy.DefaultMember
                                    ' When the hierarchy reports no default member, the slicer
                                    ' member is skipped, because there is nothing to compare it
                                    ' with.
                                    If DefaultMember <> "" Then
                                        If Not SlicerMember.UniqueName.Equals(DefaultMember) Then
                                            Dim QueryStringDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString = _
                                            New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString( _
                                            Level.Dimension.UniqueName, _
                                            Level.Dimension.UniqueName)
                                            Dim QueryStringHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString = _
                                            New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString( _
                                            Level.Heirarchy.UniqueName, _
                                            Level.Heirarchy.UniqueName)
                                            ' The dimension unique name goes into the column list
                                            ' and the hierarchy unique name into the row list,
                                            ' both built with the same name as key and text. Any
                                            ' exception in this scan is swallowed, and the dialog
                                            ' opens with whatever was added before it.
                                            SelectedColumnsQueryDimensions.Add(QueryStringDimension, True)
                                            SelectedRowsQueryDimensions.Add(QueryStringHeirarchy, True)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Level is reset here because the slicer loop reused it. From this point it holds only
            ' the dialog's choice.
            Level = Nothing
            Dim DialogSelectDimensionLevel As DialogSelectDimensionLevel = New DialogSelectDimensionLevel(mvarCurrentCube)
            DialogSelectDimensionLevel.ImageList16 = ImageList16
            DialogSelectDimensionLevel.ImageList16Olap = ImageList16Olap
            DialogSelectDimensionLevel.TreeViewDimensions.ImageList = ImageList16Olap
            ' Passes the current axis selections, including any slicer additions, so the dialog
            ' starts from the query's present state.
            DialogSelectDimensionLevel.InitialiseControlState(SelectedColumnsQueryDimensions, SelectedRowsQueryDimensions)
            DialogSelectDimensionLevel.ShowDialog(Me)
            If DialogSelectDimensionLevel.DialogOk Then
                ' The chosen level is read before Close and Dispose below, since the dialog object
                ' is discarded right after.
                Level = DialogSelectDimensionLevel.Level
            End If
            DialogSelectDimensionLevel.Close()
            DialogSelectDimensionLevel.Dispose()
            DialogSelectDimensionLevel = Nothing

            ' A cancelled level dialog, or an OK with no level, ends the operation.
            If Level Is Nothing Then Return

            Dim MDXCommand As String = ""
            Dim DialogOk As Boolean = False
            Dim Members As Members = Nothing
            Dim DialogSelectMembersWarning As DialogSelectMembersWarning = New DialogSelectMembersWarning(Level, "TableSource")
            DialogSelectMembersWarning.ImageList16 = ImageList16
            DialogSelectMembersWarning.ImageList16Olap = ImageList16Olap
            ' AllMembers is preset on the member dialog, and SelectedLanguage is set before
            ' ResetLocalization so the texts are localised in the grid's language.
            DialogSelectMembersWarning.AllMembers = True
            DialogSelectMembersWarning.SelectedLanguage = Me.SelectedLanguage
            DialogSelectMembersWarning.ResetLocalization()
            DialogSelectMembersWarning.SetButtonIcons()
            DialogSelectMembersWarning.ShowDialog(Me)
            If DialogSelectMembersWarning.DialogOk Then
                DialogOk = True

                ' POWER_BI is just the True selector for a first-match Select Case. IsAllSelected
                ' is tested first, then restriction, then complex.
                Dim POWER_BI As Boolean = True

                Select Case POWER_BI

                    Case DialogSelectMembersWarning.IsAllSelected
                        ' Builds the set from the level name, for example "[Time].[Year]" becomes
                        ' "[Time].[Year].AllMembers".
                        MDXCommand = Level.UniqueName & ".AllMembers"
                    Case DialogSelectMembersWarning.IsRestrictionSelected
                        Members = DialogSelectMembersWarning.Members
                        If Not Members Is Nothing Then
                            ' With zero or one member, the dialog's own MDX is used directly. With
                            ' more than one, MDXCommand is left empty so the ordering dialog below
                            ' builds it. If Members is Nothing, MDXCommand stays empty and the
                            ' method returns at the empty-command check.
                            If Members.Count <= 1 Then
                                MDXCommand = DialogSelectMembersWarning.MDXCommand
                            End If
                        End If
                    Case DialogSelectMembersWarning.IsComplexSelected
                        Members = DialogSelectMembersWarning.Members
                        If Not Members Is Nothing Then
                            If Members.Count <= 1 Then
                                MDXCommand = DialogSelectMembersWarning.MDXCommand
                            End If
                        End If
                End Select

            End If

            DialogSelectMembersWarning.Close()
            DialogSelectMembersWarning.Dispose()
            DialogSelectMembersWarning = Nothing


            ' Only runs when the member dialog was confirmed but produced no MDX. For more than
            ' one member, DialogOrganizeSearchMembers lets the user arrange them and supplies the
            ' final set expression.
            If DialogOk AndAlso MDXCommand = "" Then
                If Not Members Is Nothing AndAlso Members.Count > 1 Then
                    Dim LeftMembers As System.Collections.ArrayList = Nothing
                    Dim DialogOrganizeSearchMembers As DialogOrganizeSearchMembers = New DialogOrganizeSearchMembers(Level.Heirarchy, Members, False)
                    DialogOrganizeSearchMembers.ImageList16 = ImageList16
                    DialogOrganizeSearchMembers.ImageList16Olap = ImageList16Olap
                    DialogOrganizeSearchMembers.SetButtonIcons()
                    DialogOrganizeSearchMembers.ShowDialog(Me)
                    If DialogOrganizeSearchMembers.DialogOk Then
                        MDXCommand = DialogOrganizeSearchMembers.MdxCommand
                    End If
                    DialogOrganizeSearchMembers.Close()
                    DialogOrganizeSearchMembers.Dispose()
                    DialogOrganizeSearchMembers = Nothing
                End If
            End If
            ' Any cancel or empty result in the member dialogs leaves MDXCommand empty and stops
            ' here.
            If MDXCommand = "" Then Return

            Dim MDX As String = ""
            Dim AddVertMDX As String = ""


            Dim nuevaQueryTableResult As QueryTableResult
            ' When table operations exist and a base MDX is stored under "TableOperationsBaseMDX",
            ' the replacement is computed from a QueryTableResult rebuilt from that stored MDX.
            ' Otherwise it is computed from the current result.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                 Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                Dim MDX2fix = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                'Me aseguro que el QueryTableResult contiene ya al menos correcto ese codigo MDX
                Dim qresult = New QueryTableResult(Me.QueryTableResult.SelectedCube,
                                                             MDX2fix,
                                                             Me.QueryTableResult.CPRowQueryHierarchies,
                                                             Me.QueryTableResult.CPColumnQueryHierarchies,
                                                             False)

                ' The rebuilt result takes over the display mode and the table operations list
                ' from the current result.
                qresult.DisplayMode = Me.QueryTableResult.DisplayMode

                'Uso estas para aplicar despues de Reemplazo de una dimension
                'Ojo: 27-04-2020
                qresult.TableOperationsList = Me.QueryTableResult.TableOperationsList

                Try
                    For Each qmeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        ' Measures whose captions contain SUMA_STRING or AVG_STRING are left out
                        ' of the rebuilt result. Errors in this copy are swallowed, so the measure
                        ' list can end up partial.
                        If Not (qmeasure.MeasureCaption.Contains(SUMA_STRING) OrElse
                            qmeasure.MeasureCaption.Contains(AVG_STRING)) Then
                            qresult.QueryMeasures.Add(qmeasure)
                        End If
                    Next
                Catch ex As Exception

                End Try

                nuevaQueryTableResult = qresult

            Else
                nuevaQueryTableResult = Me.QueryTableResult
            End If

            ' Records which axis was replaced: 0 for columns, 1 for rows. The hierarchy
            ' bookkeeping in the sum/average block reads it.
            Dim posDesdelaDerecha As Integer = 0

            'El reemplazo de la dimension
            'Tengo que ver si cambio las dimensiones de las filas o de las columnas
            Select Case TypeMember
                ' A parser member supplies its own TableAxisIndex, while an ADOMD member's axis
                ' comes from GetTableAxisIndex. An axis other than Columns or Rows leaves MDX
                ' empty, so nothing is executed.
                Case QueryTableParserMember IsNot Nothing

                    Select Case QueryTableParserMember.TableAxisIndex

                        Case TableAxisIndexEnum.Columns

                            Dim XSActual As CPStrings = New CPStrings
                            ' The column dimensions currently on the chosen result are extracted
                            ' so GetReplaceDimensionMdx can swap the one holding the clicked
                            ' member.
                            nuevaQueryTableResult.ExtractColumnDimensions(XSActual, True)

                            ' Passes the hierarchy to remove, the current axis dimensions, the new
                            ' set expression, an empty AddVertMDX, the axis, and the clicked
                            ' member's unique name, along with two True flags.
                            MDX = nuevaQueryTableResult.GetReplaceDimensionMdx(Heirarchy,
                                                                             XSActual,
                                                                              MDXCommand,
                                                                              AddVertMDX,
                                                                              TableAxisIndexEnum.Columns,
                                                                              QueryTableParserMember.UniqueName,
                                                                              True,
                                                                              True)

                        Case TableAxisIndexEnum.Rows
                            Dim YSActual As CPStrings = New CPStrings
                            ' Marks the row axis for the later removal of the replaced hierarchy
                            ' from the row list.
                            posDesdelaDerecha = 1
                            nuevaQueryTableResult.ExtractRowDimensions(YSActual, True)

                            MDX = nuevaQueryTableResult.GetReplaceDimensionMdx(Heirarchy,
                                                                             YSActual,
                                                                             MDXCommand,
                                                                             AddVertMDX,
                                                                             TableAxisIndexEnum.Rows,
                                                                             QueryTableParserMember.UniqueName,
                                                                             True,
                                                                             True)

                    End Select
                Case Member IsNot Nothing

                    ' For an ADOMD member the axis is looked up from the member, and the same
                    ' column and row handling as above follows.
                    Select Case GetTableAxisIndex(Member)
                        Case TableAxisIndexEnum.Columns

                            Dim XSActual As CPStrings = New CPStrings
                            nuevaQueryTableResult.ExtractColumnDimensions(XSActual, True)

                            MDX = nuevaQueryTableResult.GetReplaceDimensionMdx(Heirarchy,
                                                                             XSActual,
                                                                              MDXCommand,
                                                                              AddVertMDX,
                                                                              TableAxisIndexEnum.Columns,
                                                                              Member.UniqueName,
                                                                              True,
                                                                              True)


                        Case TableAxisIndexEnum.Rows
                            Dim YSActual As CPStrings = New CPStrings
                            posDesdelaDerecha = 1
                            nuevaQueryTableResult.ExtractRowDimensions(YSActual, True)

                            MDX = nuevaQueryTableResult.GetReplaceDimensionMdx(Heirarchy,
                                                                             YSActual,
                                                                             MDXCommand,
                                                                             AddVertMDX,
                                                                             TableAxisIndexEnum.Rows,
                                                                             Member.UniqueName,
                                                                             True,
                                                                             True)

                    End Select
            End Select


            ' A CELL PROPERTIES clause on the chosen result is carried over after two blank lines,
            ' for example "CELL PROPERTIES" followed by "VALUE, FORMATTED_VALUE" on the next line.
            If MDX <> "" AndAlso nuevaQueryTableResult.CellPropertiesClause <> "" Then
                MDX &= vbCrLf & vbCrLf &
                        "CELL PROPERTIES" & vbCrLf &
                        nuevaQueryTableResult.CellPropertiesClause
            End If

            If MDX <> "" Then
                'Agregado 05-08-08
                'Creo un historial para guardar la operacion interna
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ReplaceDimension)

                If Not Level Is Nothing Then
                    ' When the dimension and hierarchy unique names differ, both parts are kept.
                    ' For example, dimension "Time" and hierarchy "Fiscal" give the short name
                    ' "Time.Fiscal". Otherwise only the dimension is used.
                    If Level.DimensionUniqueName <> Level.HierarchyUniqueName Then
                        mvarQueryInternalBase.ShortName = Level.Dimension.Name & "." & Level.Heirarchy.Name
                        mvarQueryInternalBase.ItemUniqueName = Level.Dimension.UniqueName & "." & Level.Heirarchy.UniqueName
                    Else
                        mvarQueryInternalBase.ShortName = Level.Dimension.Name
                        mvarQueryInternalBase.ItemUniqueName = Level.Dimension.UniqueName
                    End If
                    ' The friendly name wraps the short name in the localised replace-dimension
                    ' text, for example "<text>(Time.Fiscal)".
                    mvarQueryInternalBase.FriendlyName = CubePlayerLocalization.Z0006_REPLACE_DIMENSION & "(" & mvarQueryInternalBase.ShortName & ")"
                End If

                ' The sum/average rework only runs when TestingMod_SumAndAverage is set and the
                ' current grid result has table operations.
                If TestingMod_SumAndAverage Then

                    If QueryTableResult.TableOperationsList.Count > 0 Then

                        ' The new MDX, without any additional rows or columns, is stored as the
                        ' base for later operations. It is then read back and used to build a
                        ' fresh result.
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDX)

                        Dim MDX2fix = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                        'Me aseguro que el QueryTableResult contiene ya al menos correcto ese codigo MDX
                        Dim qresult = New QueryTableResult(nuevaQueryTableResult.SelectedCube,
                                                             MDX2fix,
                                                             nuevaQueryTableResult.CPRowQueryHierarchies,
                                                             nuevaQueryTableResult.CPColumnQueryHierarchies,
                                                             False)

                        'Uso estas para aplicar despues de Reemplazo de una dimension
                        'Ojo: 27-04-2020
                        qresult.TableOperationsList = nuevaQueryTableResult.TableOperationsList

                        ' Measures are filtered as before, taken from the current grid result. Any
                        ' exception in this block is swallowed, and the code goes on with whatever
                        ' state it reached.
                        Try
                            For Each qmeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
                                If Not (qmeasure.MeasureCaption.Contains(SUMA_STRING) OrElse
                                    qmeasure.MeasureCaption.Contains(AVG_STRING)) Then
                                    qresult.QueryMeasures.Add(qmeasure)
                                End If
                            Next

                            Select Case posDesdelaDerecha
                                Case 1

                                    ' Removes the replaced hierarchy, matched by unique name, from
                                    ' the rebuilt row list. The loop exits right after Remove so
                                    ' enumeration does not continue over the changed collection.
                                    ' The new level's hierarchy is then added to the chosen
                                    ' result's row list.
                                    For Each heirarquia As Heirarchy In qresult.CPRowQueryHierarchies
                                        If heirarquia.UniqueName.Equals(Heirarchy.UniqueName) Then
                                            qresult.CPRowQueryHierarchies.Remove(heirarquia)
                                            Exit For
                                        End If
                                    Next

                                    nuevaQueryTableResult.CPRowQueryHierarchies.Add(Level.Heirarchy)

                                Case 0

                                    ' Same handling for the column axis, with posDesdelaDerecha at
                                    ' 0.
                                    For Each heirarquia As Heirarchy In qresult.CPColumnQueryHierarchies
                                        If heirarquia.UniqueName.Equals(Heirarchy.UniqueName) Then
                                            qresult.CPColumnQueryHierarchies.Remove(heirarquia)
                                            Exit For
                                        End If
                                    Next

                                    nuevaQueryTableResult.CPColumnQueryHierarchies.Add(Level.Heirarchy)

                            End Select
                        Catch ex As Exception

                        End Try

                        ' The plain replaced MDX is saved before
                        ' AdditionalRowsAndColumnsCalculation changes the MDX variable.
                        TableOperationsBaseMDX = MDX

                        ' Its return value replaces the MDX that will be executed, built from the
                        ' rebuilt result and the plain MDX.
                        MDX = AdditionalRowsAndColumnsCalculation(MySender, e,
                                                                      qresult,
                                                                      MDX)

                    End If

                End If

                ' Executes the final MDX. This is either the plain replacement or the version
                ' returned by the sum/average rework.
                LetsExecute(MDX)
            End If

        End Sub


#End Region

    End Class

End Namespace
