' Runs the Copy Special command for the cube player table. It finds the grid cell being copied,
' reads the member stored in that cell and builds two things from it: a QueryClipBoardMember, and
' a list item tagged with a Member, Measure or CPMember object. The cell comes from the clicked
' menu item's Tag, or, when the request comes from the main form, from the grid's user data at the
' mouse cell or at the selection. The unique name is put on the system clipboard as Unicode text.
' The list item goes to the host form's DesignerClipboardDispatcher method, found by reflection.
' When the source is tagged with a dashboard data source, the clipboard member is also raised as a
' Copy property change. WITH-clause text is read from shared fields such as extracted_WITH_STRING
' and WITH_RELATED_STRING right after ExtractWithMemberExpression_Expression is called.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Reflection
Imports GarroTix.WinForms
Imports GarroTix.Common.Tooltips
Imports GarroTix.Utility
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Orion
Imports System.Drawing.Printing

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "The Dashboard Copy Copy Special"

        ''' <summary>
        ''' The early Returns before the Try leave the clipboard untouched when no query result or
        ''' cube is loaded. Any failure that no inner Try catches ends in one error box titled "Copy
        ''' Special".
        ''' </summary>
        Protected Overrides Sub OnCopySpecial(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            Dim MdxCmd As String = String.Empty
            Dim tsmu As ToolStripMenuItem
            Dim cpMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember
            ' These four counters receive the grid selection corners. They are filled only when no
            ' mouse cell is known, and otherwise stay 0.
            Dim GridSelect = 0
            Dim RowSelect = 0
            Dim ColSelect = 0
            Dim RowStartSelect = 0


            If QueryTableResult Is Nothing Then
                Return
            End If
            If mvarCurrentCube Is Nothing Then
                Return
            End If
            Try

                If sender Is Nothing Then
                    Return
                End If

                ' The type test is exact, so a subclass of ToolStripMenuItem is turned away unless
                ' IsSenderFormMain is set.
                If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) OrElse IsSenderFormMain Then
                Else
                    Return
                End If

                GridSelect = 0
                RowSelect = 0
                ColSelect = 0
                RowStartSelect = 0

                ' On the main-form path there is no clicked menu item, so a new one is created
                ' only to carry the cell's user data in its Tag.
                If IsSenderFormMain Then
                    tsmu = New ToolStripMenuItem
                    ' Or evaluates both sides. A negative MouseRow or mvarMouseCol means no mouse
                    ' cell is known, so the user data is read at the selection's (r2, c2) corner.
                    ' For example, a selection with r1=2, r2=5, c1=1, c2=3 reads cell (5, 3).
                    If MouseRow < 0 Or mvarMouseCol < 0 Then
                        GridSelect = Me.GridQueryControl.Selection.r1
                        RowStartSelect = Me.GridQueryControl.Selection.r2
                        ColSelect = Me.GridQueryControl.Selection.c1
                        RowSelect = Me.GridQueryControl.Selection.c2

                        If GridQueryControl.GetUserData(RowStartSelect, RowSelect) IsNot Nothing Then
                            tsmu.Tag = GridQueryControl.GetUserData(RowStartSelect, RowSelect)
                        End If
                    Else
                        If GridQueryControl.GetUserData(MouseRow, MouseCol) IsNot Nothing Then
                            tsmu.Tag = GridQueryControl.GetUserData(MouseRow, MouseCol)
                        End If
                    End If
                    If GridQueryResults_MULTI.GetSelections.Length > 0 Then
                    End If
                Else
                    ' The sender is already known to be exactly a ToolStripMenuItem here, so the
                    ' cast cannot fail, and the item's own Tag supplies the member.
                    tsmu = DirectCast(sender, ToolStripMenuItem)

                    If MouseRow < 0 Or mvarMouseCol < 0 Then
                        GridSelect = Me.GridQueryControl.Selection.r1
                        RowStartSelect = Me.GridQueryControl.Selection.r2
                        ColSelect = Me.GridQueryControl.Selection.c1
                        RowSelect = Me.GridQueryControl.Selection.c2
                    End If
                End If

                Dim result As Boolean = True

                ' result stays True only for a one-cell selection, where r1 equals r2 and c1
                ' equals c2. A selection of (4, 4, 2, 2) keeps it True. When a mouse cell was
                ' used, all counters are 0, so result is also True.
                If GridSelect = RowStartSelect And ColSelect = RowSelect Then
                Else
                    result = False
                End If


                If tsmu Is Nothing Then
                    Return
                End If
                ' Without a Tag there is no member to copy, so nothing reaches the clipboard or
                ' the form.
                If tsmu.Tag Is Nothing Then
                    Return
                End If

                cpMember = Nothing

                If result = False Then
                End If

                ' The ListView is never shown. It only carries the single list item that is handed
                ' to the form's dispatcher method.
                Dim apiClipBoard As New ListView
                Dim strClipBoardUNUQUE_NAME As String = ""
                Dim lstClipBoard As ListViewItem = Nothing

                ' Select Case True takes the first Case whose test is True, and both tests match
                ' the exact type. A Tag of any other type leaves cpMember Nothing and the unique
                ' name empty, so nothing is copied or dispatched.
                Select Case True
                    Case tsmu.Tag.GetType Is GetType(QueryTableParserMember)
                        Dim CPPAMber As QueryTableParserMember = DirectCast(tsmu.Tag, QueryTableParserMember)
                        If CPPAMber Is Nothing Then
                            Return
                        End If
                        ' An unknown level ends the copy silently, before anything is put on the
                        ' clipboard.
                        level = mvarCurrentCube.LevelFromUniqueName(CPPAMber.LevelUniqueName)

                        If level Is Nothing Then
                            Return
                        End If
                        MdxCmd = GetIsolateMdxForExternalSource(CPPAMber)

                        cpMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember

                        strClipBoardUNUQUE_NAME = CPPAMber.UniqueName

                        cpMember.UniqueName = CPPAMber.UniqueName
                        cpMember.Caption = CPPAMber.Caption
                        cpMember.MdxCommand = MdxCmd
                        cpMember.Level = level
                        ' WithMembers is filled only when the current query has a WITH clause.
                        If Not QueryTableResult.WithClause = "" Then cpMember.WithMembers = Me.QueryTableResult.GetQueryWithMembers



                        ' A conversion failure here shows a message but does not stop the method.
                        ' cpMember is already built, so dispatch still runs. If the failure
                        ' happens before the list item is created, no item is added to the
                        ' ListView.
                        Try


                            Dim member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                            ' When level.ServerType is 5, the member is built from the level alone
                            ' and given the underlying member's unique name. Otherwise it is built
                            ' from both the level and the underlying member. Caption and unique
                            ' name are then overwritten from the parser member either way.
                            If level.ServerType = 5 Then
                                member = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(level)
                                member.UniqueName = CPPAMber.Member.UniqueName
                            Else
                                member = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(level, CPPAMber.Member)

                            End If
                            member.Caption = CPPAMber.Caption
                            member.UniqueName = CPPAMber.UniqueName
                            member.MemberCaption = CPPAMber.Caption

                            ' The expression from ExtractWithExpression is kept only when
                            ' extracted_WITH_MEMBER_STRING is empty. A non-empty value of that
                            ' field replaces it.
                            member.MemberExpression = ExtractWithExpression(cpMember, member)

                            Dim extractedMemberExpression As String = ExtractWithMemberExpression_Expression(member.UniqueName)
                            If Not String.IsNullOrEmpty(extracted_WITH_MEMBER_STRING) Then
                                member.MemberExpression = extracted_WITH_MEMBER_STRING
                            End If
                            If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then
                                ' The related text is appended after a pipe. An expression "X"
                                ' with related text "R" becomes "X|R".
                                member.MemberExpression = member.MemberExpression & "|" & WITH_RELATED_STRING
                            End If

                            lstClipBoard = New System.Windows.Forms.ListViewItem(CPPAMber.Caption)
                            ' Members of the measures hierarchy are copied as Measure objects. All
                            ' other members are copied as Member or CPMember objects.
                            If member.Heirarchy.IsMeasureHierarchy Then
                                Dim extractedWITHEXPRESSION As String
                                Dim measure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                                ' A member carrying an expression becomes a calculated measure;
                                ' one without an expression becomes a regular measure.
                                If Not String.IsNullOrEmpty(member.MemberExpression) Then
                                    measure = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(mvarCurrentCube.Measures.CPMeasureGroup, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.CalcMeasure)
                                Else
                                    measure = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(mvarCurrentCube.Measures.CPMeasureGroup, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.RegularMeasure)
                                End If
                                measure.Caption = CPPAMber.Caption
                                measure.UniqueName = CPPAMber.UniqueName
                                measure.MemberCaption = CPPAMber.Caption
                                measure.Name = CPPAMber.Caption
                                measure.SolveOrder = Me.extracted_SOLVE_ORDER
                                measure.FormatString = extracted_FORMAT_STRING
                                lstClipBoard.Tag = measure


                                ' with Calculation
                                If Not String.IsNullOrEmpty(extracted_WITH_STRING) Then
                                    ' When a WITH expression was extracted, the plain measure is
                                    ' replaced as the list item's Tag by a template measure built
                                    ' from it and flagged as a simple calculation.
                                    measure.SimpleCalculationMeasure1 = measure.UniqueName
                                    measure.SimpleCalculationMeasure1withexpression = extracted_WITH_STRING
                                    measure.SimpleCalculationMeasure1withexpressionAll = measure.ExtractRelatedWithExpression
                                    measure.TemplateMeasureBase = measure.UniqueName
                                    measure.TemplateWithMeasureBase = extracted_WITH_STRING
                                    extractedWITHEXPRESSION = ""
                                    ' extractedWITHEXPRESSION starts empty and takes
                                    ' extracted_WITH_STRING. It is then used both as the template
                                    ' base and as MeasureTemplate's last argument.
                                    If Not String.IsNullOrEmpty(extracted_WITH_STRING) Then
                                        measure.MemberExpression = extracted_WITH_STRING
                                        extractedWITHEXPRESSION = extracted_WITH_STRING
                                    End If
                                    ' Related WITH text replaces the value read from
                                    ' ExtractRelatedWithExpression and marks the measure as a
                                    ' tuple.
                                    If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then
                                        measure.SimpleCalculationMeasure1withexpressionAll = WITH_RELATED_STRING
                                        measure.IsItTuple = True
                                    End If

                                    measure.TemplateWithMeasureBase = extractedWITHEXPRESSION
                                    Dim mt As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = measure.MeasureTemplate("999", "", "", "", "", "", "", extractedWITHEXPRESSION)
                                    mt.IsSimpleCalculation = "YES"
                                    lstClipBoard.Tag = mt
                                End If
                            Else
                                ' A plain Member is copied when there is no expression. A member
                                ' with an expression is wrapped in a CPMember marked
                                ' TuplePureWithExpression.
                                If String.IsNullOrEmpty(member.MemberExpression) Then
                                    lstClipBoard.Tag = member
                                Else
                                    Dim m As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(member, True, True)
                                    m.CPMemberOption = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.TuplePureWithExpression

                                    m.MathCaptionByUser = CPPAMber.Caption
                                    Dim extractedWITHEXPRESSION As String = ExtractWithMemberExpression_Expression(member.UniqueName)


                                    m.MathFormatStringByUser = Me.extracted_FORMAT_STRING
                                    m.MathSolveOrder = Me.extracted_SOLVE_ORDER
                                    ' The extracted expression is appended to a fixed prefix. An
                                    ' expression "E" gives "7|||E".
                                    m.MathOperationType = "7|||" & extractedWITHEXPRESSION
                                    ' The base expression defaults to
                                    ' extracted_WITH_RELATED_STRING and is overridden by
                                    ' WITH_RELATED_STRING when that is non-empty.
                                    m.MathBaseMemberWithExpression = Me.extracted_WITH_RELATED_STRING
                                    If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then

                                        m.MathBaseMemberWithExpression = WITH_RELATED_STRING
                                    End If
                                    lstClipBoard.Tag = m
                                End If
                            End If
                        Catch ex As Exception
                            MessageBox.Show("Failed to convert selected member to member)", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    ' ADOMD members go through the same steps as parser members, but without the
                    ' inner Try. A failure here reaches the outer handler, aborts the whole copy
                    ' and shows the "Copy Special" message.
                    Case tsmu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim member As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(tsmu.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If member Is Nothing Then
                            Return
                        End If
                        ' The level is looked up by the ADOMD member's LevelName rather than a
                        ' level unique name.
                        level = mvarCurrentCube.LevelFromUniqueName(member.LevelName)
                        If level Is Nothing Then
                            Return
                        End If
                        MdxCmd = GetIsolateMdxForExternalSource(member)


                        cpMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember
                        strClipBoardUNUQUE_NAME = member.UniqueName
                        cpMember.UniqueName = member.UniqueName
                        cpMember.Caption = member.Caption
                        cpMember.MdxCommand = MdxCmd
                        cpMember.Level = level

                        If Not QueryTableResult.WithClause = "" Then cpMember.WithMembers = Me.QueryTableResult.GetQueryWithMembers

                        Dim m As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                        ' The level is built the same way as in the parser-member branch:
                        ' level-only for ServerType 5, otherwise level plus the ADOMD member.
                        If level.ServerType = 5 Then
                            m = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(level)
                            m.UniqueName = member.UniqueName
                        Else
                            m = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(level, member)

                        End If
                        m.Caption = member.Caption
                        m.UniqueName = member.UniqueName
                        m.MemberCaption = member.Caption
                        m.MemberExpression = ExtractWithExpression(cpMember, m)

                        Dim extractedMemberExpression As String = ExtractWithMemberExpression_Expression(m.UniqueName)
                        ' As above, a non-empty extracted_WITH_MEMBER_STRING replaces the
                        ' expression from ExtractWithExpression before the related text is
                        ' appended.
                        If Not String.IsNullOrEmpty(extracted_WITH_MEMBER_STRING) Then
                            m.MemberExpression = extracted_WITH_MEMBER_STRING
                        End If

                        If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then
                            m.MemberExpression = m.MemberExpression & "|" & WITH_RELATED_STRING
                        End If

                        lstClipBoard = New System.Windows.Forms.ListViewItem(member.Caption)
                        ' The measure handling matches the parser-member branch, with me1 standing
                        ' in for the measure.
                        If m.Heirarchy.IsMeasureHierarchy Then
                            Dim extractedWITHEXPRESSION As String
                            Dim me1 As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                            If Not String.IsNullOrEmpty(m.MemberExpression) Then
                                me1 = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(mvarCurrentCube.Measures.CPMeasureGroup, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.CalcMeasure)
                            Else
                                me1 = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(mvarCurrentCube.Measures.CPMeasureGroup, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.RegularMeasure)
                            End If
                            me1.Caption = member.Caption
                            me1.UniqueName = member.UniqueName
                            me1.MemberCaption = member.Caption
                            me1.Name = member.Caption
                            me1.SolveOrder = extracted_SOLVE_ORDER
                            me1.FormatString = extracted_FORMAT_STRING
                            lstClipBoard.Tag = me1

                            'With Calculation
                            If Not String.IsNullOrEmpty(extracted_WITH_STRING) Then
                                me1.SimpleCalculationMeasure1 = me1.UniqueName
                                me1.SimpleCalculationMeasure1withexpression = extracted_WITH_STRING
                                me1.SimpleCalculationMeasure1withexpressionAll = me1.ExtractRelatedWithExpression
                                me1.TemplateMeasureBase = me1.UniqueName
                                me1.TemplateWithMeasureBase = extracted_WITH_STRING
                                extractedWITHEXPRESSION = ""
                                If Not String.IsNullOrEmpty(extracted_WITH_STRING) Then
                                    me1.MemberExpression = extracted_WITH_STRING
                                    extractedWITHEXPRESSION = extracted_WITH_STRING
                                End If
                                If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then
                                    me1.SimpleCalculationMeasure1withexpressionAll = WITH_RELATED_STRING
                                    me1.IsItTuple = True
                                End If
                                me1.TemplateWithMeasureBase = extractedWITHEXPRESSION
                                Dim mt As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = me1.MeasureTemplate("999", "", "", "", "", "", "", extractedWITHEXPRESSION)
                                mt.IsSimpleCalculation = "YES"
                                lstClipBoard.Tag = mt
                            End If
                        Else
                            ' A plain Member is copied without an expression; otherwise it is
                            ' wrapped in a CPMember with the extracted format, solve order and
                            ' expression.
                            If String.IsNullOrEmpty(m.MemberExpression) Then
                                lstClipBoard.Tag = m
                            Else
                                Dim m1 As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(m, True, True)
                                m1.CPMemberOption = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.TuplePureWithExpression

                                m1.MathCaptionByUser = member.Caption
                                Dim extractedWITHEXPRESSION As String = ExtractWithMemberExpression_Expression(m.UniqueName)

                                m1.MathFormatStringByUser = Me.extracted_FORMAT_STRING
                                m1.MathSolveOrder = Me.extracted_SOLVE_ORDER
                                m1.MathOperationType = "7|||" & extractedWITHEXPRESSION
                                m1.MathBaseMemberWithExpression = Me.extracted_WITH_RELATED_STRING
                                If Not String.IsNullOrEmpty(WITH_RELATED_STRING) Then

                                    m1.MathBaseMemberWithExpression = WITH_RELATED_STRING
                                End If

                                lstClipBoard.Tag = m1
                            End If
                        End If
                End Select

                ' lstClipBoard is still Nothing when no branch created it, so the ListView may
                ' reach the dispatcher with no items.
                If Not lstClipBoard Is Nothing Then
                    apiClipBoard.Items.Add(lstClipBoard)
                End If

                Try
                    Try
                        ' Clipboard.SetText rejects an empty string, so an empty unique name is
                        ' skipped. The nested Catches swallow clipboard errors so the copy
                        ' continues to the form dispatch.
                        Select Case strClipBoardUNUQUE_NAME
                            Case Is = ""

                            Case Else

                                Clipboard.SetText(strClipBoardUNUQUE_NAME, TextDataFormat.UnicodeText)

                        End Select
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try


                ' Dispatch and notification run only when a clipboard member was built in one of
                ' the two branches.
                If Not cpMember Is Nothing Then


                    Dim DP As CubePlayerDashboardDataSource = Nothing
                    ' InnerXML is cleared first, so it is non-empty at the end only if a dashboard
                    ' panel supplied it.
                    cpMember.InnerXML = ""
                    If Me.Tag IsNot Nothing AndAlso Me.Tag.GetType Is GetType(CubePlayerDashboardDataSource) Then
                        DP = DirectCast(Me.Tag, CubePlayerDashboardDataSource)
                        ' A dashboard data source without a panel ends the copy before the form is
                        ' reached.
                        If DP.QueryDashBoardPanel Is Nothing Then
                            Return
                        End If
                        cpMember.InnerXML = DP.QueryDashBoardPanel.GetInnerXML
                        cpMember.Tag = DP.QueryDashBoardPanel
                    End If
                    ' Both branches perform the same reflection call. This test, on a missing Tag
                    ' and the exact type CubePlayerResultsTableSource, only decides which branch
                    ' runs.
                    If Me.Tag Is Nothing AndAlso Me.GetType Is GetType(CubePlayerResultsTableSource) Then
                        Dim buttonForm As Form
                        Dim buttonType As Type
                        Dim form As Form
                        Dim MethodDelegate As MethodInfo
                        buttonForm = Me.FindForm()
                        If IsItDashboard Then
                            ' The host form is reached by walking a fixed number of parents:
                            ' twelve inside a dashboard, seven otherwise. A Nothing parent partway
                            ' up, or an ancestor that is not a Form, throws into the outer
                            ' handler.
                            form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)
                        Else
                            form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)
                        End If
                        If form Is Nothing Then
                            Return
                        End If
                        buttonType = form.GetType
                        ' GetMethod returns Nothing when the form has no public
                        ' DesignerClipboardDispatcher, and the Invoke below then throws into the
                        ' empty Catch, so the copy goes on silently.
                        MethodDelegate = buttonType.GetMethod("DesignerClipboardDispatcher")
                        Dim Parent As String = ""
                        Dim Copystr As String = ""
                        Dim Pastestr As String = ""
                        Dim Theme As String = ""
                        Try
                            Pastestr = "COPY"
                            ' The four arguments must match the dispatcher's parameters in order:
                            ' sender, empty event args, the ListView carrying the item, and the
                            ' "COPY" action text.
                            Dim args(3) As Object
                            args(0) = sender
                            args(1) = EventArgs.Empty
                            args(2) = apiClipBoard
                            args(3) = Pastestr
                            MethodDelegate.Invoke(form, args)
                            Dim res As Integer = 0
                        Catch ex As Exception

                        End Try

                    Else
                        Dim buttonForm As Form
                        Dim buttonType As Type
                        Dim form As Form
                        Dim MethodDelegate As MethodInfo
                        buttonForm = Me.FindForm()
                        If IsItDashboard Then
                            ' Same parent walk as the other branch: twelve levels for a dashboard,
                            ' seven otherwise.
                            form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)
                        Else
                            form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)
                        End If
                        If form Is Nothing Then
                            Return
                        End If
                        buttonType = form.GetType

                        ' A missing method or a failure inside the dispatcher is swallowed by the
                        ' Catch below.
                        MethodDelegate = buttonType.GetMethod("DesignerClipboardDispatcher")
                        Dim Parent As String = ""
                        Dim Copystr As String = ""
                        Dim Pastestr As String = ""
                        Dim Theme As String = ""
                        Try
                            Pastestr = "COPY"
                            Dim args(3) As Object
                            args(0) = sender
                            args(1) = EventArgs.Empty
                            args(2) = apiClipBoard
                            args(3) = Pastestr
                            MethodDelegate.Invoke(form, args)
                            Dim res As Integer = 0
                        Catch ex As Exception

                        End Try
                    End If

                    ' In this method InnerXML is only filled from the dashboard panel, so the Copy
                    ' notification is raised only for dashboard-tagged sources whose panel returns
                    ' non-empty XML.
                    If cpMember.InnerXML = "" Then
                        Return
                    End If

                    ' Listeners receive the full clipboard member: unique name, caption, MDX
                    ' command, level, WITH members and the panel in its Tag.
                    Me.OnPropertyChanged(PropertyEnum.Copy, cpMember)
                End If
            Catch ex As Exception
                ' Errors not handled above end here, and the clipboard text may already have been
                ' set by then.
                MessageBox.Show("Copy Special" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

#End Region


    End Class

End Namespace
