' Builds calculated measures for a query designer's measure list and drops each one onto the list
' view. Three handlers are involved: one driven by the simple-calculation dialog, one that parses
' a pipe-delimited description for relative measures (or forwards "Math" commands), and one that
' parses tagged segments for math measures. Each follows the same path. It creates a template
' measure whose unique name is measuresHUn plus the bracketed new name, and fills its
' SimpleCalculation source fields, format string and solve order. It then calls MeasureTemplate
' with a type code, copies names and settings onto the returned measure, marks it
' IsSimpleCalculation "YES", and passes it to DropItemOnListView. Every handler exits without
' adding anything unless DataType is MeasureData.
#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports Statements"

Imports System.Runtime.InteropServices

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Microsoft
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Dialogs.MSOlap80.Core

Imports GarroTix.Constants.Commands
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query


#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region "Supporting Objects"

#Region "Enumerations"

#End Region

#Region "Overridable Methods"

#End Region

    ''' <summary>
    ''' Menu handler for a simple calculated measure: shows DialogMeasureCalculateSimple, reads its
    ''' results, resolves the chosen source measures through returnMeasure, and builds a measure
    ''' with template code 200 plus the dialog's operation.
    ''' </summary>
    Private Sub OnMenuCreateSimpleMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim CMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyMeasureX As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyMeasure1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyMeasure2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyDropMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim myM1Object As Object
        Dim myM2Object As Object
        Dim MyFrmString As String
        Dim MySolverOrder As String
        Dim myV1 As Double
        Dim myV2 As Double
        Dim MyOperation As Integer
        ' Under Ora9iNewLayout the relative-measure handler takes over entirely and nothing below
        ' runs.
        If Ora9iNewLayout = True Then
            OnMenuCreateRelativeMeasure(sender, e)
            Exit Sub
        End If
        myV1 = 0 : myV2 = 0
        MyFrmString = ""
        MySolverOrder = ""
        If sender Is Nothing Then Exit Sub
        ' The exact type is compared, so a subclass of ToolStripMenuItem is rejected as well.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If menu Is Nothing Then Exit Sub
        Dim MySimpleCalc As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple.OperatorEnum
        ' Starts at the operator enum's zero value; a later check compares it to 7 to switch to
        ' the formula-based operation 99.
        MySimpleCalc = CType(0, GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple.OperatorEnum)

        Dim CQMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        Dim MyDimensionUniqueName As String = ""
        Dim MyMeasureName As String = ""
        Dim MyWithMemberExpression As String = ""
        Dim MyFormula As String = ""
        ' The Catch is empty, so a failure while building or showing the dialog leaves the result
        ' strings empty, and the checks after the block then exit without creating a measure.
        Try
            Dim MyBaseMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            ' The base measure comes from the Tag of the first selected list item, and only when
            ' that Tag is exactly a Server.Measure; it seeds the dialog's initial state.
            If Me.SelectedItems(0).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                MyBaseMeasure = CType(Me.SelectedItems(0).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            End If
            Dim CDataPop As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple(Me.ListViewControl, Me.DataType.ToString, MySimpleCalc)
            CDataPop.ImageList16 = Me.ImageList16
            CDataPop.ImageList16Olap = Me.ImageList16Olap
            CDataPop.InitialiseControlStateDesigner(MyBaseMeasure)
            CDataPop.Cube = Me.Cube

            CDataPop.SetButtonIcons()

            ' Modal; results are read back only when the user confirmed, so a cancel leaves every
            ' captured value at its initial empty or zero state.
            CDataPop.ShowDialog()
            If CDataPop.DialogOk = True Then
                MyMeasureName = CDataPop.MeasureName
                MyDimensionUniqueName = CDataPop.UniqueName
                MyWithMemberExpression = CDataPop.MdxCommand
                ' The dialog's with-member expression is appended only after a non-empty
                ' MdxCommand, so an empty MdxCommand keeps the whole expression empty and the
                ' method later exits.
                If MyWithMemberExpression <> "" Then MyWithMemberExpression = MyWithMemberExpression & CDataPop.WithMemberExpression
                myM1Object = CDataPop.M1
                myM2Object = CDataPop.M2
                MyFrmString = CDataPop.myFormatString
                MySolverOrder = CDataPop.mySolverOrder
                MyOperation = CDataPop.Operation
                myV1 = CDataPop.v1 : myV2 = CDataPop.v2
                MyFormula = CDataPop.formula
            End If
            ' These run inside the Try, so they are reached only if nothing before them threw.
            CDataPop.Close()
            CDataPop.Dispose()
            CDataPop = Nothing
        Catch ex As System.Exception
        End Try
        ' Both the unique name and the expression must be non-empty; a cancelled dialog leaves
        ' them "" and ends the handler here.
        If MyDimensionUniqueName = "" Then Exit Sub
        If MyWithMemberExpression = "" Then Exit Sub
        If Not Me.DataType = DataTypeEnum.MeasureData Then Exit Sub
        If Me.mvarSelectedItem Is Nothing Then Exit Sub
        ' The remembered selection must be exactly a Server.Measure, because its MeasureGroup
        ' becomes the group of the new measure.
        If Me.mvarSelectedItem.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then Exit Sub

        ' In both branches the new measure takes the selected measure's group and global default
        ' scope, and its unique name is measuresHUn & ".[" & name & "]"; for a dialog name Margin
        ' it ends in ".[Margin]".
        If MyOperation < 6 Then
            MyMeasureX = CType(Me.mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MyMeasureX.MeasureGroup, MeasureScopeEnum.GlobalDefault)
            CMeasure.UniqueName = Me.measuresHUn & ".[" & MyMeasureName & "]"
            CMeasure.Caption = MyMeasureName
            CMeasure.MemberCaption = MyMeasureName
            CMeasure.Name = MyMeasureName
        Else
            MyMeasureX = CType(Me.mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MyMeasureX.MeasureGroup, MeasureScopeEnum.GlobalDefault)
            CMeasure.UniqueName = Me.measuresHUn & ".[" & MyMeasureName & "]"
            CMeasure.Caption = MyMeasureName
            CMeasure.MemberCaption = MyMeasureName
            CMeasure.Name = MyMeasureName
        End If
        If CMeasure Is Nothing Then Exit Sub

        ' The dialog's M1 and M2 objects are turned into measures here; their unique names and
        ' with-expressions become the calculation sources.
        MyMeasure1 = returnMeasure(myM1Object)
        MyMeasure2 = returnMeasure(myM2Object)
        ' Operator value 7 forces operation 99, which later selects template code "299" and passes
        ' the dialog formula into the template.
        If MySimpleCalc = 7 Then MyOperation = 99
        ' Operations 0 to 5 combine two measures and need both; operations 6 and above, including
        ' 99, need only the first. For the latter, v1 and v2 are stored as the low and high values
        ' instead of a second measure.
        If MyOperation < 6 AndAlso (MyMeasure1 Is Nothing Or MyMeasure2 Is Nothing) Then Exit Sub
        If MyOperation > 5 AndAlso MyMeasure1 Is Nothing Then Exit Sub
        CMeasure.SimpleCalculationMeasure1 = MyMeasure1.UniqueName
        CMeasure.SimpleCalculationMeasure1withexpression = MyMeasure1.WithMemberExpression
        CMeasure.SimpleCalculationMeasure1withexpressionAll = MyMeasure1.ExtractRelatedWithExpression
        If MyOperation < 6 Then
            CMeasure.SimpleCalculationMeasure2 = MyMeasure2.UniqueName
            CMeasure.SimpleCalculationMeasure2withexpression = MyMeasure2.WithMemberExpression
            CMeasure.SimpleCalculationMeasure2withexpressionAll = MyMeasure2.ExtractRelatedWithExpression
        Else
            ' For single-measure operations the second source slot holds the new measure's own
            ' name.
            CMeasure.SimpleCalculationMeasure2 = MyMeasureName
            CMeasure.SimpleCalculationValue2High = myV2
            CMeasure.SimpleCalculationValue1Low = myV1
        End If
        CMeasure.FormatString = MyFrmString
        CMeasure.SolveOrder = MySolverOrder


        ' The template code is 200 plus the operation, so operation 3 gives "203" and operation 99
        ' gives "299". Only 99 stores the formula as TemplateWithMeasureBase and passes it as the
        ' last template argument.
        If MyOperation = 99 Then
            CMeasure.TemplateWithMeasureBase = MyFormula
            MyDropMeasure = CMeasure.MeasureTemplate((200 + MyOperation).ToString, "", "", "", "", "", "", MyFormula)
        Else
            MyDropMeasure = CMeasure.MeasureTemplate((200 + MyOperation).ToString, "", "", "", "", "", "", "")
        End If
        ' The measure returned by MeasureTemplate is given the same names, sources, bounds, format
        ' and solve order as CMeasure, so the dropped item carries them explicitly.
        MyDropMeasure.IsSimpleCalculation = "YES"
        MyDropMeasure.Name = CMeasure.Name
        MyDropMeasure.Caption = CMeasure.Caption
        MyDropMeasure.MemberCaption = CMeasure.MemberCaption
        MyDropMeasure.UniqueName = CMeasure.UniqueName
        MyDropMeasure.SimpleCalculationMeasure1 = MyMeasure1.UniqueName
        MyDropMeasure.SimpleCalculationMeasure1withexpression = MyMeasure1.WithMemberExpression
        MyDropMeasure.SimpleCalculationMeasure1withexpressionAll = MyMeasure1.ExtractRelatedWithExpression
        If MyOperation < 6 Then
            MyDropMeasure.SimpleCalculationMeasure2 = MyMeasure2.UniqueName
            MyDropMeasure.SimpleCalculationMeasure2withexpression = MyMeasure2.WithMemberExpression
            MyDropMeasure.SimpleCalculationMeasure2withexpressionAll = MyMeasure2.ExtractRelatedWithExpression
        Else
            MyDropMeasure.SimpleCalculationMeasure2 = MyMeasureName
            MyDropMeasure.SimpleCalculationValue2High = myV2
            MyDropMeasure.SimpleCalculationValue1Low = myV1
        End If
        MyDropMeasure.FormatString = MyFrmString
        MyDropMeasure.SolveOrder = MySolverOrder
        If MyDropMeasure Is Nothing Then Exit Sub
        MyDropMeasure.MeasureTemplateType = (200 + MyOperation).ToString
        MyDropMeasure.IsSimpleCalculation = "YES"
        ' The finished measure is handed to the list view, which is where it becomes visible to
        ' the user.
        DropItemOnListView(MyDropMeasure, True)
    End Sub

    
    ''' <summary>
    ''' Builds a relative measure from MyMembersAsString. The outer separator "|||||" splits off the
    ''' base caption, and the first part is split on "||||" into a type keyword and the first
    ''' measure's name. For example, "RANK||||[Measures].[Sales]|||||Sales" gives keyword RANK,
    ''' first measure [Measures].[Sales], new name "Sales - Rank", format "#,#0", type 3 and
    ''' template code "303".
    ''' </summary>
    Public Sub OnMenuExternal_CreateRelativeMeasure(ByVal MySender As Object,
                                                  ByVal MyEvents As EventArgs,
                                                  ByVal MyCommand As String,
                                                  ByVal MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy,
                                                  ByVal MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level,
                                                  ByVal MyDDLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level,
                                                  ByVal MyMembersAsString As String,
                                                  ByVal MyMember As Object,
                                                  ByVal MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member,
                                                  Optional ByVal FunctionType As String = "",
                                                  Optional ByVal Measure1 As Object = Nothing,
                                                  Optional ByVal Measure2 As Object = Nothing)


        ' Any command starting with "Math" goes to the math-measure handler with every argument
        ' unchanged, and nothing else here runs.
        If MyCommand.StartsWith("Math") Then
            OnMenuExternal_CreateMathMeasure(MySender, MyEvents, MyCommand, MyHierarchy, MyLevel, MyDDLevel, MyMembersAsString, MyMember, MyMemberA, FunctionType, Measure1, Measure2)
            Exit Sub
        End If
        Dim Myres As String = ""
        Dim MyDropMeasure, CMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MySplit() As String
        Dim MysplitA() As String
        Dim MyFirstMeasure As String
        Dim MySecondMeasure As String
        Dim MyNewMeasure As String
        Dim MyFrmString As String
        Dim MySolverOrder As String
        Dim MySType As Integer
        Dim myV1 As Double
        Dim myV2 As Double
        ' Index 1 of both arrays is read, so the input must contain the five-pipe separator and,
        ' before it, the four-pipe separator.
        MySplit = Split(MyMembersAsString, "|||||")
        MysplitA = Split(MySplit(0), "||||")  'Measure setup.
        MyFirstMeasure = MysplitA(1)
        MySecondMeasure = MySplit(1)
        MyNewMeasure = "" : myV1 = 0 : myV2 = 0

        MyFrmString = ""
        ' The solve order defaults to "0" here, whereas the dialog path takes it from the dialog.
        MySolverOrder = "0"
        If MyFirstMeasure = "" Then Exit Sub
        ' The keyword is matched case-insensitively, and each case sets a format string, a suffix
        ' for the new name, and a type from 0 to 5. An unrecognised keyword leaves the type at 0,
        ' the name without a suffix and the format string empty, so it still produces template
        ' code "300".
        Select Case MysplitA(0).ToUpper
            Case "DIFFPERCENT"
                MyFrmString = "PERCENT"
                MySecondMeasure = MySecondMeasure & " - Diff %"
                MySType = 0
            Case "DIFFINDEX"
                MyFrmString = "0.00"
                MySecondMeasure = MySecondMeasure & " - Diff I"
                MySType = 1
            Case "DIFFONLY"
                MyFrmString = "#,#0.00"
                MySecondMeasure = MySecondMeasure & " - Diff"
                MySType = 2
            Case "RANK"
                MyFrmString = "#,#0"
                MySecondMeasure = MySecondMeasure & " - Rank"
                MySType = 3
            Case "PERCENTINSERIES"
                MyFrmString = "PERCENT"
                MySecondMeasure = MySecondMeasure & " - % Series"
                MySType = 4
            Case "PERCENTINSET"
                MyFrmString = "PERCENT"
                MySecondMeasure = MySecondMeasure & " - % mSet"
                MySType = 5
        End Select
        If Not Me.DataType = DataTypeEnum.MeasureData Then Exit Sub
        ' The type is always 0 to 5 at this point. The group is a new CPMeasureGroup over the
        ' cube's MeasureLevel with MeasureGroupEnum.Data, not the group of a selected measure.
        If MySType < 6 Then
            CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup(Me.Cube.MeasureLevel, MeasureGroupEnum.Data), MeasureScopeEnum.GlobalDefault)
            CMeasure.UniqueName = Me.measuresHUn & ".[" & MySecondMeasure & "]"
            CMeasure.Caption = MySecondMeasure : CMeasure.MemberCaption = MySecondMeasure : CMeasure.Name = MySecondMeasure
        End If
        CMeasure.SimpleCalculationMeasure1 = MyFirstMeasure
        CMeasure.SimpleCalculationMeasure1withexpression = ""  'the A object can have a different with member exp so we need to pay attention...
        CMeasure.SimpleCalculationMeasure1withexpressionAll = ""
        ' The second source slot holds the literal text "Caption" rather than a measure name.
        CMeasure.SimpleCalculationMeasure2 = "Caption"
        CMeasure.FormatString = MyFrmString
        CMeasure.SolveOrder = MySolverOrder
        ' The code is 300 plus the type; DIFFINDEX gives "301". The seventh argument joins the
        ' column and row tuple axes with ten pipes, and the last argument passes the current
        ' measurePosition.
        MyDropMeasure = CMeasure.MeasureTemplate((300 + MySType).ToString, "", "", "", "", "", Me.tupleColumnAxis & "||||||||||" & Me.tupleRowAxis, Me.measurePosition)
       
        MyDropMeasure.IsSimpleCalculation = "YES"

        MyDropMeasure.Name = CMeasure.Name
        MyDropMeasure.Caption = CMeasure.Caption
        MyDropMeasure.MemberCaption = CMeasure.MemberCaption
        MyDropMeasure.UniqueName = CMeasure.UniqueName

        CMeasure.SimpleCalculationMeasure1 = MyFirstMeasure
        CMeasure.SimpleCalculationMeasure1withexpression = ""
        CMeasure.SimpleCalculationMeasure1withexpressionAll = ""
        MyDropMeasure.FormatString = MyFrmString
        MyDropMeasure.SolveOrder = MySolverOrder
        If MyDropMeasure Is Nothing Then Exit Sub
        MyDropMeasure.MeasureTemplateType = (300 + MySType).ToString
        MyDropMeasure.IsSimpleCalculation = "YES"
        ' Adds the relative measure to the list view, the same way the other handlers finish.
        DropItemOnListView(MyDropMeasure, True)
        Exit Sub
    End Sub


    ''' <summary>
    ''' Builds a math measure from segments of MyMembersAsString separated by "|&lt;||&gt;|" and
    ''' tagged UN€:, CA€:, WI€:, SO€: and FO€:. FunctionType is both the template code and, parsed
    ''' as an integer, the switch for the formula template (99). Measure1 and Measure2 may each be a
    ''' Server.Measure or a QueryContext.QueryMeasure.
    ''' </summary>
    Private Sub OnMenuExternal_CreateMathMeasure2(ByVal MySender As Object,
                                                  ByVal MyEvents As EventArgs,
                                                  ByVal MyCommand As String,
                                                  ByVal MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy,
                                                  ByVal MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level,
                                                  ByVal MyDDLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level,
                                                  ByVal MyMembersAsString As String,
                                                  ByVal MyMember As Object,
                                                  ByVal MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member,
                                                  Optional ByVal FunctionType As String = "",
                                                  Optional ByVal Measure1 As Object = Nothing,
                                                  Optional ByVal Measure2 As Object = Nothing)
        Dim MyDropMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim CMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Try
            Dim MysplitA() As String
            Dim MyBaseString As String = ""
            ' Stays 999 when FunctionType is empty or not numeric; only the value 99 changes the
            ' template call.
            Dim MyIsItAMemberCalculation As Integer = 999
            Dim MyFinalMeasure As String = ""
            Dim myV1 As Double : Dim myV2 As Double
            myV1 = 0 : myV2 = 0
            Dim MyTemplateWithMeasure As String = ""
            Dim MyTheAlias As String = ""
            Dim MyWithMemberExpression As String = ""
            Dim MyFrmString As String = ""
            Dim MySolverOrder As String = ""
            Try
                ' CInt throws on non-numeric text, and the empty Catch keeps the 999 default.
                MyIsItAMemberCalculation = CInt(FunctionType)
            Catch ex As Exception
            End Try

            MysplitA = Split(MyMembersAsString, "|<||>|")
            ' A segment without a known tag is ignored, and a repeated tag overwrites the earlier
            ' value. Replace removes every occurrence of the tag text, not only the prefix. For
            ' example, "UN€:[Measures].[X]|<||>|CA€:Ratio" gives base "[Measures].[X]" and alias
            ' "Ratio", so the unique name ends in ".[Ratio]".
            For Each ob As String In MysplitA
                If ob.StartsWith("UN€:") Then
                    MyBaseString = ob.Replace("UN€:", "")
                ElseIf ob.StartsWith("CA€:") Then
                    MyTheAlias = ob.Replace("CA€:", "")
                ElseIf ob.StartsWith("WI€:") Then
                    MyWithMemberExpression = ob.Replace("WI€:", "")
                ElseIf ob.StartsWith("SO€:") Then
                    MySolverOrder = ob.Replace("SO€:", "")
                ElseIf ob.StartsWith("FO€:") Then
                    MyFrmString = ob.Replace("FO€:", "")
                End If
            Next
            ' Without a UN€: segment nothing is built; the new measure's names come from the CA€:
            ' alias.
            If MyBaseString = "" Then Exit Sub
            MyFinalMeasure = MyTheAlias
            If Not Me.DataType = DataTypeEnum.MeasureData Then Exit Sub

            ' The group follows Measure1's type. A Server.Measure lends its own group. A
            ' QueryMeasure uses the cube's default measure group, or Cube.Measures.CPMeasureGroup
            ' when there is no default measure. Any other type leaves CMeasure unset, and the
            ' handler exits.
            If Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                Dim MyTempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(Measure1, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MyTempMeasure.MeasureGroup, MeasureScopeEnum.GlobalDefault)
                CMeasure.UniqueName = Me.measuresHUn & ".[" & MyFinalMeasure & "]"
                CMeasure.Caption = MyFinalMeasure : CMeasure.MemberCaption = MyFinalMeasure : CMeasure.Name = MyFinalMeasure
            ElseIf Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                Dim MyTempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = CType(Measure1, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)

                If Cube.DefaultMeasure Is Nothing Then
                    CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(Cube.Measures.CPMeasureGroup, MeasureScopeEnum.GlobalDefault)
                Else
                    CMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(Cube.DefaultMeasure.MeasureGroup, MeasureScopeEnum.GlobalDefault)
                End If
                CMeasure.UniqueName = Me.measuresHUn & ".[" & MyFinalMeasure & "]"
                CMeasure.Caption = MyFinalMeasure : CMeasure.MemberCaption = MyFinalMeasure : CMeasure.Name = MyFinalMeasure
            End If
            If CMeasure Is Nothing Then Exit Sub

            ' A Server.Measure supplies its unique name, member expression and related
            ' with-expression, and a tuple measure replaces the latter with its
            ' TupleWithMemberExpressionMDX. A QueryMeasure supplies only its MeasureName.
            If Not Measure1 Is Nothing AndAlso Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                Dim tempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(Measure1, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                CMeasure.SimpleCalculationMeasure1 = tempMeasure.UniqueName
                CMeasure.SimpleCalculationMeasure1withexpression = tempMeasure.MemberExpression
                CMeasure.SimpleCalculationMeasure1withexpressionAll = tempMeasure.ExtractRelatedWithExpression()
                If tempMeasure.IsItTuple = True Then
                    CMeasure.SimpleCalculationMeasure1withexpressionAll = tempMeasure.TupleWithMemberExpressionMDX
                End If
            ElseIf Measure1.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                Dim tempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = CType(Measure1, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                CMeasure.SimpleCalculationMeasure1 = tempMeasure.MeasureName
            End If

            ' The second source follows the same rules; when Measure2 is Nothing, the second slot
            ' is not assigned.
            If Not Measure2 Is Nothing AndAlso Not Measure2 Is Nothing AndAlso Measure2.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                Dim tempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(Measure2, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                CMeasure.SimpleCalculationMeasure2 = tempMeasure.UniqueName
                CMeasure.SimpleCalculationMeasure2withexpression = tempMeasure.MemberExpression
                CMeasure.SimpleCalculationMeasure2withexpressionAll = tempMeasure.ExtractRelatedWithExpression()
                If tempMeasure.IsItTuple = True Then
                    CMeasure.SimpleCalculationMeasure2withexpressionAll = tempMeasure.TupleWithMemberExpressionMDX
                End If
            ElseIf Not Measure2 Is Nothing AndAlso Measure2.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure) Then
                Dim tempMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = CType(Measure2, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                CMeasure.SimpleCalculationMeasure2 = tempMeasure.MeasureName
            End If
            CMeasure.FormatString = MyFrmString
            CMeasure.SolveOrder = MySolverOrder

            ' The WI€: expression becomes the template base, and is passed to MeasureTemplate,
            ' only when FunctionType parsed to 99.
            MyTemplateWithMeasure = MyWithMemberExpression
            If MyIsItAMemberCalculation = 99 Then
                CMeasure.TemplateWithMeasureBase = MyTemplateWithMeasure
                MyDropMeasure = CMeasure.MeasureTemplate(FunctionType, "", "", "", "", "", "", MyTemplateWithMeasure)

            Else
                MyDropMeasure = CMeasure.MeasureTemplate(FunctionType, "", "", "", "", "", "", "")
            End If

            ' Any exception in this method is shown in a message, and nothing is added to the list.
            MyDropMeasure.IsSimpleCalculation = "YES"
            DropItemOnListView(MyDropMeasure, True)
        Catch ex As Exception
            ' Only the exception message is shown; the handler then returns normally to the
            ' caller.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
