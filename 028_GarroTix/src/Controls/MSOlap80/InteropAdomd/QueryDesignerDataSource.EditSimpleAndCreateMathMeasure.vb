' Lets the user edit an existing simple calculated measure, or create a new template-based
' calculated measure, in the measure list of the query designer. Each handler opens the modal
' DialogMeasureCalculateSimple and copies its results into locals. For the MeasureData list it
' then builds a Server.Measure in the selected measure's group with Calculation scope and copies
' the operand measures onto it. It turns that measure into a template measure coded as 200 plus
' the operation number. Editing replaces the selected list item and raises PropertyChanged;
' creating passes the result to DropItemOnListView. Both handlers name the new measure from
' measuresHUn, which finds and caches the cube's measures hierarchy name on first use.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Uid
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ContextIO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parse
Imports GarroTix.Controls
Imports GarroTix.Dialogs
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "Create and Edit"

#Region "Create and Edit Custom Measures"

    ''' <summary>
    ''' Edits the measure on the selected list item. The dialog is seeded from the stored operand
    ''' names, format string, solve order and low/high values, and the item's Tag and Text are
    ''' replaced with the rebuilt measure.
    ''' </summary>
    Private Sub OnMenuEditSimpleMeasure(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)

        ' Used to build unique names of the form hierarchy.[name].
        Const Dot As String = "."
        Const BracketLeft As String = "["
        Const BracketRight As String = "]"

        If sender Is Nothing Then Exit Sub

        Dim item As ListViewItem

        Dim metamemberM1 As Server.Measure = Nothing
        Dim metamemberM2 As Server.Measure = Nothing
        Dim MeasureNew As Server.Measure
        Dim MdxSsas As String = ""
        Dim MeasureName As String = ""
        Dim metamember As Server.Measure
        Dim M1 As Object = Nothing
        Dim M2 As Object = Nothing
        Dim FormatString As String = ""
        Dim SolverOrder As String = ""
        Dim Operation As Integer
        Dim Value1 As Double = 0
        Dim Value2 As Double = 0
        Dim UniqueName As String = ""
        Dim ServerType As String = ""

        Dim CustomMeasure As Server.Measure = Nothing

        Try

            ' The first selected item's Tag is read as the custom measure whose stored calculation
            ' is edited.
            With ListViewControl
                If .SelectedItems.Count > 0 Then
                    CustomMeasure = _
                        .SelectedItems(0).Tag
                    If CustomMeasure Is Nothing Then Exit Sub
                End If
            End With

            ServerType = CustomMeasure.MeasureTemplateType

            metamemberM1 = Cube.MeasureFromUniqueName(CustomMeasure.SimpleCalculationMeasure1)

            ' An empty second operand name marks a calculation with only one measure, so no cube
            ' lookup is made for it.
            Select Case CustomMeasure.SimpleCalculationMeasure2
                Case ""
                    metamemberM2 = Nothing
                Case Else
                    metamemberM2 = Cube.MeasureFromUniqueName(CustomMeasure.SimpleCalculationMeasure2)
            End Select


            ' At least one operand must still resolve in the current cube, or there is nothing to
            ' edit.
            Select Case True
                Case metamemberM1 Is Nothing AndAlso _
                    metamemberM2 Is Nothing
                    Exit Sub
            End Select

            ' This is an exact type match, so a subclass of Server.Measure on the Tag makes the
            ' handler exit.
            If SelectedItems.Item(0).Tag.GetType Is GetType(Server.Measure) Then
                metamember = SelectedItems.Item(0).Tag
            Else
                Exit Sub
            End If

            ' The dialog opens with the Add operator and the selected measure's format string,
            ' solve order and low/high values.
            Dim myForm As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple( _
                                ListViewControl, _
                                metamemberM1, _
                                metamemberM2, _
                                DialogMeasureCalculateSimple.OperatorEnum.Add, _
                                ServerType, _
                                DirectCast(metamember, Server.BaseMember).FormatString, _
                                metamember.SolveOrder, _
                                metamember.SimpleCalculationValue1Low, _
                                metamember.SimpleCalculationValue2High, _
                                "", _
                                "", _
                                "", _
                                Nothing)

            With myForm
                .ImageList16 = ImageList16
                .ImageList16Olap = ImageList16Olap

                ' Fills the dialog controls from the selected measure; Cube is assigned only after
                ' this call.
                .InitialiseControlStateDesignerEditMeasure(metamember)
                .Cube = Cube
                .SetButtonIcons()

                ' Modal; the results below are read only when the user confirmed with DialogOk.
                .ShowDialog()

                If .DialogOk = True Then
                    MeasureName = .MeasureName
                    UniqueName = .UniqueName
                    MdxSsas = .MdxCommand
                    If MdxSsas <> "" Then
                        MdxSsas = MdxSsas & .WithMemberExpression
                    End If


                    M1 = .M1
                    M2 = .M2

                    FormatString = .myFormatString

                    SolverOrder = .mySolverOrder

                    Operation = .Operation

                    Value1 = .v1
                    Value2 = .v2

                End If

                ' Runs whether the dialog was confirmed or cancelled, so the form is always
                ' released before the locals are used.
                .Close()
                .Dispose()
            End With

        Catch ex As Exception

        End Try

        ' An exception anywhere in the Try block is swallowed and leaves UniqueName empty, so a
        ' failed setup and a cancelled dialog both end here.
        If UniqueName = "" Then
            Exit Sub
        End If

        If MdxSsas = "" Then
            Exit Sub
        End If

        ' The list is changed only when it shows measures.
        If Me.DataType = DataTypeEnum.MeasureData Then

            ' The selected item must be a measure, because its MeasureGroup becomes the group of
            ' the rebuilt measure.
            If mvarSelectedItem Is Nothing Then Exit Sub

            If mvarSelectedItem.GetType IsNot GetType(Server.Measure) Then Exit Sub

            ' replaces existing measure
            If Operation < 6 Then

                MeasureNew = New Server.Measure( _
                        CType(mvarSelectedItem, Server.Measure).MeasureGroup, _
                        Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Calculation)

                With MeasureNew
                    ' Example: hierarchy "[Measures]" and name "Margin" give
                    ' "[Measures].[Margin]".
                    .UniqueName = measuresHUn & Dot & BracketLeft & MeasureName & BracketRight
                    .Caption = MeasureName
                    .Name = MeasureName
                End With

            Else

                ' This branch builds the measure the same way as the one above.
                MeasureNew = New Server.Measure( _
                        CType(mvarSelectedItem, Server.Measure).MeasureGroup, _
                        Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Calculation)

                With MeasureNew
                    .UniqueName = measuresHUn & Dot & BracketLeft & MeasureName & BracketRight
                    .Caption = MeasureName
                    .Name = MeasureName
                End With
            End If

            If MeasureNew Is Nothing Then Exit Sub

            ' returnMeasure turns the dialog's M1 and M2 objects into measures; either may come
            ' back Nothing.
            Dim BaseMember1 As Server.Measure = returnMeasure(M1)
            Dim BaseMember2 As Server.Measure = returnMeasure(M2)


            ' Operations 0 to 5 combine two measures, so both are required. Operations 6 and above
            ' use one measure and constant values, so only the first is required.
            Select Case True
                Case Operation < 6 AndAlso (BaseMember1 Is Nothing Or BaseMember2 Is Nothing)
                    Exit Sub

                Case Operation > 5 AndAlso BaseMember1 Is Nothing
                    Exit Sub

            End Select


            ' The operand's unique name, its own with-member expression and its related
            ' with-expressions are all carried, so the calculation can be rebuilt later.
            MeasureNew.SimpleCalculationMeasure1 = BaseMember1.UniqueName
            MeasureNew.SimpleCalculationMeasure1withexpression = BaseMember1.WithMemberExpression
            MeasureNew.SimpleCalculationMeasure1withexpressionAll = BaseMember1.ExtractRelatedWithExpression

            If Operation < 6 Then

                MeasureNew.SimpleCalculationMeasure2 = BaseMember2.UniqueName
                MeasureNew.SimpleCalculationMeasure2withexpression = BaseMember2.WithMemberExpression
                MeasureNew.SimpleCalculationMeasure2withexpressionAll = BaseMember2.ExtractRelatedWithExpression
            Else
                ' For single-measure operations the second operand slot holds the new measure's
                ' own name, and the values go to the low (v1) and high (v2) fields.
                MeasureNew.SimpleCalculationMeasure2 = MeasureName
                MeasureNew.SimpleCalculationValue2High = CType(Value2, Double)
                MeasureNew.SimpleCalculationValue1Low = CType(Value1, Double)
            End If


            MeasureNew.FormatString = FormatString
            MeasureNew.SolveOrder = SolverOrder

            ' The template code is 200 plus the operation, for example operation 3 gives "203".
            ' The returned measure becomes the one stored on the list item.
            metamember = MeasureNew.MeasureTemplate(CStr(200 + Operation), "", "", "", "", "", "", "")

            metamember.IsSimpleCalculation = "YES"

            ' Identity, operands, format and solve order are written again on the measure
            ' MeasureTemplate returned, so they are set whatever that call carries over.
            metamember.UniqueName = MeasureNew.UniqueName
            metamember.Caption = MeasureNew.Caption
            metamember.Name = MeasureNew.Name

            metamember.SimpleCalculationMeasure1 = BaseMember1.UniqueName
            metamember.SimpleCalculationMeasure1withexpression = BaseMember1.WithMemberExpression

            metamember.SimpleCalculationMeasure1withexpressionAll = BaseMember1.ExtractRelatedWithExpression


            If Operation < 6 Then

                metamember.SimpleCalculationMeasure2 = BaseMember2.UniqueName
                metamember.SimpleCalculationMeasure2withexpression = BaseMember2.WithMemberExpression
                metamember.SimpleCalculationMeasure2withexpressionAll = BaseMember2.ExtractRelatedWithExpression
            Else
                metamember.SimpleCalculationMeasure2 = MeasureName
                metamember.SimpleCalculationValue2High = CType(Value2, Double)
                metamember.SimpleCalculationValue1Low = CType(Value1, Double)

            End If

            metamember.FormatString = FormatString
            metamember.SolveOrder = SolverOrder

            If metamember Is Nothing Then Exit Sub

            ' Stores the same code string that was passed to MeasureTemplate, and marks the
            ' measure as a simple calculation.
            metamember.MeasureTemplateType = CStr(200 + Operation)
            metamember.IsSimpleCalculation = "YES"

            ' Batches the item change so the list redraws once, at EndUpdate.
            ListViewControl.BeginUpdate()

            ' The selected item is updated in place, so the edited measure keeps its position in
            ' the list.
            item = ListViewControl.SelectedItems.Item(0)

            item.Tag = metamember
            item.Text = metamember.Caption

            ListViewControl.EndUpdate()
            ListViewControl.Refresh()


            Dim changedItem As Object = metamember
            ' ItemAdded is raised for this replacement as well, with the new measure as the
            ' changed item.
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, changedItem)

            ' For compatibility raise the default events
            ListViewSelectItem()

        End If

    End Sub

    ''' <summary>
    ''' Returns the unique name of the first dimension whose type is Measure and caches it in
    ''' measuresHUn, or returns "" when the cube has none.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As Server.Cube) As String

        For Each d As Server.Dimension In c.Dimensions
            If d.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.Measure Then
                ' Goes through the property setter, so the getter's cache is filled for later
                ' reads.
                measuresHUn = d.UniqueName
                Return d.UniqueName
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Measures hierarchy name used as the prefix of calculated measure names.
    ''' </summary>
    Public Property measuresHUn() As String
        Get
            ' Looked up lazily from Cube. A failed lookup leaves the cache empty, so every read
            ' scans the dimensions again.
            If String.IsNullOrEmpty(mvarMeasuresHUn) Then FindMeasureHierarchyUniqueName(Cube)
            If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                ' Fallback when the cube has no measure dimension.
                Return "[Measures]"
            Else
                Return mvarMeasuresHUn
            End If
        End Get
        Set(ByVal value As String)
            mvarMeasuresHUn = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a new calculated measure from the template dialog and adds it to the list through
    ''' DropItemOnListView.
    ''' </summary>
    Private Sub OnMenuCreateMathMeasure(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)

        If sender Is Nothing Then Exit Sub

        ' Only an exact ToolStripMenuItem sender is accepted.
        If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim mnuItem As ToolStripMenuItem

        mnuItem = sender

        If mnuItem Is Nothing Then Exit Sub

        Const Dot As String = "."
        Const BracketLeft As String = "["
        Const BracketRight As String = "]"

        Dim MeasureNew As Server.Measure
        Dim Formula As String = ""
        Dim MdxSsas As String = ""
        Dim MeasureName As String = ""
        Dim metamember As Server.Measure
        Dim M1 As Object = Nothing
        Dim M2 As Object = Nothing
        Dim FormatString As String = ""
        Dim SolverOrder As String = ""
        Dim Operation As Integer
        Dim Value1 As Double = 0
        Dim Value2 As Double = 0
        Dim UniqueName As String = ""
        Dim CustomMeasure As Server.Measure = Nothing

        Dim _operator As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.Template

        Try

            Dim myForm As DialogMeasureCalculateSimple

            ' The selected measure, if its Tag is exactly a Server.Measure, seeds the dialog;
            ' otherwise Nothing is passed.
            If SelectedItems.Item(0).Tag.GetType Is GetType(Server.Measure) Then
                CustomMeasure = SelectedItems.Item(0).Tag
            End If

            ' This shorter constructor takes only the list, the data type's name and the operator.
            myForm = New DialogMeasureCalculateSimple( _
                                ListViewControl, _
                                DataType.ToString, _
                                _operator)

            With myForm
                .ImageList16 = ImageList16
                .ImageList16Olap = ImageList16Olap


                .InitialiseControlStateDesigner(CustomMeasure)
                .Cube = Cube
                .SetButtonIcons()

                .ShowDialog()

                If .DialogOk = True Then
                    MeasureName = .MeasureName
                    UniqueName = .UniqueName
                    MdxSsas = .MdxCommand

                    If MdxSsas <> "" Then
                        MdxSsas = MdxSsas & .WithMemberExpression
                    End If

                    M1 = .M1
                    M2 = .M2

                    FormatString = .myFormatString

                    SolverOrder = .mySolverOrder

                    Operation = .Operation

                    Value1 = .v1
                    Value2 = .v2

                    ' Only template creation reads the free formula text from the dialog.
                    Formula = .formula

                End If

                .Close()
                .Dispose()
            End With

        Catch ex As Exception

        End Try

        ' Creation checks only UniqueName; unlike editing, an empty MDX command does not stop it.
        If UniqueName = "" Then
            Exit Sub
        End If

        If Me.DataType = DataTypeEnum.MeasureData Then

            If mvarSelectedItem Is Nothing Then Exit Sub

            If mvarSelectedItem.GetType IsNot GetType(Server.Measure) Then Exit Sub

            If Operation < 6 Then

                MeasureNew = New Server.Measure( _
                        CType(mvarSelectedItem, Server.Measure).MeasureGroup, _
                        Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Calculation)

                With MeasureNew
                    .UniqueName = measuresHUn & Dot & BracketLeft & MeasureName & BracketRight
                    .Caption = MeasureName
                    ' Creation also sets MemberCaption, which the edit path leaves unset.
                    .MemberCaption = MeasureName
                    .Name = MeasureName
                End With

            Else

                MeasureNew = New Server.Measure( _
                        CType(mvarSelectedItem, Server.Measure).MeasureGroup, _
                        Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Calculation)

                With MeasureNew
                    .UniqueName = measuresHUn & Dot & BracketLeft & MeasureName & BracketRight
                    .Caption = MeasureName
                    .MemberCaption = MeasureName
                    .Name = MeasureName
                End With

            End If

            If MeasureNew Is Nothing Then Exit Sub

            Dim BaseMember1 As Server.Measure = returnMeasure(M1)
            Dim BaseMember2 As Server.Measure = returnMeasure(M2)


            ' Template mode maps to operation 99, so the checks below use the single-measure
            ' rules.
            If _operator = DialogMeasureCalculateSimple.OperatorEnum.Template Then Operation = 99

            Select Case True
                Case Operation < 6 AndAlso (BaseMember1 Is Nothing Or BaseMember2 Is Nothing)
                    Exit Sub

                ' With operation 99 the first operand is required.
                Case Operation > 5 AndAlso BaseMember1 Is Nothing
                    Exit Sub

            End Select

            MeasureNew.SimpleCalculationMeasure1 = BaseMember1.UniqueName
            MeasureNew.SimpleCalculationMeasure1withexpression = BaseMember1.WithMemberExpression
            MeasureNew.SimpleCalculationMeasure1withexpressionAll = BaseMember1.ExtractRelatedWithExpression


            If Operation < 6 Then
                MeasureNew.SimpleCalculationMeasure2 = BaseMember2.UniqueName
                MeasureNew.SimpleCalculationMeasure2withexpression = BaseMember2.WithMemberExpression
                MeasureNew.SimpleCalculationMeasure2withexpressionAll = BaseMember2.ExtractRelatedWithExpression
            Else

                ' The second operand is optional in template mode and is copied only when the
                ' dialog returned one.
                If BaseMember2 IsNot Nothing Then
                    MeasureNew.SimpleCalculationMeasure2 = BaseMember2.UniqueName
                    MeasureNew.SimpleCalculationMeasure2withexpression = BaseMember2.WithMemberExpression
                    MeasureNew.SimpleCalculationMeasure2withexpressionAll = BaseMember2.ExtractRelatedWithExpression
                End If

            End If

            MeasureNew.FormatString = FormatString
            MeasureNew.SolveOrder = SolverOrder

            ' Operation 99 gives template code "299". The formula is stored as
            ' TemplateWithMeasureBase and also passed as the last template argument.
            If Operation = 99 Then
                MeasureNew.TemplateWithMeasureBase = Formula
                metamember = MeasureNew.MeasureTemplate(CStr(200 + Operation), "", "", "", "", "", "", Formula)
            Else
                metamember = MeasureNew.MeasureTemplate(CStr(200 + Operation), "", "", "", "", "", "", "")
            End If

            metamember.IsSimpleCalculation = "YES"

            ' The finished measure is added to the list instead of replacing the selected item.
            DropItemOnListView(metamember, True)

        End If

    End Sub


#End Region

#End Region

End Class
End Namespace
