' Adds a calculated measure that combines existing measures with a simple arithmetic operator,
' chosen from a grid context menu. The handler works out which query result to use, maps the menu
' text to an operator and finds the measure behind the clicked item, then runs the calculation
' dialog. In designer mode it packs the dialog output into a delimited string for the designer
' command. Otherwise it builds an MDX query that places the new measure beside its sibling members
' on the same axis, records a history entry and executes the query.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports System.Drawing.Design
Imports GarroTix.Common.Tooltips
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Controls.MSOlap80.SerializationClasses
Imports GarroTix.Event.Arguments
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    ''' <summary>
    ''' Raised by a context-menu item whose Tag holds the clicked header, either a parser member or
    ''' an ADOMD member, and whose Text is one of the localized operator captions.
    ''' </summary>
    Private Sub OnMenuCreateSimpleMeasure(ByVal sender As Object, ByVal e As System.EventArgs)

        ' This stays an empty list outside designer mode, so the dialog always receives a non-null
        ' ListView.
        Dim lvDataItems As New System.Windows.Forms.ListView
        CheckForDesigner()
        If IsItDesigner Then
            lvDataItems = GetDesignersMeasureDataItems()
        End If

        Dim qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

        ' When table operations are active and a base MDX without them has been saved, a fresh
        ' result is rebuilt from that base. This keeps the dialog working against the query as it
        ' was before the operation rows and columns were added.
        If (QueryTableResult.TableOperationsList.Count > 0 AndAlso (Not String.IsNullOrEmpty(CStr(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))))) Then
            Dim tableOperationsBaseMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            qtr = New QueryTableResult(QueryTableResult.SelectedCube, tableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            qtr.DisplayMode = QueryTableResult.DisplayMode
            qtr.TableOperationsList = QueryTableResult.TableOperationsList
            ' Measures whose caption contains the sum or average marker are left out, so the
            ' dialog offers only the underlying measures. Any error here is swallowed and leaves a
            ' partly filled measure list.
            Try
                For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                    If (Not (qm.MeasureCaption.Contains(SUMA_STRING)) AndAlso Not (qm.MeasureCaption.Contains(AVG_STRING))) Then
                        qtr.QueryMeasures.Add(qm)
                    End If
                Next
            Catch ex As Exception
            End Try

        Else
            ' With no saved base, the live result is used directly, and it is the same object that
            ' later builds the MDX.
            qtr = QueryTableResult
        End If

        Dim FormatString As String = ""
        Dim solverorder As String = ""
        Dim mdxcommand_noformat As String = ""
        Dim uniquename As String = ""
        Dim caption As String = ""
        Dim withexpression As String = ""

        If sender Is Nothing Then Return
        ' The exact runtime type is compared, so a class derived from ToolStripMenuItem also makes
        ' the handler return. These checks run after the result choice above, which has no side
        ' effects beyond building qtr.
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
            Return
        End If
        Dim clickedItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If clickedItem Is Nothing Then Return
        If clickedItem.Tag Is Nothing Then Return


        Dim eOperator As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.Sum

        ' The match is against localized resource text, so the menu captions must use the same
        ' resources. Text that matches no case keeps the Sum default.
        Select Case clickedItem.Text
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_SUM
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.Sum
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_DIFFERENCE
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.Difference
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_DIFFERENCE_PERCENT
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.DifferenceInPercent
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_RATIO
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.Ratio
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_MARKUP
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.Markup
            Case My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_PRODUCT
                eOperator = DialogMeasureCalculateSimple.OperatorEnum.Product
        End Select

        Dim qmMeasure1 As QueryMeasure = Nothing
        ' Measure lookup is by unique name in the chosen result's measure collection. A Tag of any
        ' other type leaves qmMeasure1 as Nothing.
        Select Case True
            Case clickedItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                qmMeasure1 = qtr.QueryMeasures(DirectCast(clickedItem.Tag, QueryTableParserMember).UniqueName)
            Case clickedItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                qmMeasure1 = qtr.QueryMeasures(DirectCast(clickedItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName)
        End Select


        Dim dialogWithExpression As String = ""
        Dim vValue1 As Double = 0
        Dim vValue2 As Double = 0

        Dim M1 As Object

        Dim M2 As Object

        Dim Operation As Integer = 0

        Dim MeasureName As String = ""
        ' Any failure while building, showing or reading the dialog is logged. uniquename and
        ' withexpression then stay empty, and the method exits at the checks below.
        Dim dlg As DialogMeasureCalculateSimple = Nothing
        Try

            ' The server-side definition is preferred when the measure maps to one; otherwise the
            ' dialog is initialised from the query measure itself.
            Dim sm As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = QueryMeasureToServerMeasure(qmMeasure1)

            dlg = New DialogMeasureCalculateSimple(qtr, eOperator, lvDataItems, "rowdatasource")
            dlg.ImageList16 = ImageList16
            dlg.ImageList16Olap = ImageList16Olap

            If Not sm Is Nothing Then
                dlg.InitialiseControlState(sm)
            Else
                dlg.InitialiseControlState(qmMeasure1)
            End If
            dlg.SetButtonIcons()

            dlg.ShowDialog()
            If dlg.DialogOk Then
                MeasureName = dlg.MeasureName
                uniquename = dlg.UniqueName
                withexpression = dlg.MdxCommand

                ' The WITH member clause is appended only when the dialog produced a main command.
                ' An empty command therefore stays empty and stops the method at the exit check
                ' below.
                If withexpression <> "" Then
                    withexpression = withexpression & dlg.WithMemberExpression
                End If

                FormatString = dlg.myFormatString
                solverorder = dlg.mySolverOrder
                mdxcommand_noformat = dlg.mvarMdxCommand_NoFormat

                caption = dlg.caption
                dialogWithExpression = dlg.withexpression
                ' The dialog's operation code is shifted by 200 before it goes to the designer
                ' command as text; this offset is the value DesignerCommandClick receives.
                Operation = dlg.Operation + 200
                vValue1 = dlg.v1
                vValue2 = dlg.v2
                M1 = dlg.M1
                M2 = dlg.M2

            End If

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        Finally
            ' Runs on OK, Cancel and error alike, so the dialog is always closed and disposed once
            ' it has been created.
            If Not dlg Is Nothing Then
                dlg.Close()
                dlg.Dispose()
                dlg = Nothing
            End If
        End Try


        Dim QueryMeasure1 As QueryMeasure
        ' Operands that come back as query measures are replaced by their server measure; other
        ' operand objects pass through unchanged. On cancel both stay Nothing.
        Dim FirstMember As Object = M1
        If Not M1 Is Nothing AndAlso M1.GetType Is GetType(QueryMeasure) Then
            QueryMeasure1 = DirectCast(M1, QueryMeasure)
            Dim ServerMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = QueryMeasureToServerMeasure(QueryMeasure1)
            FirstMember = ServerMeasure
        End If

        Dim SecondMember As Object = M2

        ' QueryMeasure1 is reused here, and the second operand gets the same conversion as the
        ' first.
        If Not M2 Is Nothing AndAlso M2.GetType Is GetType(QueryMeasure) Then
            QueryMeasure1 = DirectCast(M2, QueryMeasure)
            Dim ServerMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = QueryMeasureToServerMeasure(QueryMeasure1)
            SecondMember = ServerMeasure
        End If

        ' Both values are set only by a confirmed dialog, so cancel or a logged failure ends the
        ' method here.
        If uniquename = "" Then Exit Sub
        If withexpression = "" Then Exit Sub
        ' In designer mode nothing is queried; the result goes to the designer, and any exception,
        ' including one from the base measure name, is logged.
        If IsItDesigner Then
            Try

                Dim _designer As String = ""

                ' Each field is a two-letter key, the "€:" separator, its value and the "|<||>|"
                ' terminator, e.g. "UN€:" & name & "|<||>|". The designer side must parse this
                ' exact layout.
                _designer &= "UN€:" & uniquename & "|<||>|"
                _designer &= "CA€:" & caption & "|<||>|"
                _designer &= "WI€:" & withexpression & "|<||>|"
                _designer &= "FO€:" & FormatString & "|<||>|"
                _designer &= "SO€:" & solverorder & "|<||>|"
                _designer &= "NW€:" & mdxcommand_noformat & "|<||>|"
                _designer &= "BA€:" & qmMeasure1.MeasureName & "|<||>|"
                _designer &= "WA€:" & dialogWithExpression & "|<||>|"

                ' Designer mode is cleared before the command is sent, so later menu actions on
                ' this source take the query path.
                IsItDesigner = False

                DesignerCommandClick(sender, Nothing, "CalcMeasure", True, _designer, Nothing, Operation.ToString(), "", FirstMember, SecondMember)

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            ' QueryString collects unique names joined by " ,|". For two siblings A and B and a
            ' new measure X it becomes "A ,|B ,|X".
            Dim QueryString As String = ""
            Dim qm As QueryTableParserMember = Nothing
            Dim qmd As QueryTableParserMembers = Nothing
            Dim qam As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            Dim qams As QueryAdomdCellMembers = Nothing

            ' Siblings come from the same dimension as the clicked member. Parser members supply
            ' their own axis, while ADOMD members have theirs looked up with GetTableAxisIndex.
            Select Case True
                Case clickedItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    qm = DirectCast(clickedItem.Tag, QueryTableParserMember)
                    qmd = qtr.GetDimensionMembers(qm, True)
                    If Not qmd Is Nothing AndAlso qmd.Count > 0 Then
                        For i As Integer = 0 To qmd.Count - 1
                            If Not QueryString = "" Then
                                QueryString &= " ,|"
                            End If
                            QueryString &= DirectCast(qmd.Item(i), QueryTableParserMember).UniqueName
                        Next
                    End If
                Case clickedItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    qam = DirectCast(clickedItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    qams = qtr.GetDimensionMembers(qam, GetTableAxisIndex(qam))
                    If Not qams Is Nothing AndAlso qams.Count > 0 Then
                        For i As Integer = 0 To qams.Count - 1
                            If Not QueryString = "" Then
                                QueryString &= " ,|"
                            End If
                            QueryString &= DirectCast(qams.Item(i), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        Next
                    End If
            End Select

            ' The new measure always goes last, after the existing siblings.
            If Not QueryString = "" Then QueryString &= " ,|"
            QueryString &= uniquename

            Dim s As String = ""

            Dim SecondPartBase As String = ""
            If Not QueryString = "" Then
                Select Case True
                    Case Not qm Is Nothing
                        ' The current dimensions of the clicked axis are collected first, so the
                        ' insert MDX rebuilds that axis with the member list and the WITH clause.
                        ' An axis that is neither row nor column leaves s empty, and nothing runs.
                        Select Case qm.TableAxisIndex
                            Case TableAxisIndexEnum.ColumnAxis
                                Dim cps1 As New GarroTix.Strings.CPStrings
                                qtr.ExtractColumnDimensions(cps1, True)
                                s = qtr.GetInsertDimensionMdx(qm.Level.Heirarchy, cps1, QueryString, withexpression, TableAxisIndexEnum.ColumnAxis, True, True)
                            Case TableAxisIndexEnum.RowAxis
                                Dim cps1 As New GarroTix.Strings.CPStrings
                                qtr.ExtractRowDimensions(cps1, True)
                                s = qtr.GetInsertDimensionMdx(qm.Level.Heirarchy, cps1, QueryString, withexpression, TableAxisIndexEnum.RowAxis, True, True)
                        End Select

                    Case Not qam Is Nothing
                        Select Case GetTableAxisIndex(qam)
                            Case TableAxisIndexEnum.ColumnAxis
                                Dim cps1 As New GarroTix.Strings.CPStrings
                                qtr.ExtractColumnDimensions(cps1, True)
                                ' An ADOMD member does not carry its hierarchy here, so it is
                                ' resolved through the current cube.
                                s = qtr.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(qam), cps1, QueryString, withexpression, TableAxisIndexEnum.ColumnAxis, True, True)

                            Case TableAxisIndexEnum.RowAxis
                                Dim cps1 As New GarroTix.Strings.CPStrings
                                qtr.ExtractRowDimensions(cps1, True)
                                s = qtr.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(qam), cps1, QueryString, withexpression, TableAxisIndexEnum.RowAxis, True, True)

                        End Select
                End Select

                ' The optimised text is what gets stored as the base and executed below.
                s = CommonRoutines.OptimizeMdxCommand(s)

                ' The result's cell properties are reattached so the new query returns the same
                ' cell properties as the current one.
                If s <> "" AndAlso qtr.CellPropertiesClause <> "" Then
                    s &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
                End If
            End If

            If s <> "" Then
                ' The history entry must exist before the query runs, so this step is recorded
                ' under the measure's short and unique names.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Add_Calculated_Measure)

                mvarQueryInternalBase.ShortName = MeasureName
                mvarQueryInternalBase.ItemUniqueName = uniquename
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0015_ADD_CALC_MEAUSRE & "(" & mvarQueryInternalBase.ShortName & ")"

                If TestingMod_SumAndAverage Then
                    If qtr.TableOperationsList.Count > 0 Then

                        ' The query is saved before the sum and average rows and columns are
                        ' added, which gives the next call a clean base to rebuild from at the top
                        ' of this method.
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", s)
                        TableOperationsBaseMDX = s
                        ' The executed query is the version with the table operations added, while
                        ' the base saved above does not include them.
                        s = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, qtr, s)
                    End If

                End If


                ' Only a non-empty query reaches execution; an empty s leaves the grid and history
                ' unchanged.
                ExecuteInternalQuery(s, False)

            End If


        End If
    End Sub
End Class
End Namespace
