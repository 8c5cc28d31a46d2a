' Handles the context-menu command that builds a simple calculated (math) measure from a measure
' or axis member clicked in the cube player table. The handler resolves the clicked item to a
' QueryMeasure. It then shows DialogMeasureCalculateSimple to collect the name, formula, format,
' solve order and two operand measures, and stops when the dialog yields no unique name or MDX. In
' designer mode the results are packed into a delimited string and passed to DesignerCommandClick.
' Otherwise a Server.Measure template of type "299" is filled from the operands, its WITH MEMBER
' expression is inserted beside the clicked member's axis in a new MDX statement, and that
' statement is recorded in the query history and executed. When table operations are active, the
' statement is rebuilt from the stored base MDX so that previously generated sum and average
' measures are not carried over.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports System.Data
Imports System
Imports System.Windows.Forms
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubesPlayerResizeBar
Imports GarroTix.Controls.InteropGrid.VWG
Imports GarroTix.Controls
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common
Imports GarroTix.Common.GridSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    ''' <summary>
    ''' Expects a ToolStripMenuItem whose Tag is the clicked QueryTableParserMember or ADOMD Member;
    ''' any other sender, or a Tag of Nothing, ends the handler before the dialog opens. The
    ''' designer flag set at the start decides between the two output paths at the end.
    ''' </summary>
    Private Sub OnMenuCreateMathMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Starts as an empty ListView; only in designer mode is it replaced by the designer's
        ' measure items, and in either case it is handed to the dialog's constructor.
        Dim lvresult As New ListView
        CheckForDesigner()
        If IsItDesigner = True Then
            lvresult = GetDesignersMeasureDataItems()
        End If

        Dim mvarPrimaryFormat As String = ""
        Dim mvarSolveOrder As String = ""
        Dim mvarMdxCommandBeforeFormat As String = ""
        Dim mvarCaption As String = ""
        Dim mvarWithExpression As String = ""
        If sender Is Nothing = True Then Return
        ' The exact-type comparison rejects classes derived from ToolStripMenuItem as well as all
        ' other senders.
        If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Return

        Dim MnuHandler As ToolStripMenuItem = sender
        If MnuHandler Is Nothing Then Return

        If MnuHandler.Tag Is Nothing Then Return
        Dim mvarOperation As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.Math

        ' Stays Nothing when the Tag is neither of the two member types, and the dialog is then
        ' initialised with Nothing.
        Dim mvarQM As QueryMeasure = Nothing
        Select Case True
            Case MnuHandler.Tag.GetType Is GetType(QueryTableParserMember)
                mvarQM = QueryTableResult.QueryMeasures(DirectCast(MnuHandler.Tag, QueryTableParserMember).UniqueName)
            Case MnuHandler.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                mvarQM = QueryTableResult.QueryMeasures(DirectCast(MnuHandler.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName)
        End Select


        Dim mvarMeasureUniqueName As String = ""
        Dim mvarMeasureName As String = ""
        Dim mvarMeasureMdxCommand As String = ""
        Dim mvarOneSimpleBD As Double = 0.0
        Dim mvarTwoSimpleBD As Double = 0.0

        Dim mvarFormula As String = ""

        Dim M1 As Object = Nothing
        Dim M2 As Object = Nothing
        Try
            Dim newCaption As String = ""

            ' The dialog is initialised from the server-side measure form of the clicked measure
            ' when one is returned, and from the QueryMeasure itself otherwise.
            Dim tmpMeasure As Server.Measure = QueryMeasureToServerMeasure(mvarQM)

            Dim tmpNewQueryTableResult As QueryTableResult = QueryTableResult

            Dim oDCMS As New DialogMeasureCalculateSimple(tmpNewQueryTableResult, mvarOperation, lvresult, "rowdatasource")

            QueryTableResult = tmpNewQueryTableResult
            oDCMS.ImageList16 = ImageList16
            oDCMS.ImageList16Olap = ImageList16Olap

            If tmpMeasure Is Nothing = False Then
                oDCMS.InitialiseControlState(tmpMeasure)
            Else
                oDCMS.InitialiseControlState(mvarQM)
            End If


            oDCMS.SetButtonIcons()
            oDCMS.ShowDialog()



            ' A cancelled dialog leaves the unique name empty, so the check after the Try returns
            ' without building anything.
            If oDCMS.DialogOk = True Then
                mvarMeasureName = oDCMS.MeasureName
                mvarMeasureUniqueName = oDCMS.UniqueName
                mvarMeasureMdxCommand = oDCMS.MdxCommand
                ' The member expression is appended only to a non-empty command; a non-empty
                ' formula from the dialog later replaces the whole command, with-expression
                ' included.
                If mvarMeasureMdxCommand <> "" Then mvarMeasureMdxCommand &= oDCMS.WithMemberExpression

                mvarPrimaryFormat = oDCMS.myFormatString
                mvarSolveOrder = oDCMS.mySolverOrder
                mvarMdxCommandBeforeFormat = oDCMS.mvarMdxCommand_NoFormat
                mvarCaption = oDCMS.caption
                mvarWithExpression = oDCMS.withexpression

                mvarOneSimpleBD = oDCMS.v1
                mvarTwoSimpleBD = oDCMS.v2
                mvarFormula = oDCMS.formula

                If mvarFormula <> "" Then mvarMeasureMdxCommand = mvarFormula

                ' M1 and M2 are the two operand measures chosen in the dialog; they may be
                ' Server.Measure or QueryMeasure objects and are type-tested only further down.
                M1 = oDCMS.M1
                M2 = oDCMS.M2
            End If

            oDCMS.Close()
            oDCMS.Dispose()
            oDCMS = Nothing

        Catch exc As Exception
            ' Clearing the unique name makes any dialog failure end the handler at the check
            ' below, so no partial measure is built.
            mvarMeasureUniqueName = ""
            GarroTix.Orion.Utility.E(exc)
        End Try

        ' Both the unique name and the final command must be non-empty; because of the formula
        ' rule above, a dialog that returns only a formula still passes.
        If mvarMeasureUniqueName = "" Then Return
        If mvarMeasureMdxCommand = "" Then Return


        ' The designer path receives server measures, so QueryMeasure operands are converted here
        ' and other operand types pass through unchanged; the pivot path below still uses the raw
        ' M1 and M2.
        Dim M1i As Object = M1
        If M1 Is Nothing = False AndAlso M1.GetType Is GetType(QueryMeasure) Then
            Dim m1TmpMeasure As Server.Measure
            m1TmpMeasure = QueryMeasureToServerMeasure(M1)
            M1i = m1TmpMeasure
        End If

        Dim M2i As Object = M2
        If M2 Is Nothing = False AndAlso M2.GetType Is GetType(QueryMeasure) Then
            Dim m2TmpMeasure As Server.Measure
            m2TmpMeasure = QueryMeasureToServerMeasure(M2)
            M2i = m2TmpMeasure
        End If

        '------------------------------------------------------------------------------
        'Designer Action
        '------------------------------------------------------------------------------
        If IsItDesigner = True Then

            Try
                Dim mstr As String = ""

                ' Each entry is a key, the marker €:, a value and the terminator |<||>|, so a
                ' unique name X gives UName€:X|<||>|; the string carries the unique name, caption,
                ' full WITH command, format, solve order and TA 99.
                mstr &= "UName€:" & mvarMeasureUniqueName & "|<||>|"
                mstr &= "Caption€:" & mvarCaption & "|<||>|"
                mstr &= "WITH€:" & mvarMeasureMdxCommand & "|<||>|"
                mstr &= "Format€:" & mvarPrimaryFormat & "|<||>|"
                mstr &= "SolveOrder€:" & mvarSolveOrder & "|<||>|"

                mstr &= "TA€:99|<||>|"

                ' The designer flag is cleared before handing over to DesignerCommandClick; each
                ' new menu click calls CheckForDesigner again at its start.
                IsItDesigner = False
                DesignerCommandClick(sender, Nothing, "Math", True, mstr, Nothing, "99", "", M1i, M2i)

            Catch exc As Exception
                GarroTix.Orion.Utility.E(exc)
            End Try

            Return
            '------------------------------------------------------------------------------
            'Matrix Pivot Action
            '------------------------------------------------------------------------------
        Else

            Dim MathNewMdx As String = ""
            Dim mtmpqueryTableParserMembers As QueryTableParserMembers = Nothing
            Dim mtmpqueryTableParserMember As QueryTableParserMember = Nothing
            Dim ptmpqueryAdomdMembers As QueryAdomdCellMembers = Nothing
            Dim mtmpMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            ' Fixed at 99, so the template type passed to MeasureTemplate and stored on the new
            ' measure is 200 + 99 = "299".
            Dim mValidParent As Integer = 99
            Dim newtemplate As Server.Measure

            '0.0.1.2.1.1
            mvarMeasureName = mvarCaption

            Dim mvarUseTableQueryResult As QueryTableResult

            Dim mvarTableOpertationBaseMDX As String
            ' With table operations active and a base MDX stored by an earlier calculation, the
            ' measure is inserted into a fresh result. That result is built from the base MDX with
            ' the current cube, axis hierarchies, display mode and operation list, instead of
            ' using the current result.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                mvarTableOpertationBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                mvarUseTableQueryResult = New QueryTableResult(QueryTableResult.SelectedCube, mvarTableOpertationBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                mvarUseTableQueryResult.DisplayMode = QueryTableResult.DisplayMode
                mvarUseTableQueryResult.TableOperationsList = QueryTableResult.TableOperationsList

                ' An exception while copying stops the copy and leaves only the measures added
                ' before it.
                Try
                    'Set the Query Measures
                    For Each existingQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose captions contain SUMA_STRING or AVG_STRING are the
                        ' generated sum and average measures; they are left out here because
                        ' AdditionalRowsAndColumnsCalculation below generates them again.
                        If existingQueryMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso existingQueryMeasure.MeasureCaption.Contains(AVG_STRING) = False Then
                            mvarUseTableQueryResult.QueryMeasures.Add(existingQueryMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ' Otherwise the current result is used directly, so the dimension extraction and
                ' insertion below read the live query.
                mvarUseTableQueryResult = QueryTableResult
            End If

            'MEASURE FOLDER

            If M1 Is Nothing Then Return
            ' The template's measure group comes from the first operand: its own group for a
            ' Server.Measure, otherwise the cube's default measure group, or the cube's
            ' CPMeasureGroup when there is no default measure.
            If M1.GetType Is GetType(Server.Measure) Then
                Dim csm As Server.Measure = M1
                newtemplate = New Server.Measure(csm.MeasureGroup, MeasureScopeEnum.MeasureTemplate_QueryMeasure)

                ' Names come from the dialog caption assigned above, not from its MeasureName; a
                ' caption of Margin gives measuresHUn followed by .[Margin].
                newtemplate.UniqueName = measuresHUn & ".[" & mvarMeasureName & "]"
                newtemplate.Caption = mvarMeasureName
                newtemplate.MemberCaption = mvarMeasureName
                newtemplate.Name = mvarMeasureName

            ElseIf M1.GetType Is GetType(QueryMeasure) Then

                Dim qm As QueryMeasure = M1

                If mvarCurrentCube.DefaultMeasure Is Nothing = True Then
                    newtemplate = New Server.Measure(mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.MeasureTemplate_QueryMeasure)
                Else
                    newtemplate = New Server.Measure(mvarCurrentCube.DefaultMeasure.MeasureGroup, MeasureScopeEnum.MeasureTemplate_QueryMeasure)
                End If

                newtemplate.UniqueName = measuresHUn & ".[" & mvarMeasureName & "]"
                newtemplate.Caption = mvarMeasureName
                newtemplate.MemberCaption = mvarMeasureName
                newtemplate.Name = mvarMeasureName

            End If

            ' Reached with Nothing when M1 is neither a Server.Measure nor a QueryMeasure, which
            ' ends the handler without a query.
            If newtemplate Is Nothing = True Then Return

            'v8.4.0.7.0.7
            If M1.GetType Is GetType(Server.Measure) Then
                ' A Server.Measure operand contributes its unique name, member expression and
                ' related WITH expressions, while a QueryMeasure operand contributes only its
                ' measure name.
                Dim ct As Server.Measure = M1
                newtemplate.SimpleCalculationMeasure1 = ct.UniqueName
                newtemplate.SimpleCalculationMeasure1withexpression = ct.MemberExpression
                newtemplate.SimpleCalculationMeasure1withexpressionAll = ct.ExtractRelatedWithExpression
            ElseIf M1.GetType Is GetType(QueryMeasure) Then
                Dim cq As QueryMeasure = M1
                newtemplate.SimpleCalculationMeasure1 = cq.MeasureName
            End If


            If M2 Is Nothing = False AndAlso M2.GetType Is GetType(Server.Measure) Then
                Dim dt As Server.Measure = M2
                newtemplate.SimpleCalculationMeasure2 = dt.UniqueName
                newtemplate.SimpleCalculationMeasure2withexpression = dt.MemberExpression
                newtemplate.SimpleCalculationMeasure2withexpressionAll = dt.ExtractRelatedWithExpression
            ElseIf M2 Is Nothing = False AndAlso M2.GetType Is GetType(QueryMeasure) Then
                Dim dq As QueryMeasure = M2
                newtemplate.SimpleCalculationMeasure2 = dq.MeasureName
            End If


            newtemplate.FormatString = mvarPrimaryFormat
            newtemplate.SolveOrder = mvarSolveOrder

            mvarFormula = mvarFormula
            Dim newMeasure As Server.Measure
            ' The formula is stored as the template base and passed as the last argument of
            ' MeasureTemplate, whose returned measure is the one inserted into the query.
            If mValidParent = 99 Then
                newtemplate.TemplateWithMeasureBase = mvarFormula
                newMeasure = newtemplate.MeasureTemplate((200 + mValidParent).ToString, "", "", "", "", "", "", mvarFormula)
            Else
                newMeasure = newtemplate.MeasureTemplate((200 + mValidParent).ToString, "", "", "", "", "", "", "")
            End If

            ' Names and operand references are set directly on the returned measure as well as on
            ' the template, so newMeasure carries them itself.
            newMeasure.IsSimpleCalculation = "YES"
            newMeasure.Name = newtemplate.Name
            newMeasure.Caption = newtemplate.Caption
            newMeasure.MemberCaption = newtemplate.MemberCaption
            newMeasure.UniqueName = newtemplate.UniqueName


            If M1 Is Nothing = False AndAlso M1.GetType Is GetType(Server.Measure) Then
                Dim cssimple As Server.Measure = M1
                newMeasure.SimpleCalculationMeasure1 = cssimple.UniqueName
                newMeasure.SimpleCalculationMeasure1withexpression = cssimple.MemberExpression
                newMeasure.SimpleCalculationMeasure1withexpressionAll = cssimple.ExtractRelatedWithExpression
            ElseIf M1 Is Nothing = False AndAlso M1.GetType Is GetType(QueryMeasure) Then
                Dim cq As QueryMeasure = M1
                newMeasure.SimpleCalculationMeasure1 = cq.MeasureName
            End If

            If M2 Is Nothing = False AndAlso M2.GetType Is GetType(Server.Measure) Then
                Dim dssimple As Server.Measure = M2
                newMeasure.SimpleCalculationMeasure2 = dssimple.UniqueName
                newMeasure.SimpleCalculationMeasure2withexpression = dssimple.MemberExpression
                newMeasure.SimpleCalculationMeasure2withexpressionAll = dssimple.ExtractRelatedWithExpression
            ElseIf M2 Is Nothing = False AndAlso M2.GetType Is GetType(QueryMeasure) Then
                Dim dq As QueryMeasure = M2
                newMeasure.SimpleCalculationMeasure2 = dq.MeasureName
            End If

            newMeasure.FormatString = mvarPrimaryFormat
            newMeasure.SolveOrder = mvarSolveOrder


            If newMeasure Is Nothing = True Then Return
            ' Stores the same "299" type used to build the measure and marks it as a simple
            ' calculation.
            newMeasure.MeasureTemplateType = (200 + mValidParent).ToString
            newMeasure.IsSimpleCalculation = "YES"

            ' Builds the member list for the insertion from the clicked item's axis members as
            ' returned by GetDimensionMembers; a Tag of any other type adds no members.
            Select Case True
                '-------------------------------------------------------------------------------------------------------------------------------
                'If the query measure is coming as a node from the rows/columns and not from measures.
                '-------------------------------------------------------------------------------------------------------------------------------
                Case MnuHandler.Tag.GetType Is GetType(QueryTableParserMember)
                    'The member is coming from rows/columns.
                    mtmpqueryTableParserMember = MnuHandler.Tag
                    'We need to add all the members from this parent
                    mtmpqueryTableParserMembers = QueryTableResult.GetDimensionMembers(mtmpqueryTableParserMember, True)
                    If Not mtmpqueryTableParserMembers Is Nothing AndAlso mtmpqueryTableParserMembers.Count > 0 Then
                        ' Members are joined with the separator " ,|", so members A and B give "A
                        ' ,|B".
                        For j As Integer = 0 To mtmpqueryTableParserMembers.Count - 1
                            If MathNewMdx <> "" Then
                                MathNewMdx &= " ,|"
                            End If
                            MathNewMdx &= mtmpqueryTableParserMembers(j).UniqueName
                        Next
                    End If

                Case MnuHandler.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    'The member is coming from rows/columns.
                    mtmpMember = MnuHandler.Tag
                    'We need to add all the members from this parent
                    ptmpqueryAdomdMembers = QueryTableResult.GetDimensionMembers(mtmpMember, Me.GetTableAxisIndex(mtmpMember))
                    If Not ptmpqueryAdomdMembers Is Nothing AndAlso ptmpqueryAdomdMembers.Count > 0 Then
                        For j As Integer = 0 To ptmpqueryAdomdMembers.Count - 1
                            If MathNewMdx <> "" Then
                                MathNewMdx &= " ,|"
                            End If
                            MathNewMdx &= ptmpqueryAdomdMembers(j).UniqueName
                        Next
                    End If

            End Select

            ' The new measure's unique name always ends the list: "A ,|B" becomes "A ,|B ,|U" for
            ' unique name U, and with no members the list is just U.
            If MathNewMdx <> "" Then MathNewMdx &= " ,|"
            MathNewMdx &= mvarMeasureUniqueName

            Dim mvarOutMdx As String = ""

            Dim mvarMeasureCaption As String = ""
            ' This test always passes, because the method already returned above on an empty unique name.
            If MathNewMdx <> "" Then

                ' The insertion follows the clicked member's axis. That axis's existing dimensions
                ' are collected from the chosen result and passed to GetInsertDimensionMdx with
                ' the member list and the new measure's WITH MEMBER expression. An axis other than
                ' rows or columns leaves the command empty.
                Select Case True
                    Case mtmpqueryTableParserMember Is Nothing = False
                        Select Case mtmpqueryTableParserMember.TableAxisIndex
                            Case TableAxisIndexEnum.Columns
                                Dim existingColumnDimensions As New GarroTix.Strings.CPStrings
                                mvarUseTableQueryResult.ExtractColumnDimensions(existingColumnDimensions, True)
                                mvarOutMdx = mvarUseTableQueryResult.GetInsertDimensionMdx(mtmpqueryTableParserMember.Level.Heirarchy, existingColumnDimensions, MathNewMdx, newMeasure.WithMemberExpression, TableAxisIndexEnum.Columns, True, True)
                            Case TableAxisIndexEnum.Rows
                                Dim existingRowDimensions As New GarroTix.Strings.CPStrings
                                mvarUseTableQueryResult.ExtractRowDimensions(existingRowDimensions, True)
                                mvarOutMdx = mvarUseTableQueryResult.GetInsertDimensionMdx(mtmpqueryTableParserMember.Level.Heirarchy, existingRowDimensions, MathNewMdx, newMeasure.WithMemberExpression, TableAxisIndexEnum.Rows, True, True)
                        End Select

                    Case mtmpMember Is Nothing = False

                        ' For an ADOMD member, the axis comes from GetTableAxisIndex and the
                        ' hierarchy from the current cube's GetParentHeirarchy, instead of from
                        ' the parser member's own fields.
                        Select Case GetTableAxisIndex(mtmpMember)
                            Case TableAxisIndexEnum.Columns
                                Dim existingColumnDimensions As New GarroTix.Strings.CPStrings
                                mvarUseTableQueryResult.ExtractColumnDimensions(existingColumnDimensions, True)
                                mvarOutMdx = mvarUseTableQueryResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(mtmpMember), existingColumnDimensions, MathNewMdx, newMeasure.WithMemberExpression, TableAxisIndexEnum.Columns, True, True)
                            Case TableAxisIndexEnum.Rows
                                Dim existingRowDimensions As New GarroTix.Strings.CPStrings
                                mvarUseTableQueryResult.ExtractRowDimensions(existingRowDimensions, True)
                                mvarOutMdx = mvarUseTableQueryResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(mtmpMember), existingRowDimensions, MathNewMdx, newMeasure.WithMemberExpression, TableAxisIndexEnum.Rows, True, True)
                        End Select

                End Select

                ' The command passes through OptimizeMdxCommand before any CELL PROPERTIES clause
                ' of the chosen result is appended after two line breaks.
                mvarOutMdx = CommonRoutines.OptimizeMdxCommand(mvarOutMdx)

                If mvarUseTableQueryResult.CellPropertiesClause <> "" Then
                    mvarOutMdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & mvarUseTableQueryResult.CellPropertiesClause
                End If


            End If

            ' Only a non-empty command is recorded and run; otherwise the handler ends with no
            ' query.
            If mvarOutMdx <> "" Then

                'Add the query to the history.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.PivotCalculateMeasure)
                mvarQueryInternalBase.ShortName = mvarMeasureName
                mvarQueryInternalBase.ItemUniqueName = mvarMeasureUniqueName
                ' The friendly name is the localized add-measure text followed by the short name
                ' in parentheses, so Margin gives that text then (Margin).
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0015_ADD_CALC_MEAUSRE & "(" & mvarQueryInternalBase.ShortName & ")"

                'Vertical sum and average expressions are only added when enabled, as they can cause heavy recursive CPU use
                If TestingMod_SumAndAverage = True Then

                    ' Only with table operations present is the base MDX replaced and the extra
                    ' rows and columns added.
                    If mvarUseTableQueryResult.TableOperationsList.Count > 0 Then
                        ' The base MDX is stored before the sum and average rows and columns are
                        ' added, so the next calculation starts from the query without
                        ' them.
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", mvarOutMdx)
                        ' Stored both in the table style, where the check before the measure is
                        ' built reads it on the next calculation, and in the
                        ' TableOperationsBaseMDX member.
                        TableOperationsBaseMDX = mvarOutMdx
                        ' The executed command includes the added rows and columns, while the
                        ' stored base stays without them.
                        mvarOutMdx = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, mvarUseTableQueryResult, mvarOutMdx)
                    End If

                End If

                ' Executes the finished command, with or without the added sum and average rows,
                ' as the new table query.
                ExecuteInternalQuery(mvarOutMdx, False)

            End If

        End If

    End Sub

End Class
End Namespace
