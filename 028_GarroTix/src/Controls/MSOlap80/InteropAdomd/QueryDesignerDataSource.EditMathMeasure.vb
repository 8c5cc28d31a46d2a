' Lets the user re-edit a simple calculated measure held in the designer's list. The selected
' item's Measure tag supplies its stored operands, format and solve order, and a modal
' DialogMeasureCalculateSimple edits them. A new Measure built from the dialog's results then
' replaces the selected item's tag and text, and PropertyChanged is raised. Operands the cube no
' longer resolves are rebuilt from the values stored on the edited measure. Separately,
' LvCheckHierarchies tests whether a list selection stays within one hierarchy and leaves the
' warning in Err_Messg_Hierarchies to its caller.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.DimensionSource
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd


    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

        ''' <summary>
        ''' Returns True when the selection maps to at most one hierarchy name in ns. An empty
        ''' selection also returns True. Any exception, such as a null Tag, returns False.
        ''' </summary>
        Private Function LvCheckHierarchies(ByVal lvs As ListView.SelectedListViewItemCollection) As Boolean

            Try

                Dim ns As New GarroTix.Strings.CPStrings
                Dim lv As ListViewItem
                ' The count comes from ListViewControl, not from lvs: when the control has nothing
                ' selected, lvs is not walked and the result is True.
                If ListViewControl.SelectedItems.Count > 0 Then
                    For Each lv In lvs
                        ' Select Case compares exact runtime types, so a Tag of any unlisted type,
                        ' including a type derived from a listed one, adds no name and does not
                        ' affect the result.
                        Select Case lv.Tag.GetType()
                            Case GetType(Member)
                                ns.Add(DirectCast(lv.Tag, Member).HierarchyUniqueName)
                            Case GetType(CPMember)
                                Dim lvtCP As CPMember = lv.Tag
                                ' An excluded CPMember rejects the whole selection at once,
                                ' whatever else is selected.
                                If lvtCP.CPMemberOption = CPMember.CPOption.ExcludeThisMember Then
                                    Return (False)
                                Else
                                    ns.Add(lvtCP.Heirarchy.UniqueName)
                                End If
                            Case GetType(Level)
                                ns.Add(DirectCast(lv.Tag, Level).HierarchyUniqueName)
                            Case GetType(CPLevel)
                                ns.Add(DirectCast(lv.Tag, CPLevel).Heirarchy.UniqueName)
                            Case GetType(Heirarchy)
                                ns.Add(DirectCast(lv.Tag, Heirarchy).UniqueName)

                            Case GetType(TimeMember)
                                ns.Add(DirectCast(lv.Tag, TimeMember).Heirarchy.UniqueName)

                            Case GetType(RangeMember)
                                ns.Add(DirectCast(lv.Tag, RangeMember).Heirarchy.UniqueName)

                            Case GetType(LocalCalculatedMember)
                                ns.Add(DirectCast(lv.Tag, LocalCalculatedMember).Heirarchy.UniqueName)
                            Case GetType(LocalCalculatedSet)
                                ns.Add(DirectCast(lv.Tag, LocalCalculatedSet).Heirarchy.UniqueName)
                            Case GetType(NamedSet)
                                If DirectCast(lv.Tag, NamedSet).Heirarchies.Count > 1 Then
                                    ' A named set with more than one hierarchy warns the user and
                                    ' rejects the selection before any hierarchy is compared.
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0047_ELEMENT_OPERATIONS & "." & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0047_ELEMENT_OPERATIONS_1 & ": " & DirectCast(lv.Tag, NamedSet).Name, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Return (False)
                                Else
                                    ' Any failure reading the first hierarchy is swallowed here,
                                    ' so that item adds no name and the loop goes on.
                                    Try
                                        ns.Add(DirectCast(DirectCast(lv.Tag, NamedSet).Heirarchies(0), Heirarchy).UniqueName)
                                    Catch ex As Exception
                                    End Try
                                End If

                        End Select
                    Next
                End If
                ' Two or more different names mean the selection spans hierarchies (two members
                ' of one hierarchy add its name twice); the caller decides whether to show
                ' Err_Messg_Hierarchies.
                If ns.Cast(Of String)().Distinct().Count() > 1 Then
                    Return (False)
                Else
                    Return (True)
                End If
            Catch ex As Exception
                Return (False)
            End Try

        End Function
        ''' <summary>
        ''' Shows both localized parts of the different-hierarchy warning; it changes no state.
        ''' </summary>
        Private Sub Err_Messg_Hierarchies()
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0036_ERR_DIFF_HIERARCHY & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0036_ERR_DIFF_HIERARCHY_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Sub

        ''' <summary>
        ''' Handles the edit command only when sender is exactly a ListView, since a derived control
        ''' type fails the GetType test. The measure edited is taken from this control's
        ''' SelectedItems, not from sender.
        ''' </summary>
        Private Sub OnMenuEditMathMeasure(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim formatString As String = ""
            Dim solverorder As String = ""
            Dim txtUniqueName As String = ""
            Dim txtName As String = ""
            Dim txtMdxCommand As String = ""
            Dim typeotemplate As String = ""
            Dim formulaD As String = ""
            Dim op As Integer
            Dim m1Object As Object = Nothing
            Dim m2Object As Object = Nothing

            If sender Is Nothing Then
                Exit Sub
            ElseIf sender.GetType IsNot GetType(System.Windows.Forms.ListView) Then
                Exit Sub
            End If
            Dim lvControl As ListView = sender
            If lvControl Is Nothing Then
                Exit Sub
            End If
            Dim dh As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.CalculatedMeasure
            Dim qMeasure As QueryMeasure = Nothing
            Try

                Dim measureA As Measure
                Dim measureB As Measure = Nothing
                Dim v1 As Double = Nothing
                Dim v2 As Double = Nothing
                Dim currentMeasure As Measure
                ' With nothing selected, or a Tag of Nothing, this line throws. The Catch below
                ' then leaves txtUniqueName empty, so the method ends quietly at the empty-name
                ' check.
                If SelectedItems(0).Tag.GetType Is GetType(Measure) Then
                    currentMeasure = SelectedItems(0).Tag
                Else
                    Exit Sub
                End If
                typeotemplate = currentMeasure.MeasureTemplateType

                ' If the cube no longer knows the stored operand, a detached Measure is built that
                ' carries the stored unique name, format, solve order and WITH expression. This
                ' means the dialog always gets a first operand.
                measureA = Cube.MeasureFromUniqueName(currentMeasure.SimpleCalculationMeasure1)
                If measureA Is Nothing Then
                    measureA = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup(Cube.MeasureLevel, 0), 2)
                    measureA.UniqueName = currentMeasure.SimpleCalculationMeasure1
                    measureA.FormatString = currentMeasure.SimpleCalculationMeasure1format
                    measureA.SolveOrder = currentMeasure.SimpleCalculationMeasure1solveorder
                    measureA.TupleWithMemberExpressionMDX = currentMeasure.SimpleCalculationMeasure1withexpression
                End If
                ' The second operand is optional: an empty stored name leaves measureB as Nothing,
                ' which the dialog receives for one-operand calculations.
                If currentMeasure.SimpleCalculationMeasure2 <> "" Then
                    measureB = Cube.MeasureFromUniqueName(currentMeasure.SimpleCalculationMeasure2)
                    If measureB Is Nothing Then
                        measureB = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup(Cube.MeasureLevel, 0), 2)
                        measureB.UniqueName = currentMeasure.SimpleCalculationMeasure2
                        measureB.FormatString = currentMeasure.SimpleCalculationMeasure2format
                        measureB.SolveOrder = currentMeasure.SimpleCalculationMeasure2solveorder
                        measureB.TupleWithMemberExpressionMDX = currentMeasure.SimpleCalculationMeasure2withexpression
                    End If
                End If


                ' The previous template and operand names go to the dialog together with the
                ' current format and solve order, so it can show the measure as it was defined.
                Dim oldsmeasure1 As String = currentMeasure.SimpleCalculationMeasure1
                Dim oldsmeasure2 As String = currentMeasure.SimpleCalculationMeasure2
                Dim oldtemplate As String = currentMeasure.TemplateWithMeasureBase


                Dim oldformat As String = currentMeasure.FormatString
                Dim oldsolveorder As String = currentMeasure.SolveOrder

                Dim dlg As New DialogMeasureCalculateSimple(ListViewControl, measureA, measureB, dh, typeotemplate, currentMeasure.FormatString, currentMeasure.SolveOrder, currentMeasure.SimpleCalculationValue1Low, currentMeasure.SimpleCalculationValue2High, oldtemplate, oldsmeasure1, oldsmeasure2, Me.Cube)


                dlg.ImageList16 = ImageList16
                dlg.ImageList16Olap = ImageList16Olap

                ' The designer state, cube and button icons are set before ShowDialog because the
                ' dialog is modal and reads them while open.
                dlg.InitialiseControlStateDesigner(Nothing)
                dlg.Cube = Cube
                dlg.SetButtonIcons()
                dlg.ShowDialog()

                ' Results are copied only on OK. On cancel every output keeps its empty default,
                ' and the empty unique name stops the method below.
                If dlg.DialogOk Then

                    txtName = dlg.MeasureName
                    txtUniqueName = dlg.UniqueName
                    txtMdxCommand = dlg.MdxCommand
                    ' The WITH expression is appended only when there is an MDX command, so an
                    ' empty command stays empty.
                    If txtMdxCommand <> "" Then
                        txtMdxCommand = txtMdxCommand & dlg.WithMemberExpression
                    End If
                    m1Object = dlg.M1
                    m2Object = dlg.M2
                    formatString = dlg.myFormatString
                    solverorder = dlg.mySolverOrder
                    op = dlg.Operation
                    v1 = dlg.v1
                    v2 = dlg.v2
                    formulaD = dlg.formula

                End If
                dlg.Close()
                dlg.Dispose()
                dlg = Nothing
            Catch ex As Exception

            End Try
            ' An empty name means the dialog was cancelled or failed. The other guards require
            ' measure data and a selected item whose exact type is Measure.
            If txtUniqueName = "" Then
                Exit Sub
            End If
            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If
            If mvarSelectedItem Is Nothing Then
                Exit Sub
            End If
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then
                Exit Sub
            End If

            Dim newMeasure2 As Measure

            ' Both branches build the same calculated measure in the selected item's measure
            ' group. Its unique name is measuresHUn followed by the bracketed caption; for
            ' example, the name Margin gives measuresHUn & ".[Margin]".
            If op < 6 Then
                Dim tmpImp As Measure = mvarSelectedItem
                newMeasure2 = New Measure(tmpImp.MeasureGroup, MeasureScopeEnum.Calculation)
                newMeasure2.UniqueName = measuresHUn & ".[" & txtName & "]"
                newMeasure2.Caption = txtName
                newMeasure2.MemberCaption = txtName
                newMeasure2.Name = txtName
            Else
                Dim tmpImp As Measure = mvarSelectedItem
                newMeasure2 = New Measure(tmpImp.MeasureGroup, MeasureScopeEnum.Calculation)
                newMeasure2.UniqueName = measuresHUn & ".[" & txtName & "]"
                newMeasure2.Caption = txtName
                newMeasure2.MemberCaption = txtName
                newMeasure2.Name = txtName
            End If
            If newMeasure2 Is Nothing Then
                Exit Sub
            End If

            ' The dialog returns its operands as plain objects; returnMeasure turns them into
            ' Measures so their names and expressions can be copied.
            Dim m1 As Measure = returnMeasure(m1Object)
            Dim m2 As Measure = returnMeasure(m2Object)


            ' A CalculatedMeasure operator maps to op 99. That value selects the formula template
            ' below and falls under the one-operand rule.
            If dh = DialogMeasureCalculateSimple.OperatorEnum.CalculatedMeasure Then
                op = 99
            End If


            ' Operations 0 to 5 combine two measures and need both operands. Higher operations,
            ' including 99, need only m1 and take m2 when present.
            If op < 6 AndAlso (m1 Is Nothing Or m2 Is Nothing) Then
                Exit Sub
            ElseIf op > 5 AndAlso m1 Is Nothing Then
                Exit Sub
            End If
            ' Each operand contributes its unique name, its own WITH expression, and the related
            ' WITH expressions gathered by ExtractRelatedWithExpression. The new measure can then
            ' rebuild its MDX without looking the operands up again.
            newMeasure2.SimpleCalculationMeasure1 = m1.UniqueName
            newMeasure2.SimpleCalculationMeasure1withexpression = m1.WithMemberExpression
            newMeasure2.SimpleCalculationMeasure1withexpressionAll = m1.ExtractRelatedWithExpression()
            If op < 6 Then
                newMeasure2.SimpleCalculationMeasure2 = m2.UniqueName
                newMeasure2.SimpleCalculationMeasure2withexpression = m2.WithMemberExpression
                newMeasure2.SimpleCalculationMeasure2withexpressionAll = m2.ExtractRelatedWithExpression()
            Else
                If m2 IsNot Nothing Then
                    newMeasure2.SimpleCalculationMeasure2 = m2.UniqueName
                    newMeasure2.SimpleCalculationMeasure2withexpression = m2.WithMemberExpression
                    newMeasure2.SimpleCalculationMeasure2withexpressionAll = m2.ExtractRelatedWithExpression()
                End If
            End If

            newMeasure2.FormatString = formatString
            newMeasure2.SolveOrder = solverorder
            Dim newMeasure As Measure
            ' The template key is 200 plus op, so op 3 gives "203" and op 99 gives "299". Only the
            ' formula case stores the formula and passes it as the template's last argument.
            If op = 99 Then
                newMeasure2.TemplateWithMeasureBase = formulaD
                newMeasure = newMeasure2.MeasureTemplate((200 + op).ToString(), "", "", "", "", "", "", formulaD)
            Else
                newMeasure = newMeasure2.MeasureTemplate((200 + op).ToString(), "", "", "", "", "", "", "")
            End If
            ' The result is flagged with the string "YES" rather than a Boolean.
            newMeasure.IsSimpleCalculation = "YES"


            ' The selected item is replaced in place rather than a new item being added.
            ' BeginUpdate and EndUpdate keep the list from redrawing between the tag and text
            ' changes.
            ListViewControl.BeginUpdate()
            Dim lvItem As ListViewItem = ListViewControl.SelectedItems.Item(0)
            lvItem.Tag = newMeasure
            lvItem.Text = newMeasure.Caption
            ListViewControl.EndUpdate()
            ListViewControl.Refresh()

            ' Listeners are told through ItemAdded and receive the new measure. The list selection
            ' is then refreshed through ListViewSelectItem.
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, newMeasure)
            ListViewSelectItem()

        End Sub


    End Class
End Namespace
