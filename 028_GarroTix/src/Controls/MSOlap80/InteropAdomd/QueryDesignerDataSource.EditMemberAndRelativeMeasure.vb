' Handles the two edit commands of the measure list: each reads the selected list item, opens
' DialogMeasureCalculateSimple modally with that item's current settings, and on confirmation
' builds a new calculated measure from the dialog's results. Both handlers build the measure
' through Measure.MeasureTemplate. Simple member math uses template code 200 plus the operation
' type, and relative measures use 300 plus the operation type. The result replaces the Tag and
' text of the first selected item of ListViewControl, after which PropertyChanged is raised with
' ItemAdded and ListViewSelectItem is called. Both handlers read the partial class's shared Cube,
' DataType, mvarSelectedItem and measuresHUn state.
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices

Imports System.Linq

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Common.MSOlap80
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Support.MSOlap80.DragDropOlap
Imports GarroTix.Support.MSOlap80.InteropAdomd

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.VariablesAndProperty

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports GarroTix.Controls.MSOlap80.AdomdControlBase


Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "MemberEvent"

#Region "SubMenuEdit"

    ''' <summary>
    ''' Edits a math calculated member. The dialog is seeded from the CPMember in the first selected
    ''' item, and on OK the selected list entry is replaced by a calculated measure built from the
    ''' measures the dialog returns. Nothing changes when the dialog is cancelled or any check below
    ''' fails.
    ''' </summary>
    Private Sub OnMenuEditMember(ByVal sender As Object, ByVal e As System.EventArgs)

        If sender Is Nothing Then Exit Sub
        ' The check is an exact type match, so a sender whose type only derives from ListView also
        ' ends the handler.
        If sender.GetType Is GetType(ListView) = False Then Exit Sub
        Dim item As System.Windows.Forms.ListViewItem

        Dim oldmeasure As Measure

        ' These hold the dialog's results and keep their empty defaults unless the dialog reports
        ' DialogOk; the checks after the Try rely on that.
        Dim m1 As Object = Nothing
        Dim m2 As Object = Nothing
        Dim formatstring As String = ""
        Dim solverorderbyuser As String = ""
        Dim formula As String = ""
        Dim mynew1s As Measure

        Dim BrrssOperationType As Integer = 0



        Dim Brrms As String = ""
        Dim Brrmu As String = ""
        Dim Brrmuclean As String = ""

        Dim UniqueNamemReference As String = ""
        Dim vr1 As Double = 0
        Dim vr2 As Double = 0


        Dim selectedMeasure As CPMember

        Dim op As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.None
        Dim oldMeasure1 As Measure = Nothing
        Dim oldMeasure2 As Measure = Nothing
        Dim pendingQueryMeasure As QueryMeasure = Nothing

        Try

            ' Only a Tag of exactly CPMember is editable here and any other Tag ends the handler.
            ' An empty selection throws, and the Catch swallows it.
            If SelectedItems(0).Tag.GetType Is GetType(CPMember) Then
                selectedMeasure = SelectedItems(0).Tag
            Else
                Exit Sub
            End If

            'set member

            Dim absoluteBaseMember = Cube.MemberFromUniqueName(selectedMeasure.MathBaseMemberUniqueName)
            Dim absoluteAddedMember = Cube.MemberFromUniqueName(selectedMeasure.MathAddedMemberUniqueName)

            ' Each operand is resolved from its stored unique name. When the cube does not know
            ' the name, the member's Parent is used instead, and without a parent a placeholder
            ' Member on DescendantLevel captioned T1 or T2 stands in.
            Dim mathBaseCPMember As CPMember
            If absoluteBaseMember IsNot Nothing Then
                mathBaseCPMember = New CPMember(absoluteBaseMember, selectedMeasure, True, True)
            Else
                If selectedMeasure.Parent IsNot Nothing Then
                    mathBaseCPMember = New CPMember(selectedMeasure.Parent, selectedMeasure, True, True)
                Else
                    Dim er As New Member(selectedMeasure.DescendantLevel)
                    er.Caption = "T1"
                    mathBaseCPMember = New CPMember(er, selectedMeasure, True, True)
                End If
            End If

            Dim mathAddedCPMember As CPMember
            If absoluteAddedMember IsNot Nothing Then
                mathAddedCPMember = New CPMember(absoluteAddedMember, selectedMeasure, True, True)
            Else
                If selectedMeasure.Parent IsNot Nothing Then
                    mathAddedCPMember = New CPMember(selectedMeasure.Parent, selectedMeasure, True, True)
                Else
                    Dim er As New Member(selectedMeasure.DescendantLevel)
                    er.Caption = "T2"
                    mathAddedCPMember = New CPMember(er, selectedMeasure, True, True)
                End If
            End If

            Dim mathBaseMemberCaption As String = selectedMeasure.MathBaseMemberCaption
            Dim mathAddedMemberCaption As String = selectedMeasure.MathAddedMemberCaption


            Dim memberSet As String = ""
            Dim mathFormatStringByUser As String = selectedMeasure.MathFormatStringByUser
            Dim mathSolveOrder As String = selectedMeasure.MathSolveOrder

            ' Operation type 6 stores its member set after the 6||| prefix; for example
            ' "6|||{A,B}" splits into an empty first part and "{A,B}", which becomes memberSet.
            ' Other options leave memberSet empty.
            If selectedMeasure.CPMemberOption = CPMember.CPOption.Math AndAlso selectedMeasure.MathOperationType.StartsWith("6|||") Then
                Dim words() = Split(selectedMeasure.MathOperationType, "6|||")
                If words.Length > 1 Then
                    memberSet = words(1)
                End If
            End If

            ' The dialog starts with no operand measures, operator None and empty relative-mode
            ' text, and receives the stored format string, solve order, member set and operand
            ' captions.
            Dim dialogCalculateSimple As New DialogMeasureCalculateSimple(
                 Me.ListViewControl,
                 oldMeasure1, oldMeasure2, op, Brrmuclean,
                 mathFormatStringByUser,
                 mathSolveOrder, 0, 0, memberSet, mathBaseMemberCaption, mathAddedMemberCaption,
                 Me.Cube)

            dialogCalculateSimple.ImageList16 = ImageList16
            dialogCalculateSimple.ImageList16Olap = ImageList16Olap

            ' No existing Measure is passed here, whereas the relative-measure edit passes the
            ' measure it edits.
            dialogCalculateSimple.InitialiseControlStateDesigner(Nothing)
            dialogCalculateSimple.Cube = Cube
            dialogCalculateSimple.SetButtonIcons()
            ' ShowDialog blocks until the dialog closes, so the results below are read only after
            ' the user has finished.
            dialogCalculateSimple.ShowDialog()

            If dialogCalculateSimple.DialogOk Then

                UniqueNamemReference = dialogCalculateSimple.MeasureName
                Brrms = dialogCalculateSimple.UniqueName
                Brrmu = dialogCalculateSimple.MdxCommand
                ' The WITH MEMBER text is appended only when the dialog produced an MDX command,
                ' so an empty command stays empty.
                If Brrmu <> "" Then
                    Brrmu = Brrmu & dialogCalculateSimple.WithMemberExpression
                End If
                m1 = dialogCalculateSimple.M1
                m2 = dialogCalculateSimple.M2
                formatstring = dialogCalculateSimple.myFormatString
                solverorderbyuser = dialogCalculateSimple.mySolverOrder
                BrrssOperationType = dialogCalculateSimple.Operation
                vr1 = dialogCalculateSimple.v1
                vr2 = dialogCalculateSimple.v2
                formula = dialogCalculateSimple.formula
            End If

            ' The dialog is closed and disposed after both OK and cancel. Any exception in the Try
            ' is swallowed by the empty Catch, leaving the result variables as far as they had
            ' been assigned.
            dialogCalculateSimple.Close()
            dialogCalculateSimple.Dispose()
            dialogCalculateSimple = Nothing

        Catch ex As Exception
        End Try

        ' An empty Brrms means the dialog was cancelled or failed before its results were read.
        ' The edit also needs the list to hold measure data and mvarSelectedItem to be exactly a
        ' Measure, whose group the new measure joins.
        If Brrms = "" Then Exit Sub
        If DataType <> DataTypeEnum.MeasureData Then Exit Sub

        If mvarSelectedItem Is Nothing Then Exit Sub
        If mvarSelectedItem.GetType Is GetType(Measure) = False Then Exit Sub

        ' Both branches build the same calculated measure, named after the dialog's MeasureName.
        ' For example, the name Margin gives measuresHUn followed by .[Margin] as the unique name.
        If BrrssOperationType < 6 Then

            oldmeasure = mvarSelectedItem

            mynew1s = New Measure(oldmeasure.MeasureGroup, MeasureScopeEnum.Calculated)
            mynew1s.UniqueName = measuresHUn & ".[" & UniqueNamemReference & "]"
            mynew1s.Caption = UniqueNamemReference
            mynew1s.MemberCaption = UniqueNamemReference
            mynew1s.Name = UniqueNamemReference

        Else

            oldmeasure = mvarSelectedItem
            mynew1s = New Measure(oldmeasure.MeasureGroup, MeasureScopeEnum.Calculated)
            mynew1s.UniqueName = measuresHUn & ".[" & UniqueNamemReference & "]"
            mynew1s.Caption = UniqueNamemReference
            mynew1s.MemberCaption = UniqueNamemReference
            mynew1s.Name = UniqueNamemReference

        End If

        If mynew1s Is Nothing Then Exit Sub

        Dim absoluteMeasure1 = returnMeasure(m1)
        Dim absoluteReferenceMeasure = returnMeasure(m2)

        ' op keeps its initial None in this handler, so the operation type becomes 99, which
        ' selects the formula-based template 299 below.
        If op = DialogMeasureCalculateSimple.OperatorEnum.None Then
            BrrssOperationType = 99
        End If

        ' Operation types 0 to 5 need both operand measures. Types 6 and above need only the
        ' first, and the second is copied below only when it resolved.
        If BrrssOperationType < 6 AndAlso (absoluteMeasure1 Is Nothing Or absoluteReferenceMeasure Is Nothing) Then
            Exit Sub
        ElseIf BrrssOperationType > 5 AndAlso absoluteMeasure1 Is Nothing Then
            Exit Sub
        End If

        mynew1s.SimpleCalculationMeasure1 = absoluteMeasure1.UniqueName
        mynew1s.SimpleCalculationMeasure1withexpression = absoluteMeasure1.WithMemberExpression
        mynew1s.SimpleCalculationMeasure1withexpressionAll = absoluteMeasure1.ExtractRelatedWithExpression

        If BrrssOperationType < 6 Then
            mynew1s.SimpleCalculationMeasure2 = absoluteReferenceMeasure.UniqueName
            mynew1s.SimpleCalculationMeasure2withexpression = absoluteReferenceMeasure.WithMemberExpression
            mynew1s.SimpleCalculationMeasure2withexpressionAll = absoluteReferenceMeasure.ExtractRelatedWithExpression
        ElseIf Not absoluteReferenceMeasure Is Nothing Then
            mynew1s.SimpleCalculationMeasure2 = absoluteReferenceMeasure.UniqueName
            mynew1s.SimpleCalculationMeasure2withexpression = absoluteReferenceMeasure.WithMemberExpression
            mynew1s.SimpleCalculationMeasure2withexpressionAll = absoluteReferenceMeasure.ExtractRelatedWithExpression
        End If

        ' Format string and solve order come from the dialog, not from the measure being replaced.
        mynew1s.FormatString = formatstring
        mynew1s.SolveOrder = solverorderbyuser

        Dim newMeasureClone As Measure
        ' The template code is 200 plus the operation type, so 99 gives "299". Only that code
        ' passes the dialog's formula, which is also kept in TemplateWithMeasureBase; other codes
        ' get an empty formula argument.
        If BrrssOperationType = 99 Then
            mynew1s.TemplateWithMeasureBase = formula
            newMeasureClone = mynew1s.MeasureTemplate((200 + BrrssOperationType).ToString, "", "", "", "", "", "", formula)
        Else
            newMeasureClone = mynew1s.MeasureTemplate((200 + BrrssOperationType).ToString, "", "", "", "", "", "", "")
        End If
        ' The result of MeasureTemplate, not mynew1s, is what gets flagged and stored in the list.
        newMeasureClone.IsSimpleCalculation = "YES"

        ' The first selected item is updated in place between BeginUpdate and EndUpdate, so its
        ' position is kept and the list repaints once.
        ListViewControl.BeginUpdate()

        item = ListViewControl.SelectedItems(0)
        item.Tag = newMeasureClone
        item.Text = newMeasureClone.Caption

        ListViewControl.EndUpdate()
        ListViewControl.Refresh()

        Dim objparam As Object = newMeasureClone
        ' Listeners receive the replacement measure through the ItemAdded notification; the item's
        ' previous Tag is not passed along.
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, objparam)

        ListViewSelectItem()

    End Sub

    ''' <summary>
    ''' Edits a relative measure. The dialog opens on the measures that the selected measure
    ''' references, and on OK the list entry is replaced by a measure built from template code 300
    ''' plus the dialog's operation type. Only operation types below 6 produce a replacement.
    ''' </summary>
    Private Sub OnMenuEditRelativeMeasure(ByVal sender As Object, ByVal e As System.EventArgs)

        If sender Is Nothing Then Exit Sub
        If sender.GetType Is GetType(ListView) = False Then Exit Sub
        Dim myListView As ListView = CType(sender, ListView)
        If myListView Is Nothing Then Exit Sub

        Dim item As System.Windows.Forms.ListViewItem

        Dim oldmeasure1 As Measure = Nothing
        Dim oldmeasure2 As Measure
        Dim NewEditRelativeMeasure As Measure = Nothing
        Dim selectedMeasure As Measure = Nothing
        Dim editedMeasure As Measure = Nothing
        Dim m1 As Object = Nothing
        Dim m2 As Object = Nothing
        Dim formatstring As String = ""
        Dim solverorderbyuser As String = ""
        Dim BrrssOperationType As Integer = 0
        Dim Brrms As String = ""
        Dim Brrmu As String = ""
        Dim relativeMode As String = ""
        Dim UniqueNamemReference As String = ""
        Dim vr1 As Double = 0
        Dim vr2 As Double = 0

        ' Unlike the member edit, the operator is fixed at CalculationRelative before the dialog
        ' opens.
        Dim op As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.CalculationRelative
        Dim pendingQueryMeasure As QueryMeasure = Nothing

        Try

            ' selectedMeasure is set only for a Measure Tag. With any other Tag a later step
            ' throws, and the empty Catch ends the edit with no change.
            If SelectedItems(0).Tag.GetType Is GetType(Measure) Then
                selectedMeasure = SelectedItems(0).Tag
            End If

            ' With no selection editedMeasure stays Nothing, so reading its MeasureTemplateType
            ' throws and likewise ends in the Catch.
            If Me.ListViewControl.SelectedItems.Count > 0 Then

                editedMeasure = CType(Me.ListViewControl.SelectedItems(0).Tag, Measure)
                If editedMeasure Is Nothing Then Exit Sub

            End If

            ' The edited measure's current template type is handed to the dialog as the relative
            ' mode.
            relativeMode = editedMeasure.MeasureTemplateType

            ' The names are crossed. oldmeasure2 holds SimpleCalculationMeasure1 and is passed as
            ' the dialog's first measure, while oldmeasure1 holds the optional
            ' SimpleCalculationMeasure2 and goes second. The edit stops only when neither resolves
            ' in the cube.
            oldmeasure2 = Cube.MeasureFromUniqueName(editedMeasure.SimpleCalculationMeasure1)


            If editedMeasure.SimpleCalculationMeasure2 <> "" Then
                oldmeasure1 = Cube.MeasureFromUniqueName(editedMeasure.SimpleCalculationMeasure2)
            End If

            If oldmeasure2 Is Nothing AndAlso oldmeasure1 Is Nothing Then Exit Sub

            ' When the first referenced measure resolves, it replaces the edited measure as the
            ' source of the format string, solve order and low and high values given to the
            ' dialog.
            If SelectedItems(0).Tag.GetType Is GetType(Measure) AndAlso oldmeasure2 IsNot Nothing Then
                selectedMeasure = oldmeasure2
            End If

            ' Cube is passed as Nothing here and set through the property before the dialog is
            ' shown; the member set and caption arguments are left empty.
            Dim dialogCalculateSimple As New DialogMeasureCalculateSimple(
                Me.ListViewControl,
                oldmeasure2, oldmeasure1, op, relativeMode,
            selectedMeasure.FormatString,
            selectedMeasure.SolveOrder, selectedMeasure.SimpleCalculationValue1Low, selectedMeasure.SimpleCalculationValue2High, "", "", "", Nothing)


            dialogCalculateSimple.ImageList16 = ImageList16
            dialogCalculateSimple.ImageList16Olap = ImageList16Olap

            ' The controls are initialised from selectedMeasure, which may be the referenced base
            ' measure after the switch above.
            dialogCalculateSimple.InitialiseControlStateDesigner(selectedMeasure)
            dialogCalculateSimple.Cube = Cube
            dialogCalculateSimple.SetButtonIcons()
            dialogCalculateSimple.ShowDialog()


            If dialogCalculateSimple.DialogOk Then
                UniqueNamemReference = dialogCalculateSimple.MeasureName
                Brrms = dialogCalculateSimple.UniqueName
                Brrmu = dialogCalculateSimple.MdxCommand
                If Brrmu <> "" Then
                    Brrmu = Brrmu & dialogCalculateSimple.WithMemberExpression
                End If
                m1 = dialogCalculateSimple.M1
                m2 = dialogCalculateSimple.M2
                formatstring = dialogCalculateSimple.myFormatString
                solverorderbyuser = dialogCalculateSimple.mySolverOrder
                BrrssOperationType = dialogCalculateSimple.Operation
                vr1 = dialogCalculateSimple.v1
                vr2 = dialogCalculateSimple.v2

            End If

            dialogCalculateSimple.Close()
            dialogCalculateSimple.Dispose()
            dialogCalculateSimple = Nothing

        Catch ex As Exception
        End Try


        ' Both the unique name and the MDX command must be non-empty, a stricter condition than in
        ' the member edit.
        If Brrms = "" Then Exit Sub
        If Brrmu = "" Then Exit Sub
        If DataType <> DataTypeEnum.MeasureData Then Exit Sub
        If mvarSelectedItem Is Nothing Then Exit Sub

        If mvarSelectedItem.GetType Is GetType(Measure) = False Then Exit Sub

        ' Only operation types below 6 build a replacement. For 6 and above NewEditRelativeMeasure
        ' stays Nothing, and the next check ends the edit.
        If BrrssOperationType < 6 Then
            Dim oldmeasure As Measure = mvarSelectedItem

            NewEditRelativeMeasure = New Measure(oldmeasure.MeasureGroup, MeasureScopeEnum.Calculated)
            NewEditRelativeMeasure.UniqueName = measuresHUn & ".[" & UniqueNamemReference & "]"
            NewEditRelativeMeasure.Caption = UniqueNamemReference
            NewEditRelativeMeasure.MemberCaption = UniqueNamemReference
            NewEditRelativeMeasure.Name = UniqueNamemReference
        Else

        End If

        If NewEditRelativeMeasure Is Nothing Then Exit Sub

        ' Only the first operand is required; a missing second operand leaves
        ' SimpleCalculationMeasure2 unset.
        Dim absoluteMeasure1 = returnMeasure(m1)
        Dim absoluteReferenceMeasure = returnMeasure(m2)

        If BrrssOperationType < 6 AndAlso absoluteMeasure1 Is Nothing Then
            Exit Sub
        End If

        NewEditRelativeMeasure.SimpleCalculationMeasure1 = absoluteMeasure1.UniqueName
        NewEditRelativeMeasure.SimpleCalculationMeasure1withexpression = absoluteMeasure1.WithMemberExpression
        NewEditRelativeMeasure.SimpleCalculationMeasure1withexpressionAll = absoluteMeasure1.ExtractRelatedWithExpression
        If absoluteReferenceMeasure IsNot Nothing Then
            NewEditRelativeMeasure.SimpleCalculationMeasure2 = absoluteReferenceMeasure.UniqueName
        End If
        NewEditRelativeMeasure.FormatString = formatstring
        NewEditRelativeMeasure.SolveOrder = solverorderbyuser

        Dim newMeasureClone As Measure
        ' The template code is 300 plus the operation type; for example, type 2 gives "302". The
        ' top hierarchy on the measures axis and measurePosition are passed as the last two
        ' arguments.
        newMeasureClone = NewEditRelativeMeasure.MeasureTemplate((300 + BrrssOperationType).ToString, "", "", "", "", "",
                                                                       topHierarchyOnAxisWithMesures, measurePosition)

        ' The identity, first operand, format string and solve order are copied again onto the
        ' template result. This way the list entry carries the dialog's name and settings,
        ' whatever MeasureTemplate returns for them.
        newMeasureClone.IsSimpleCalculation = "YES"
        newMeasureClone.Name = NewEditRelativeMeasure.Name
        newMeasureClone.Caption = NewEditRelativeMeasure.Caption
        newMeasureClone.MemberCaption = NewEditRelativeMeasure.MemberCaption
        newMeasureClone.UniqueName = NewEditRelativeMeasure.UniqueName


        newMeasureClone.SimpleCalculationMeasure1 = absoluteMeasure1.UniqueName
        newMeasureClone.SimpleCalculationMeasure1withexpression = absoluteMeasure1.WithMemberExpression
        newMeasureClone.SimpleCalculationMeasure1withexpressionAll = absoluteMeasure1.ExtractRelatedWithExpression
        newMeasureClone.FormatString = formatstring
        newMeasureClone.SolveOrder = solverorderbyuser

        If newMeasureClone Is Nothing Then Exit Sub
        ' MeasureTemplateType gets the same code used to build the template, and the next edit
        ' reads it back as the relative mode.
        newMeasureClone.MeasureTemplateType = (300 + BrrssOperationType).ToString

        newMeasureClone.IsSimpleCalculation = "YES"

        ' The item replacement, notification and reselection follow the same order as in the
        ' member edit.
        ListViewControl.BeginUpdate()

        item = ListViewControl.SelectedItems(0)
        item.Tag = newMeasureClone
        item.Text = newMeasureClone.Caption

        ListViewControl.EndUpdate()
        ListViewControl.Refresh()

        Dim objparam As Object = newMeasureClone
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, objparam)

        ListViewSelectItem()

    End Sub

#End Region

#End Region

End Class

End Namespace
