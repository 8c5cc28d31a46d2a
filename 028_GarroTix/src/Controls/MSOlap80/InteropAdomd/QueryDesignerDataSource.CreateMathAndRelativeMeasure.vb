' Builds calculated measures for the measures list and drops them onto the list view. One path
' takes a packed member string of key/value parts plus one or two source measures. It sets up a
' NamedSet-scoped measure in the source's measure group, expands it through MeasureTemplate with
' type 299, and drops the result. The other path runs from a menu item: it opens
' DialogMeasureCalculateSimple, reads the name, MDX, format, solve order and operation, and builds
' a relative measure of template type 300 plus the operation from both axes' hierarchies and the
' axis carrying measures. Both paths stop unless DataType is MeasureData, and the helper
' properties read the parent form's row and column data sources.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports DSOServer = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports AdomdMS = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
imports GarroTix.WinForms.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView
#Region "Declarations"


#End Region

#Region "Functions and Methods"

#Region "Create Math Measures"
    ''' <summary>
    ''' Measure1 must be set, because its type is read before the later Nothing checks. Any
    ''' exception inside the Try lands in the empty Catch, and the method then ends with nothing
    ''' dropped.
    ''' </summary>
    Private Sub OnMenuExternal_CreateMathMeasure(ByVal MySender As System.Object, ByVal MyEvents As System.EventArgs, ByVal MyCommand As String, ByVal MyHierarchy As DSOServer.Heirarchy, ByVal MyLevel As DSOServer.Level, ByVal MyDDLevel As DSOServer.Level, ByVal MyMembersAsString As String, ByVal MyMember As Object, ByVal MyMemberA As AdomdMS.Member, Optional ByVal FunctionType As String = "", Optional ByVal Measure1 As Object = Nothing, Optional ByVal Measure2 As Object = Nothing)
        Try

            ' t stays 99, so the template type passed on is always 200 + 99 = "299", and the
            ' branch that carries the WITH text is the one taken below.
            Dim t As Integer = 99

            Dim SimpleMeasureType As String = "0"
            Dim Caption As String = ""
            Dim tmpHierarchy As String = ""
            Dim tmpWith As String = ""
            Dim tmpSolveOrder As String = ""
            Dim tmpFormat As String = ""


            ' Cuts 5 characters off the end and then 10 off the start. For a 25-character input
            ' the first step leaves 20 characters and the second keeps characters 10 to 19. Inputs
            ' shorter than 15 characters make Substring throw into the Catch.
            MyMembersAsString = MyMembersAsString.Substring(0, MyMembersAsString.Length - 5)
            MyMembersAsString = MyMembersAsString.Substring(10, MyMembersAsString.Length - 10)

            ' Parts are separated by "|<||>|", and each part is a key, the "€:" marker and a
            ' value. For "UName€:[M]|<||>|Caption€:Ratio", tmpHierarchy becomes "[M]" and Caption
            ' becomes "Ratio". Unknown keys are skipped, and a repeated key keeps its last value.
            Dim ALLITEMS() As String = Split(MyMembersAsString, "|<||>|")
            Dim STRITEM As String
            For Each STRITEM In ALLITEMS

                If STRITEM.StartsWith("UName€:") Then
                    tmpHierarchy = STRITEM.Replace("UName€:", "")
                ElseIf STRITEM.StartsWith("Caption€:") Then
                    Caption = STRITEM.Replace("Caption€:", "")
                ElseIf STRITEM.StartsWith("WITH€:") Then
                    tmpWith = STRITEM.Replace("WITH€:", "")
                ElseIf STRITEM.StartsWith("SolveOrder€:") Then
                    tmpSolveOrder = STRITEM.Replace("SolveOrder€:", "")
                ElseIf STRITEM.StartsWith("Format€:") Then
                    tmpFormat = STRITEM.Replace("Format€:", "")
                End If
            Next

            ' The UName value is only tested here; without it no measure is built.
            If tmpHierarchy = "" Then Exit Sub


            Dim currentMeasureGroup As DSOServer.CPMeasureGroup

            Dim CreateMathMeasure As DSOServer.Measure

            Dim newMeasure As DSOServer.Measure

            Dim MeasureName As String = ""
            Dim FormulaText3 As String = ""



            Dim mm As Double = 0
            Dim mmextra As Double = 0

            Dim tempQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Dim tempServerMeasures As DSOServer.Measure


            MeasureName = Caption

            CreateMathMeasure = Nothing


            If Me.DataType <> QueryDesignerDataSource.DataTypeEnum.MeasureData Then Exit Sub


            ' Both branches below create the new measure with NamedSet scope.
            Dim scope As DSOServer.MeasureScopeEnum = DSOServer.MeasureScopeEnum.NamedSet

            ' GetType Is compares exact types, so a subclass of either type matches neither
            ' branch. CreateMathMeasure then stays Nothing, which ends the method below.
            If Measure1.GetType Is GetType(DSOServer.Measure) Then
                tempServerMeasures = Measure1
                currentMeasureGroup = tempServerMeasures.MeasureGroup
                CreateMathMeasure = New DSOServer.Measure(currentMeasureGroup, scope)
                ' The unique name is the measures hierarchy name plus the caption in brackets. For
                ' example, if measuresHUn is "[Measures]" and the caption is "Ratio", the result
                ' is "[Measures].[Ratio]".
                CreateMathMeasure.UniqueName = measuresHUn & ".[" & MeasureName & "]"
                CreateMathMeasure.Caption = MeasureName
                CreateMathMeasure.MemberCaption = MeasureName
                CreateMathMeasure.Name = MeasureName
            ElseIf Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                tempQueryMeasures = Measure1
                ' A query measure carries no measure group, so the group comes from the cube's
                ' default measure. When the cube has no default measure, the Measures collection's
                ' CPMeasureGroup is used instead.
                If Cube.DefaultMeasure Is Nothing Then
                    currentMeasureGroup = Cube.Measures.CPMeasureGroup
                    CreateMathMeasure = New DSOServer.Measure(currentMeasureGroup, scope)
                Else
                    currentMeasureGroup = Cube.DefaultMeasure.MeasureGroup
                    CreateMathMeasure = New DSOServer.Measure(currentMeasureGroup, scope)
                End If
                CreateMathMeasure.UniqueName = measuresHUn & ".[" & MeasureName & "]"
                CreateMathMeasure.Caption = MeasureName
                CreateMathMeasure.MemberCaption = MeasureName
                CreateMathMeasure.Name = MeasureName
            End If


            If CreateMathMeasure Is Nothing Then Exit Sub

            ' A server measure supplies its unique name, member expression and related WITH text,
            ' while a query measure supplies only its MeasureName.
            If Measure1 Is Nothing = False Then
                If Measure1.GetType Is GetType(DSOServer.Measure) Then
                    Dim tempMA1 As DSOServer.Measure = Measure1
                    CreateMathMeasure.SimpleCalculationMeasure1 = tempMA1.UniqueName
                    CreateMathMeasure.SimpleCalculationMeasure1withexpression = tempMA1.MemberExpression
                    CreateMathMeasure.SimpleCalculationMeasure1withexpressionAll = tempMA1.ExtractRelatedWithExpression()
                ElseIf Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                    Dim tempMA1A As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Measure1
                    CreateMathMeasure.SimpleCalculationMeasure1 = tempMA1A.MeasureName
                End If
            End If

            If Measure2 Is Nothing = False Then
                If Measure2.GetType Is GetType(DSOServer.Measure) Then
                    Dim tempMA1 As DSOServer.Measure = Measure2
                    CreateMathMeasure.SimpleCalculationMeasure2 = tempMA1.UniqueName
                    CreateMathMeasure.SimpleCalculationMeasure2withexpression = tempMA1.MemberExpression
                    CreateMathMeasure.SimpleCalculationMeasure2withexpressionAll = tempMA1.ExtractRelatedWithExpression()
                ElseIf Measure2.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                    Dim tempMA1A As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Measure2
                    CreateMathMeasure.SimpleCalculationMeasure2 = tempMA1A.MeasureName
                End If
            End If

            CreateMathMeasure.FormatString = tmpFormat
            CreateMathMeasure.SolveOrder = tmpSolveOrder

            ' Because t is 99, the WITH text is both stored as the template base and passed as the
            ' last MeasureTemplate argument.
            FormulaText3 = tmpWith
            If t = 99 Then
                CreateMathMeasure.TemplateWithMeasureBase = FormulaText3

                newMeasure = CreateMathMeasure.MeasureTemplate((200 + t).ToString, "", "", "", "", "", "", FormulaText3)
            Else
                newMeasure = CreateMathMeasure.MeasureTemplate((200 + t).ToString, "", "", "", "", "", "", "")
            End If

            ' The name, caption, unique name, source references, format and solve order are copied
            ' onto the template's result from CreateMathMeasure and the source measures.
            newMeasure.IsSimpleCalculation = "YES"
            newMeasure.Name = CreateMathMeasure.Name
            newMeasure.Caption = CreateMathMeasure.Caption
            newMeasure.MemberCaption = CreateMathMeasure.MemberCaption
            newMeasure.UniqueName = CreateMathMeasure.UniqueName

            If Measure1 Is Nothing = False Then
                If Measure1.GetType Is GetType(DSOServer.Measure) Then
                    Dim tempMA1 As DSOServer.Measure = Measure1
                    newMeasure.SimpleCalculationMeasure1 = tempMA1.UniqueName
                    newMeasure.SimpleCalculationMeasure1withexpression = tempMA1.MemberExpression
                    newMeasure.SimpleCalculationMeasure1withexpressionAll = tempMA1.ExtractRelatedWithExpression()
                ElseIf Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                    Dim tempMA1A As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Measure1
                    newMeasure.SimpleCalculationMeasure1 = tempMA1A.MeasureName
                End If
            End If

            If Measure2 Is Nothing = False Then
                If Measure2.GetType Is GetType(DSOServer.Measure) Then
                    Dim tempMA1 As DSOServer.Measure = Measure2
                    newMeasure.SimpleCalculationMeasure2 = tempMA1.UniqueName
                    newMeasure.SimpleCalculationMeasure2withexpression = tempMA1.MemberExpression
                    newMeasure.SimpleCalculationMeasure2withexpressionAll = tempMA1.ExtractRelatedWithExpression()
                ElseIf Measure2.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                    Dim tempMA1A As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Measure2
                    newMeasure.SimpleCalculationMeasure2 = tempMA1A.MeasureName
                End If
            End If

            newMeasure.FormatString = tmpFormat
            newMeasure.SolveOrder = tmpSolveOrder

            If newMeasure Is Nothing Then Exit Sub

            ' Type "299" and the simple-calculation flag are set last, just before
            ' DropItemOnListView receives the measure with True.
            newMeasure.MeasureTemplateType = (200 + t).ToString
            newMeasure.IsSimpleCalculation = "YES"
            Call DropItemOnListView(newMeasure, True)

        Catch ex As Exception

        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Creates a relative measure from the dialog's choices. The dialog part sits inside a Try, so
    ''' a failure there leaves MMM0 empty and the method exits at the checks after it.
    ''' </summary>
    Private Sub OnMenuCreateRelativeMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myFormatString As String = ""
        Dim mySolverOrder As String = ""
        Dim CreateMathMeasure As DSOServer.Measure

        ' Only a ToolStripMenuItem sender goes on. A Nothing sender falls through, but CType then
        ' gives Nothing and the check below exits.
        If sender Is Nothing Then

        ElseIf sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then
            Exit Sub
        End If

        Dim mnuCALC As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        If mnuCALC Is Nothing Then Exit Sub

        Dim Math As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.diff
        Dim MathOperation As Integer
        Dim SelectedMeasure As DSOServer.Measure

        Dim M_1 As DSOServer.Measure
        Dim M_2 As DSOServer.Measure

        Dim tempQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing

        Dim MMM0 As String = ""
        Dim MMM1 As String = ""
        Dim MMM2 As String = ""

        Dim myM As Object
        Dim myF As Object
        Dim v1 As Double = 0
        Dim v2 As Double = 0

        Try

            ' An empty selection throws here and skips the dialog. A Tag that is not exactly a
            ' Measure leaves SelectedMeasure unset, and the dialog is initialised with that.
            If SelectedItems(0).Tag.GetType Is GetType(DSOServer.Measure) Then
                SelectedMeasure = SelectedItems(0).Tag
            End If

            Dim dgsm As New DialogMeasureCalculateSimple(Me.ListViewControl, Me.DataType.ToString, Math)
            dgsm.ImageList16 = ImageList16
            dgsm.ImageList16Olap = ImageList16Olap
            dgsm.InitialiseControlStateDesigner(SelectedMeasure)
            dgsm.Cube = Cube
            dgsm.SetButtonIcons()
            dgsm.ShowDialog()

            ' Values are copied only when the dialog reports OK. Otherwise MMM0 and MMM2 stay
            ' empty, and the checks after the Try stop the method.
            If dgsm.DialogOk = True Then

                MMM1 = dgsm.MeasureName
                MMM0 = dgsm.UniqueName

                MMM2 = dgsm.MdxCommand

                ' The WITH member expression is appended only to a non-empty MDX command, so an
                ' empty command stays empty and ends the method.
                If MMM2 <> "" Then MMM2 = MMM2 & dgsm.WithMemberExpression

                myM = dgsm.M1
                myF = dgsm.M2

                myFormatString = dgsm.myFormatString
                mySolverOrder = dgsm.mySolverOrder
                MathOperation = dgsm.Operation
                v1 = dgsm.v1
                v2 = dgsm.v2

            End If

            dgsm.Close()
            dgsm.Dispose()
            dgsm = Nothing

        Catch ex As Exception

        End Try

        ' MMM0 only gates the method; the unique name below is built from MMM1.
        If MMM0 = "" Then Exit Sub
        If MMM2 = "" Then Exit Sub
        If Me.DataType <> QueryDesignerDataSource.DataTypeEnum.MeasureData Then Exit Sub

        ' The new measure joins the measure group of mvarSelectedItem, which must be exactly a
        ' server Measure.
        If mvarSelectedItem Is Nothing Then Exit Sub
        If mvarSelectedItem.GetType Is GetType(DSOServer.Measure) = False Then Exit Sub

        Dim MSR As DSOServer.Measure = mvarSelectedItem

        CreateMathMeasure = New DSOServer.Measure(MSR.MeasureGroup, DSOServer.MeasureScopeEnum.NamedSet)
        CreateMathMeasure.UniqueName = measuresHUn & ".[" & MMM1 & "]"
        CreateMathMeasure.Caption = MMM1
        CreateMathMeasure.MemberCaption = MMM1
        CreateMathMeasure.Name = MMM1

        If CreateMathMeasure Is Nothing Then Exit Sub

        ' Dialog picks may be measures or list view items. returnMeasure unwraps both and gives
        ' Nothing for anything else.
        M_1 = Me.returnMeasure(myM)
        M_2 = Me.returnMeasure(myF)


        ' Operations below 10 need a first measure. For 10 and above, M_1 may be Nothing, and the
        ' source references then stay unset.
        If MathOperation < 10 AndAlso M_1 Is Nothing Then Exit Sub

        If M_1 IsNot Nothing Then
            CreateMathMeasure.SimpleCalculationMeasure1 = M_1.UniqueName
            CreateMathMeasure.SimpleCalculationMeasure1withexpression = M_1.MemberExpression
            CreateMathMeasure.SimpleCalculationMeasure1withexpressionAll = M_1.ExtractRelatedWithExpression()

            ' SimpleCalculationMeasure2 receives the caption of M_1 here, not a second measure.
            CreateMathMeasure.SimpleCalculationMeasure2 = M_1.Caption
        End If

        CreateMathMeasure.FormatString = myFormatString
        CreateMathMeasure.SolveOrder = mySolverOrder

        ' The column tuple and row tuple are joined by ten pipe characters. With column
        ' "[Date].[Year]" and no row hierarchies, the result is "[Date].[Year]||||||||||".
        Dim myrelativetuple = Me.tupleColumnAxis & "||||||||||" & Me.tupleRowAxis

        ' The template type is 300 plus the operation, so operation 3 gives "303". The relative
        ' tuple and the measures axis go in as the last two arguments.
        Dim newMeasure2 As DSOServer.Measure = CreateMathMeasure.MeasureTemplate((300 + MathOperation).ToString, "", "", "", "", "", myrelativetuple, measurePosition)
        newMeasure2.IsSimpleCalculation = "YES"
        newMeasure2.Name = CreateMathMeasure.Name
        newMeasure2.Caption = CreateMathMeasure.Caption
        newMeasure2.MemberCaption = CreateMathMeasure.MemberCaption
        newMeasure2.UniqueName = CreateMathMeasure.UniqueName
        ' The first source's unique name, its WithMemberExpression and its related WITH text are
        ' stored on the result.
        If M_1 IsNot Nothing Then
            newMeasure2.SimpleCalculationMeasure1 = M_1.UniqueName
            newMeasure2.SimpleCalculationMeasure1withexpression = M_1.WithMemberExpression
            newMeasure2.SimpleCalculationMeasure1withexpressionAll = M_1.ExtractRelatedWithExpression()
        End If

        newMeasure2.FormatString = myFormatString
        newMeasure2.SolveOrder = mySolverOrder

        If newMeasure2 Is Nothing Then Exit Sub
        newMeasure2.MeasureTemplateType = (300 + MathOperation).ToString
        newMeasure2.IsSimpleCalculation = "YES"
        DropItemOnListView(newMeasure2, True)
    End Sub

    ''' <summary>
    ''' Returns Axis(1) when the parent form has measures on rows. It returns Axis(0) for columns
    ''' and also when measures are on neither axis.
    ''' </summary>
    Private ReadOnly Property measurePosition() As String
        Get
            If Me.CPParentForm.IsMeasureInRow = True Then
                Return "Axis(1)"
            ElseIf Me.CPParentForm.IsMeasureInColumn = True Then
                Return "Axis(0)"
            End If
            Return "Axis(0)"
        End Get
    End Property

    ''' <summary>
    ''' Returns the first hierarchy other than the measures hierarchy on the axis carrying measures,
    ''' searching columns when measures are on neither axis. It gives Nothing when that axis holds
    ''' only measures or nothing.
    ''' </summary>
    Private ReadOnly Property topHierarchyOnAxisWithMesures() As String
        Get
            If Me.CPParentForm.IsMeasureInRow Then
                For Each h As CPHeirarchy In Me.CPParentForm.RowDataSource.CPHeirarchies
                    If h.UniqueName <> Me.measuresHUn Then
                        Return h.UniqueName
                    End If
                Next
            ElseIf Me.CPParentForm.IsMeasureInColumn Then
                For Each h As CPHeirarchy In Me.CPParentForm.ColumnDataSource.CPHeirarchies
                    If h.UniqueName <> Me.measuresHUn Then
                        Return h.UniqueName
                    End If
                Next
            Else
                For Each h As CPHeirarchy In Me.CPParentForm.ColumnDataSource.CPHeirarchies
                    If h.UniqueName <> Me.measuresHUn Then
                        Return h.UniqueName
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Joins the unique name of every column hierarchy except measures with ", ". Each append adds
    ''' at least two characters, so Length &lt; 2 holds only when nothing was added. The trailing
    ''' separator is then cut, so "[A], [B], " becomes "[A], [B]".
    ''' </summary>
    Private ReadOnly Property tupleColumnAxis() As String
        Get
            Dim ReturnString As String = ""
            For Each h As CPHeirarchy In Me.CPParentForm.ColumnDataSource.CPHeirarchies
                If h.UniqueName <> Me.measuresHUn Then
                    ReturnString = ReturnString & h.UniqueName & ", "
                End If
            Next
            If ReturnString.Length < 2 Then Return ""
            ReturnString = ReturnString.Substring(0, ReturnString.Length - 2)
            Return ReturnString
        End Get
    End Property
    ''' <summary>
    ''' Works the same way as tupleColumnAxis, over the row data source.
    ''' </summary>
    Private ReadOnly Property tupleRowAxis() As String
        Get
            Dim ReturnString As String = ""
            For Each h As CPHeirarchy In Me.CPParentForm.RowDataSource.CPHeirarchies
                If h.UniqueName <> Me.measuresHUn Then
                    ReturnString = ReturnString & h.UniqueName & ", "
                End If
            Next
            If ReturnString.Length < 2 Then Return ""
            ReturnString = ReturnString.Substring(0, ReturnString.Length - 2)
            Return ReturnString
        End Get
    End Property
    ''' <summary>
    ''' Uses exact type checks. A Measure is returned as it is, and a ListViewItem yields its Tag
    ''' when that Tag is exactly a Measure. Nothing and any other value give Nothing.
    ''' </summary>
    Private Function returnMeasure(ByVal mm As Object) As DSOServer.Measure
        If mm Is Nothing = False Then
            If mm.GetType Is GetType(DSOServer.Measure) Then
                Return mm
            ElseIf mm.GetType Is GetType(System.Windows.Forms.ListViewItem) Then
                If TryCast(mm, System.Windows.Forms.ListViewItem).Tag Is Nothing = False AndAlso TryCast(mm, System.Windows.Forms.ListViewItem).Tag.GetType Is GetType(DSOServer.Measure) Then
                    Return TryCast(mm, System.Windows.Forms.ListViewItem).Tag
                End If
            End If
        End If
        Return Nothing
    End Function
#End Region


End Class

End Namespace
