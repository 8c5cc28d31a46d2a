' Handles two context-menu commands on the cube table: one lets the user choose which MDX cell
' properties the current query returns, and the other lets the user pick members of a hierarchy
' and narrows the column or row axis to them. Both commands first check that a query result, its
' cell set and the current cube exist, then show a modal dialog. They then rebuild the MDX from
' the result's WITH clause, axis 0 and axis 1 sets, dimension properties, cube name and WHERE
' clause. The text goes through CommonRoutines.OptimizeMdxCommand, a new QueryHistory is stored in
' mvarQueryInternalBase, and ExecuteInternalQuery runs the query.
Imports GarroTix.Orion
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Symbols
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Renaming

Imports DCS = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CubeSourceDimensionChooseMethodEnum
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.My.Resources
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region "events"

        ''' <summary>
        ''' Shows the cell properties dialog, pre-ticked from the current CELL PROPERTIES clause,
        ''' and re-runs the current query with the clause built from the user's choices.
        ''' </summary>
        Private Sub OnMenuCellProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCellProperties.Click

            Call CheckForDesigner()

            ' In designer mode the command is forwarded to DesignerCommandClick and no query is
            ' built here. IsItDesigner is cleared first, so the forwarded call is not treated as a
            ' designer click again. Errors are passed to Orion.Utility.E.
            If IsItDesigner = True Then
                Try
                    IsItDesigner = False
                    Call DesignerCommandClick(sender, Nothing, "CellProperties", False, "", Nothing, "", "", Nothing, Nothing)
                Catch ex As Exception
                    Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If

            Dim memberName As String = ""
            Dim memberAlias As String = ""
            Dim memberDimension As String = ""

            Dim tai As TableAxisIndexEnum = -1

            Dim sqlNoMeasures As String = ""

            ' Without a result cell set or a current cube there is no query to rebuild, so the
            ' command does nothing.
            If QueryTableResult Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub

            If sender Is Nothing Then Exit Sub
            ' GetType Is compares the exact runtime type, so a sender of a class derived from
            ' ToolStripMenuItem is also rejected.
            If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub
            Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If mnu Is Nothing Then Exit Sub

            Dim bCellBackColor As Boolean = False
            Dim bCellForeColor As Boolean = False
            Dim bCellFontFlags As Boolean = False
            Dim bCellFontSize As Boolean = False
            Dim bCellValue As Boolean = False
            Dim bCellFormatString As Boolean = False
            Dim bCellFormattedValue As Boolean = False
            Dim bCellNonEmptyBehavior As Boolean = False
            Dim bCellCellOrdinal As Boolean = False
            Dim bCellSolveOrder As Boolean = False
            Dim bCellEvaluationList As Boolean = False
            Dim wasSelectedOverSumming As Boolean = False

            Dim bChecked As Boolean = False

            ' In Visual Basic, a Nothing string compares equal to "", so a missing clause counts
            ' as no clause and every flag stays False.
            If QueryTableResult.CellPropertiesClause <> "" Then
                sqlNoMeasures = QueryTableResult.CellPropertiesClause
                bChecked = True

                ' A clause with a single property has no comma and splits into one element, which
                ' is read the same way as a longer list.
                Dim spt0 As String() = Split(sqlNoMeasures, ",")
                ' Each entry is trimmed and upper-cased before matching, so " back_color" still
                ' sets the back color flag. Unknown names are ignored.
                For Each s1 As String In spt0
                    If s1.Trim.ToUpper = "BACK_COLOR" Then
                        bCellBackColor = True
                    ElseIf s1.Trim.ToUpper = "FORE_COLOR" Then
                        bCellForeColor = True
                    ElseIf s1.Trim.ToUpper = "VALUE" Then
                        bCellValue = True
                    ElseIf s1.Trim.ToUpper = "FORMAT_STRING" Then
                        bCellFormatString = True
                    ElseIf s1.Trim.ToUpper = "FONT_FLAGS" Then
                        bCellFontFlags = True
                    ElseIf s1.Trim.ToUpper = "FONT_SIZE" Then
                        bCellFontSize = True
                    ElseIf s1.Trim.ToUpper = "FORMATTED_VALUE" Then
                        bCellFormattedValue = True
                    ElseIf s1.Trim.ToUpper = "NON_EMPTY_BEHAVIOR" Then
                        bCellNonEmptyBehavior = True
                    ElseIf s1.Trim.ToUpper = "CELL_ORDINAL" Then
                        bCellCellOrdinal = True
                    ElseIf s1.Trim.ToUpper = "SOLVE_ORDER" Then
                        bCellSolveOrder = True
                    ElseIf s1.Trim.ToUpper = "CELL_EVALUATION_LIST" Then
                        bCellEvaluationList = True
                    End If

                Next
            End If

            Try
                Dim wasSubcriptionChanged As Boolean = False

                Dim dlg As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCellProperties("", "")
                ' The dialog only gets "2000" for a SQL 2000 server; every other server type is
                ' reported as "2005".
                If Me.mvarCurrentCube.ServerType = OlapServerType.Sql2000 Then
                    dlg.serverIs = "2000"
                Else
                    dlg.serverIs = "2005"
                End If
                dlg.IsItDesigner = False

                ' CellPropertiesActive tells the dialog whether the query has a cell properties
                ' clause at all, separate from which properties are ticked.
                If bChecked = True Then
                    dlg.CellPropertiesActive = True
                Else
                    dlg.CellPropertiesActive = False
                End If

                dlg.cell_BACK_COLOR = bCellBackColor
                dlg.cell_FORE_COLOR = bCellForeColor
                dlg.cell_FONT_FLAGS = bCellFontFlags
                dlg.cell_FONT_SIZE = bCellFontSize
                dlg.cell_VALUE = bCellValue
                dlg.cell_FORMAT_STRING = bCellFormatString
                dlg.cell_FORMATTED_VALUE = bCellFormattedValue
                dlg.cell_NON_EMPTY_BEHAVIOR = bCellNonEmptyBehavior
                dlg.cell_CELL_ORDINAL = bCellCellOrdinal
                dlg.cell_SOLVE_ORDER = bCellSolveOrder
                dlg.cell_CELL_EVALUATION_LIST = bCellEvaluationList

                dlg.ImageList16 = Me.ImageList16
                dlg.ImageList16Olap = Me.ImageList16Olap
                dlg.SetButtonIcons()

                dlg.ShowDialog()
                ' The choices are read back only when the user confirms. On cancel,
                ' wasSubcriptionChanged stays False and the method returns below without running a
                ' query.
                If dlg.DialogOk = True Then
                    wasSubcriptionChanged = True

                    bCellBackColor = dlg.cell_BACK_COLOR
                    bCellForeColor = dlg.cell_FORE_COLOR
                    bCellFontFlags = dlg.cell_FONT_FLAGS
                    bCellFontSize = dlg.cell_FONT_SIZE
                    bCellValue = dlg.cell_VALUE
                    bCellFormatString = dlg.cell_FORMAT_STRING
                    bCellFormattedValue = dlg.cell_FORMATTED_VALUE
                    bCellNonEmptyBehavior = dlg.cell_NON_EMPTY_BEHAVIOR
                    bCellCellOrdinal = dlg.cell_CELL_ORDINAL
                    bCellSolveOrder = dlg.cell_SOLVE_ORDER
                    bCellEvaluationList = dlg.cell_CELL_EVALUATION_LIST
                    wasSelectedOverSumming = True

                    ' bChecked now follows the dialog's on/off switch. If the user turns it off,
                    ' no CELL PROPERTIES clause is appended below, which drops the clause from the
                    ' query.
                    bChecked = dlg.CellPropertiesActive
                End If
                ' All dialog values are copied into locals before the dialog is closed and
                ' disposed.
                dlg.Close()
                dlg.Dispose()

                dlg = Nothing

                If wasSubcriptionChanged = False Then Exit Sub

                ' Builds the clause with one line per ticked property, each ending in a comma. For
                ' example, with only BACK_COLOR and VALUE ticked, the text becomes "CELL
                ' PROPERTIES", a blank line, "BACK_COLOR," and "VALUE,".
                If bChecked Then
                    sqlNoMeasures = "CELL PROPERTIES" & vbNewLine

                    If bCellBackColor Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "BACK_COLOR,"
                    End If

                    If bCellForeColor Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "FORE_COLOR,"
                    End If

                    If bCellFontFlags Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "FONT_FLAGS,"
                    End If

                    If bCellFontSize Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "FONT_SIZE,"
                    End If

                    If bCellValue Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "VALUE,"
                    End If

                    If bCellFormatString Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "FORMAT_STRING,"
                    End If

                    If bCellFormattedValue Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "FORMATTED_VALUE,"
                    End If

                    If bCellNonEmptyBehavior Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "NON_EMPTY_BEHAVIOR,"
                    End If

                    If bCellCellOrdinal Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "CELL_ORDINAL,"
                    End If

                    If bCellSolveOrder Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "SOLVE_ORDER,"
                    End If

                    If bCellEvaluationList Then
                        sqlNoMeasures = sqlNoMeasures & vbNewLine & "CELL_EVALUATION_LIST,"
                    End If

                    ' Drops the last character, which is the trailing comma of the last appended
                    ' property. In the example above, "VALUE," becomes "VALUE".
                    If sqlNoMeasures.Length > 2 Then
                        sqlNoMeasures = sqlNoMeasures.Substring(0, sqlNoMeasures.Length - 1)
                    End If

                End If

                Dim qtrX As QueryTableResult

                ' When sum or average operations exist and a base MDX was stored under
                ' "TableOperationsBaseMDX", the query is rebuilt from that stored base rather than
                ' from the displayed result. This keeps added sum and average rows and columns out
                ' of the base.
                If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    Dim _queryfromSUMMERZU As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                    ' The temporary result reuses the cube and the row and column hierarchies of
                    ' the current result. It also shares the current TableOperationsList, so the
                    ' operations can be applied again afterwards.
                    qtrX = New QueryTableResult(Me.QueryTableResult.SelectedCube, _queryfromSUMMERZU, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                    qtrX.DisplayMode = Me.QueryTableResult.DisplayMode
                    qtrX.TableOperationsList = Me.QueryTableResult.TableOperationsList

                    Try
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are the
                        ' generated sum and average measures, so they are left out. All other
                        ' measures are copied.
                        For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures
                            If qm.MeasureCaption.Contains(SUMA_STRING) OrElse qm.MeasureCaption.Contains(AVG_STRING) Then
                            Else
                                qtrX.QueryMeasures.Add(qm)
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                Else
                    ' Without table operations, the displayed result itself is the source for the
                    ' rebuilt query.
                    qtrX = Me.QueryTableResult
                End If

                Dim axisYmdx As String = ""
                Dim axisZmdx As String = ""
                Dim axisYdimPropXmdx As String = ""
                Dim axisZdimPropXmdx As String = ""
                Dim sql41 As String = ""
                ' Axis object 0 supplies the column set and axis object 1 supplies the row set.
                ' Each is split into its set text and its DIMENSION PROPERTIES list.
                If qtrX.QueryAxisObjects.Count > 0 Then
                    axisZmdx = qtrX.QueryAxisObjects(0).NoDimensionPropertiesString
                    axisZdimPropXmdx &= qtrX.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If qtrX.QueryAxisObjects.Count > 1 Then
                    axisYmdx = qtrX.QueryAxisObjects(1).NoDimensionPropertiesString
                    axisYdimPropXmdx &= qtrX.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' A query is only built when axis 0 has a set. If it is empty, sql41 stays empty
                ' and nothing is executed below.
                If axisZmdx <> "" Then

                    If qtrX.WithClause <> "" Then
                        ' The pieces are joined with "|" markers, and the whole string is then
                        ' passed to OptimizeMdxCommand. New pieces should follow the same pattern.
                        sql41 &= "WITH" & "|" & qtrX.WithClause & "|"
                    End If

                    sql41 &= "SELECT" & "|"
                    ' NON EMPTY is kept on each axis only where the current result has it defined,
                    ' so the rebuilt query returns the same cells.
                    If qtrX.IsNonEmptyDefinedOnColumn = True Then
                        sql41 &= "NON EMPTY" & "|"
                    End If
                    sql41 &= axisZmdx & "|"

                    If axisZdimPropXmdx <> "" Then
                        sql41 &= "DIMENSION PROPERTIES" & "|"
                        sql41 &= axisZdimPropXmdx & "|"
                    End If
                    sql41 &= "ON AXIS(0)" & "|"
                    ' The row axis is optional here, so a query with only columns is rebuilt as a
                    ' one-axis SELECT.
                    If axisYmdx <> "" Then
                        sql41 &= "," & "|"
                        If qtrX.IsNonEmptyDefinedOnRow = True Then
                            sql41 &= "NON EMPTY" & "|"
                        End If
                        sql41 &= axisYmdx & "|"
                        If axisYdimPropXmdx <> "" Then
                            sql41 &= "DIMENSION PROPERTIES" & "|"
                            sql41 &= axisYdimPropXmdx & "|"
                        End If
                        sql41 &= "ON AXIS(1)" & "|"
                    End If
                    sql41 &= "FROM" & "|"
                    sql41 &= qtrX.CubeName & "|"
                    If qtrX.WhereClause <> "" Then
                        sql41 &= "WHERE" & "|" & qtrX.WhereClause
                    End If

                    ' The new clause is appended after a "||" marker, and only when the dialog
                    ' left cell properties switched on.
                    If bChecked AndAlso sqlNoMeasures <> "" Then
                        sql41 &= "||" & sqlNoMeasures
                    End If

                    sql41 = CommonRoutines.OptimizeMdxCommand(sql41)

                End If

                ' A fresh history entry labelled "Cell properties" replaces mvarQueryInternalBase
                ' before the query runs. This happens even when sql41 is empty.
                Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.CellProperties)
                Me.mvarQueryInternalBase.ShortName = "Cell properties"
                Me.mvarQueryInternalBase.ItemUniqueName = "Cell properties"
                Me.mvarQueryInternalBase.FriendlyName = "Cell properties"

                ' The plain rebuilt query is saved as the new base MDX before
                ' AdditionalRowsAndColumnsCalculation adds the sum and average parts. A later
                ' rebuild therefore starts again from the query without them.
                If TestingMod_SumAndAverage = True Then
                    If qtrX.TableOperationsList.Count > 0 AndAlso sql41 <> "" Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", sql41)
                        Me.TableOperationsBaseMDX = sql41
                        sql41 = AdditionalRowsAndColumnsCalculation(sender, e, qtrX, sql41)
                    End If
                End If

                ' An empty query means axis 0 had no set, so nothing is sent to the server.
                If sql41 <> "" Then
                    Call Me.ExecuteInternalQuery(sql41, False)
                End If


            Catch ex As Exception
                ' Any failure in the dialog or the rebuild is shown to the user, and the cursor is
                ' reset to the default.
                MessageBox.Show(ex.Message)
                Me.Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Opens DialogIsolateDimensionMembers for the hierarchy of the clicked member. It then
        ''' wraps the column or row set of the current query in Filter with the MDX returned by the
        ''' dialog, and runs the result.
        ''' </summary>
        Private Sub OnMenuAddSumms(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim DontLoadResursive As Boolean = False

            If DontLoadResursive Then
                OnMenuCellProperties(sender, e)
                Exit Sub
            End If

            Dim memberHeirarchy As String = ""
            Dim classicMdx As String = ""
            Dim sqlNoMeasures As String = ""

            Dim tai As TableAxisIndexEnum = -1

            If QueryTableResult Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub

            If sender Is Nothing Then Exit Sub

            If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub
            Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If mnu Is Nothing Then Exit Sub
            ' The menu item's Tag holds the clicked member. Without it the hierarchy cannot be
            ' found.
            If mnu.Tag Is Nothing Then Exit Sub
            Dim qmem As QueryTableParserMembers = Nothing
            Dim qmemX As QueryAdomdCellMembers = Nothing
            Dim qmemXX As QueryTableParserMember = Nothing

            Dim qmm As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            ' The Tag may be a parser member or an ADOMD Member; each type yields the hierarchy
            ' unique name, the member list for the dialog and the axis. Any other Tag type leaves
            ' the hierarchy empty, and the check below returns.
            Select Case True
                Case mnu.Tag.GetType Is GetType(QueryTableParserMember)
                    qmemXX = CType(mnu.Tag, QueryTableParserMember)
                    memberHeirarchy = qmemXX.HierarchyUniqueName
                    qmem = Me.QueryTableResult.GetDimensionMembers(qmemXX, True)
                    tai = qmemXX.TableAxisIndex

                Case mnu.Tag.GetType Is GetType(AdomdClient.Member)
                    qmm = CType(mnu.Tag, AdomdClient.Member)
                    memberHeirarchy = Me.mvarCurrentCube.GetParentHeirarchyUniqueName(qmm)
                    qmemX = Me.QueryTableResult.GetDimensionMembers(qmm, Me.GetTableAxisIndex(qmm))
                    tai = Me.GetTableAxisIndex(qmm)
            End Select

            ' An axis index of 1 is checked against the row count, and any other index against the
            ' column count. Above 1000 items, the user is asked first, and answering No cancels
            ' the command.
            If tai = 1 Then

                If Not Me.QueryTableResult Is Nothing AndAlso Me.QueryTableResult.RowCount > 1000 Then
                    If MessageBox.Show("" & "Table has " & QueryTableResult.RowCount.ToString & " rows to load into dialog box." & vbCrLf & vbCrLf & "This operation can take lots of time." & vbCrLf & "Reconsider to do operation one member by time." & vbCrLf & vbCrLf & "Do you want to proceed with loading elements to dialog box?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                End If
            Else
                If Not Me.QueryTableResult Is Nothing AndAlso Me.QueryTableResult.ColumnCount > 1000 Then
                    If MessageBox.Show("" & "Table has " & QueryTableResult.ColumnCount.ToString & " columns to load into dialog box." & vbCrLf & vbCrLf & "This operation can take lots of time." & vbCrLf & "Reconsider to do operation one member by time." & vbCrLf & vbCrLf & "Do you want to proceed with loading elements to dialog box?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                End If
            End If

            If memberHeirarchy = "" Then Exit Sub
            ' An axis index of -1 means neither Tag type matched, so there is no axis to filter.
            If tai = CType(-1, TableAxisIndexEnum) Then Exit Sub

            Dim currHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = mvarCurrentCube.HeirarchyFromUniqueName(memberHeirarchy)
            If currHeirarchy Is Nothing Then Exit Sub

            Dim frm As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogIsolateDimensionMembers(currHeirarchy, False)
            frm.ImageList16 = Me.ImageList16
            frm.ImageList16Olap = Me.ImageList16Olap
            frm.SetButtonIcons()
            ' The dialog gets whichever member list was found: the parser members for a parser
            ' Tag, the ADOMD cell members for a Member Tag.
            Select Case True
                Case Not qmem Is Nothing
                    frm.Members = qmem
                Case Not qmemX Is Nothing
                    frm.Members = qmemX
            End Select

            ' The current WITH clause is passed in, so the dialog sees the calculated members
            ' already defined in the query.
            frm.WithMemberExpression = Me.QueryTableResult.WithClause

            frm.ShowDialog(Me)

            Dim wasSelected As Boolean = False
            ' Only a confirmed dialog supplies the filter MDX. On cancel, classicMdx stays empty
            ' and no query is built below.
            If frm.DialogOk Then
                classicMdx = frm.MdxCommand
                sqlNoMeasures = frm.WithMemberExpression
                wasSelected = True
            End If
            frm.Close()
            frm.Dispose()
            frm = Nothing

            ' Returns focus to this control after the modal dialog closes.
            Me.BringToFront()

            If wasSelected Then
                ' The designer check runs only after a confirmed selection. In designer mode the
                ' filter MDX is handed to DesignerCommandClick, and no query is run here.
                CheckForDesigner()

                If IsItDesigner = True Then
                    Try
                        IsItDesigner = False

                        ' A hierarchy whose unique name starts with the measures hierarchy name
                        ' goes through the "IsolateMoreMeasures" command; any other hierarchy goes
                        ' through "Isolate".
                        If currHeirarchy.UniqueName.ToUpper.StartsWith(measuresHUn.ToUpper) Then
                            Call DesignerCommandClick(sender, Nothing, "IsolateMoreMeasures", True, classicMdx, Nothing, "", "", Nothing, Nothing)
                        Else
                            Call DesignerCommandClick(sender, Nothing, "Isolate", True, classicMdx, Nothing, "99", "", Nothing, Nothing)
                        End If

                    Catch ex As Exception
                        Orion.Utility.E(ex)
                    End Try
                    Exit Sub
                End If
            End If


            Dim sql41 As String = ""
            Dim memberName As String = ""

            If classicMdx <> "" Then

                Dim axisYmdx As String = ""
                Dim axisZmdx As String = ""
                Dim axisYdimPropXmdx As String = ""
                Dim axisZdimPropXmdx As String = ""
                If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
                    axisZmdx = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    axisZdimPropXmdx &= Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
                    axisYmdx = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    axisYdimPropXmdx &= Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' For columns, only axis 0 is needed and it is wrapped as Filter(set, condition).
                ' For rows, both axes must exist and axis 1 is wrapped. For example, a row set
                ' "{[A].Members}" with dialog MDX "X" becomes "Filter", "(", "{[A].Members}, ",
                ' "X", ")" joined by "|".
                Select Case tai
                    Case TableAxisIndexEnum.ColumnsAxis
                        If axisZmdx <> "" Then

                            If Me.QueryTableResult.WithClause <> "" Then
                                sql41 &= "WITH" & "|" & Me.QueryTableResult.WithClause & "|"
                            End If

                            sql41 &= "SELECT" & "|"
                            If Me.QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                sql41 &= "NON EMPTY" & "|"
                            End If
                            sql41 &= "Filter" & "|" & "(" & "|"
                            sql41 &= axisZmdx & ", " & "|" & classicMdx & "|"
                            sql41 &= ")" & "|"
                            If axisZdimPropXmdx <> "" Then
                                sql41 &= "DIMENSION PROPERTIES" & "|"
                                sql41 &= axisZdimPropXmdx & "|"
                            End If
                            sql41 &= "ON AXIS(0)" & "|"
                            If axisYmdx <> "" Then
                                sql41 &= "," & "|"
                                If Me.QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                                    sql41 &= "NON EMPTY" & "|"
                                End If
                                sql41 &= axisYmdx & "|"
                                If axisYdimPropXmdx <> "" Then
                                    sql41 &= "DIMENSION PROPERTIES" & "|"
                                    sql41 &= axisYdimPropXmdx & "|"
                                End If
                                sql41 &= "ON AXIS(1)" & "|"
                            End If
                            sql41 &= "FROM" & "|"
                            sql41 &= Me.QueryTableResult.CubeName & "|"
                            If Me.QueryTableResult.WhereClause <> "" Then
                                sql41 &= "WHERE" & "|" & Me.QueryTableResult.WhereClause
                            End If
                            ' An existing CELL PROPERTIES clause is carried over unchanged, after
                            ' two line breaks, so the isolated query returns the same cell
                            ' properties.
                            If Me.QueryTableResult.CellPropertiesClause <> "" Then
                                sql41 &= vbNewLine & vbNewLine & "CELL PROPERTIES" & "|" & Me.QueryTableResult.CellPropertiesClause
                            End If

                            sql41 = CommonRoutines.OptimizeMdxCommand(sql41)
                        End If

                    Case TableAxisIndexEnum.RowsAxis
                        ' Filtering rows needs both axes, because the row set can only be placed
                        ' after the column set.
                        If axisZmdx <> "" AndAlso axisYmdx <> "" Then

                            If Me.QueryTableResult.WithClause <> "" Then
                                sql41 &= "WITH" & "|" & Me.QueryTableResult.WithClause & "|"
                            End If

                            sql41 &= "SELECT" & "|"
                            If Me.QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                sql41 &= "NON EMPTY" & "|"
                            End If
                            sql41 &= axisZmdx & "|"
                            If axisZdimPropXmdx <> "" Then
                                sql41 &= "DIMENSION PROPERTIES" & "|"
                                sql41 &= axisZdimPropXmdx & "|"
                            End If
                            sql41 &= "ON AXIS(0)" & "|"
                            sql41 &= "," & "|"
                            If Me.QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                                sql41 &= "NON EMPTY" & "|"
                            End If
                            sql41 &= "Filter" & "|" & "(" & "|"
                            sql41 &= axisYmdx & ", " & "|" & classicMdx & "|"
                            sql41 &= ")" & "|"
                            If axisYdimPropXmdx <> "" Then
                                sql41 &= "DIMENSION PROPERTIES" & "|"
                                sql41 &= axisYdimPropXmdx & "|"
                            End If
                            sql41 &= "ON AXIS(1)" & "|"
                            sql41 &= "FROM" & "|"
                            sql41 &= Me.QueryTableResult.CubeName & "|"
                            If Me.QueryTableResult.WhereClause <> "" Then
                                sql41 &= "WHERE" & "|" & Me.QueryTableResult.WhereClause
                            End If
                            If Me.QueryTableResult.CellPropertiesClause <> "" Then
                                sql41 &= vbNewLine & vbNewLine & "CELL PROPERTIES" & "|" & Me.QueryTableResult.CellPropertiesClause
                            End If

                            sql41 = CommonRoutines.OptimizeMdxCommand(sql41)
                        End If

                End Select

            End If

            ' The history entry uses the cell properties drill type. Its names are set only when
            ' the hierarchy's unique name differs from its dimension's; otherwise they stay as
            ' constructed.
            Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.CellProperties)
            If currHeirarchy.Dimension.UniqueName <> currHeirarchy.UniqueName Then
                ' For example, hierarchy "H" in dimension "D" gives the short name "D.H". The
                ' friendly name puts the localized isolate text in front of that short name, in
                ' parentheses.
                Me.mvarQueryInternalBase.ShortName = currHeirarchy.Dimension.Name & "." & currHeirarchy.Name
                Me.mvarQueryInternalBase.ItemUniqueName = currHeirarchy.Dimension.UniqueName & "." & currHeirarchy.UniqueName
                Me.mvarQueryInternalBase.FriendlyName = CubePlayerLocalization.Z0013_ISOLATE_MEMBER & "(" & mvarQueryInternalBase.ShortName & ")"
            End If

            ' The query runs only when a Filter query was built. This needs a confirmed dialog, a
            ' known axis and the required axis sets.
            If sql41 <> "" Then
                ExecuteInternalQuery(sql41, False)
            End If

        End Sub

#End Region

    End Class

End Namespace
