' Lets the user edit the calculated member held by the selected list item through
' DialogMeasureCalculateSimple. The handler rebuilds the member's base and added operands from the
' unique names stored on the CPMember. It seeds the dialog with the stored formula, solve order
' and format string, and after a confirmed dialog writes the results back onto the same CPMember
' held in the item's Tag. When a format string is given and the parent form does not yet use cell
' properties, it offers to switch them on. The list view is then refreshed and PropertyChanged is
' raised with ItemModified.
Imports GarroTix.Data.Excel
Imports GarroTix.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports GarroTix.InteropAdomdConstants
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region " Public Event "

#End Region

    ''' <summary>
    ''' Menu handler for editing one member: the first selected list item must carry a CPMember in
    ''' its Tag.
    ''' </summary>
    Private Sub OnMenuEditMember_New(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Nothing is done when no item is recorded as selected.
        If mvarSelectedItem Is Nothing Then Exit Sub

        ' When LvCheckHierarchies rejects the current selection, a two-part restriction message is
        ' shown and the edit stops before any state is changed.
        If LvCheckHierarchies(ListViewControl.SelectedItems) = False Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_0 &
                "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0052_HIERARCHY_RESTRICTION_1 & ".",
                "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' These class-level MDX strings are cleared at the start of every edit that passes the
        ' checks, even if the dialog is later cancelled.
        MyMDXx = ""
        WithMDXx = ""
        OperatorMDX = ""

        Dim LvTarget As New ListView
        Dim LvTargetItem As New ListViewItem
        Dim LvTargetItemIN As New ListViewItem

        Dim MsrCpOrder As Integer = 0
        Dim tmpMemberBase As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        Dim tmpMemberAdded As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        Dim cpMemberClicked As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        Dim tmpHierarchy_UN As String = ""
        Dim tmpMeasure_Level_Name As String = ""
        Dim tmpMeasure_Level_UN As String = ""
        Dim tmpAll_Suffix As String = ""
        Dim ALL_SUFFIX As String = ""

        Dim cpmSource As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
        Dim tmpMemberBASEc As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim tmpMemberADDEDc As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim tmpMemberBase_U As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
        Dim tmpMemberADDED_U As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember

        Dim tmpMemberBase_Caption As String
        Dim tmpMemberAdded_Caption As String
        Dim measureFormula1 As String
        Dim measureFormatString As String
        Dim mySolveOrder As String

        If IsAllMember = True Then
            ALL_SUFFIX = ".AllMembers"
        Else
            ALL_SUFFIX = ".Members"
        End If

        ' GetType Is compares the exact runtime type, so a Tag of any other type, including a
        ' subclass, ends the handler silently.
        If CType(SelectedItems(0).Tag, Object).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then

            cpmSource = SelectedItems(0).Tag
        Else
            Exit Sub
        End If

        ' Each operand is looked up in the cube by the unique name stored on the source member,
        ' and a name that is not found leaves Nothing, which triggers the fallbacks below.
        tmpMemberBASEc = Me.Cube.MemberFromUniqueName(cpmSource.MathBaseMemberUniqueName)
        tmpMemberADDEDc = Me.Cube.MemberFromUniqueName(cpmSource.MathAddedMemberUniqueName)

        ' The fallback order is the cube member, then the source's parent, then a placeholder
        ' member on the source's DescendantLevel captioned T1, so every branch assigns a base
        ' operand for the dialog.
        If Not tmpMemberBASEc Is Nothing Then
            tmpMemberBase_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(tmpMemberBASEc, cpmSource, True, True)
        ElseIf Not cpmSource.Parent Is Nothing Then
            tmpMemberBase_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(cpmSource.Parent, cpmSource, True, True)
        Else
            Dim tmpBaseLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            tmpBaseLevel = cpmSource.DescendantLevel
            Dim tmpAllMember As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(tmpBaseLevel)
            tmpAllMember.Caption = "T1"
            tmpMemberBase_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(tmpAllMember, cpmSource, True, True)
        End If
        ' Whatever member was chosen above, the tuple caption and unique name given to the dialog
        ' come from the stored base values, and all four scope options are set.
        tmpMemberBase_U.TupleCaption = cpmSource.MathBaseMemberCaption
        tmpMemberBase_U.TupleMembersUN = cpmSource.MathBaseMemberUniqueName
        tmpMemberBase_U.CPMemberOption = (GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Cube Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Hierarchy Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Level Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Member)

        ' Same fallback chain as for the base operand, with the placeholder caption T2.
        If Not tmpMemberADDEDc Is Nothing Then
            tmpMemberADDED_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(tmpMemberADDEDc, cpmSource, True, True)
        ElseIf Not cpmSource.Parent Is Nothing Then
            tmpMemberADDED_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(cpmSource.Parent, cpmSource, True, True)
        Else
            Dim tmpBaseLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            tmpBaseLevel = cpmSource.DescendantLevel
            Dim tmpAllMember As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(tmpBaseLevel)
            tmpAllMember.Caption = "T2"
            tmpMemberADDED_U = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(tmpAllMember, cpmSource, True, True)
        End If
        tmpMemberADDED_U.TupleCaption = cpmSource.MathAddedMemberCaption
        tmpMemberADDED_U.TupleMembersUN = cpmSource.MathAddedMemberUniqueName
        tmpMemberADDED_U.CPMemberOption = (GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Cube Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Hierarchy Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Level Or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Member)

        tmpMemberBase_Caption = cpmSource.MathBaseMemberCaption
        tmpMemberAdded_Caption = cpmSource.MathAddedMemberCaption
        measureFormula1 = ""
        ' The format string and solve order come straight from the source and are applied to the
        ' dialog again after initialisation.
        measureFormatString = cpmSource.MathFormatStringByUser
        mySolveOrder = cpmSource.MathSolveOrder

        ' Free formulas are stored as the marker 6||| followed by the text. For example,
        ' 6|||[Measures].[A]*2 splits into an empty first piece and [Measures].[A]*2, which
        ' becomes the formula. Split cuts at every occurrence, so only the text up to a second
        ' marker would be kept.
        If cpmSource.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Calculated AndAlso
            cpmSource.MathOperationType.StartsWith("6|||") Then
            Dim arrT() As String
            arrT = Split(cpmSource.MathOperationType, "6|||")
            If arrT.Length > 1 Then measureFormula1 = arrT(1)

        End If

        Dim sTarget As New ListView

        Dim MathFORMAT_STRING_BY_USER1 As String = ""
        Dim MathSOLVE_ORDER1 As String = ""
        Dim MathCAPTION_BY_USER1 As String = ""
        Dim measureCPorder1 As String = ""
        Dim FKmeasureCPorder1 As String = ""
        Dim measureFormula As String = ""

        Dim mCalcolation As DialogMeasureCalculateSimple.OperatorEnum

        ' With MathCalculation set, the dialog opens in math calculation mode. Otherwise the
        ' stored operation type string is converted with CInt to the operator enum, so it must
        ' hold a plain integer in that case.
        If Me.MathCalculation = True Then
            mCalcolation = DialogMeasureCalculateSimple.OperatorEnum.MathCalculation
        Else
            mCalcolation = CType(CInt(cpmSource.MathOperationType), DialogMeasureCalculateSimple.OperatorEnum)
        End If

        Dim tmpQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        Dim mCalcolText As String = ""
        Dim measureName As String = ""
        Dim measureCaption As String = ""

        Dim reportDialogMeasureCalculateSimple As DialogMeasureCalculateSimple

        Try
            ' Despite its name, this flag means the dialog was not confirmed. It starts True, is
            ' cleared only when DialogOk is True, and a True value ends the handler once the
            ' dialog is disposed.
            Dim isDialogOk As Boolean = True

            ' tmpQueryMeasure is still Nothing here, so InitialiseControlState receives no
            ' existing query measure.
            reportDialogMeasureCalculateSimple = New DialogMeasureCalculateSimple(ListViewControl, tmpMemberBase_U, tmpMemberADDED_U, measureFormula1, mySolveOrder,
                                                                           measureFormatString,
                                                                           DataType.ToString, mCalcolation)

            reportDialogMeasureCalculateSimple.ImageList16 = ImageList16
            reportDialogMeasureCalculateSimple.ImageList16Olap = ImageList16Olap
            reportDialogMeasureCalculateSimple.InitialiseControlState(tmpQueryMeasure)
            ' Formula, solve order and format string are assigned again after
            ' InitialiseControlState, so the values read from the source are the dialog's state
            ' when it opens.
            reportDialogMeasureCalculateSimple.formula = measureFormula1
            reportDialogMeasureCalculateSimple.mySolverOrder = mySolveOrder
            reportDialogMeasureCalculateSimple.myFormatString = measureFormatString

            reportDialogMeasureCalculateSimple.ShowDialog()

            If reportDialogMeasureCalculateSimple.DialogOk = True Then

                ' Results are copied out here because the dialog is closed and disposed below.
                measureFormula = reportDialogMeasureCalculateSimple.formula
                measureName = reportDialogMeasureCalculateSimple.MeasureName
                MsrCpOrder = reportDialogMeasureCalculateSimple.Operation
                MathFORMAT_STRING_BY_USER1 = reportDialogMeasureCalculateSimple.myFormatString
                MathSOLVE_ORDER1 = reportDialogMeasureCalculateSimple.mySolverOrder

                isDialogOk = False

            End If

            ' The dialog is released whether or not it was confirmed, and nothing after this reads
            ' from it.
            reportDialogMeasureCalculateSimple.Close()
            reportDialogMeasureCalculateSimple.Dispose()
            reportDialogMeasureCalculateSimple = Nothing

            If isDialogOk = True Then Exit Sub

            ' An empty format string skips the cell-properties prompt entirely.
            If MathFORMAT_STRING_BY_USER1 <> "" Then

                ' The user is asked to switch cell properties on only when a parent form exists
                ' and they are off. Answering No still saves the edit.
                If CPParentForm IsNot Nothing AndAlso Not CPParentForm.IsUseCell_Properties Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER & "." & vbCrLf &
                    My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_1 & vbCrLf &
                    My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_2 & "." & vbCrLf & vbCrLf &
                    My.Resources.CubePlayerLocalization.Z0066_FORMAT_STRING_IN_DESIGNER_3 & "?",
                    "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        Dim frm As Form = Me.FindForm
                        ' The form is reached by walking seven Parent levels. A Nothing within
                        ' that chain raises an exception that the outer Catch reports, and a
                        ' Nothing result ends the handler before the member is updated.
                        Dim tmpFrm As Form = CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Form)

                        If tmpFrm Is Nothing Then
                            Exit Sub
                        End If

                        ' Turning on cell properties also selects the FORMAT_STRING, VALUE,
                        ' FORMATTED_VALUE and CELL_ORDINAL cell values on the parent form.
                        CPParentForm.IsUseCell_Properties = True
                        CPParentForm.cell_FORMAT_STRING = True
                        CPParentForm.cell_VALUE = True
                        CPParentForm.cell_FORMATTED_VALUE = True
                        CPParentForm.cell_CELL_ORDINAL = True

                    End If

                End If

            End If

            ' The dialog's results are written onto the same CPMember object that the list item
            ' holds.
            cpmSource.MathCaptionByUser = measureName
            cpmSource.MathFormatStringByUser = MathFORMAT_STRING_BY_USER1
            cpmSource.MathSolveOrder = MathSOLVE_ORDER1

            ' Only members already stored in the 6||| formula form receive the new formula, and
            ' other calculated members keep their operation type.
            If cpmSource.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Calculated AndAlso
                cpmSource.MathOperationType.StartsWith("6|||") Then
                Dim arrT() As String
                arrT = Split(cpmSource.MathOperationType, "6|||")
                If arrT.Length > 1 Then measureFormula1 = arrT(1)
                cpmSource.MathOperationType = "6|||" & measureFormula
            End If

            ' Tag is reassigned and the item text is refreshed from Caption, so the list shows the
            ' edited member.
            SelectedItems(0).Tag = cpmSource

            SelectedItems(0).Text = cpmSource.Caption

            If CType(SelectedItems(0).Tag, Object).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Then

                ' Errors from resetting the tooltip are swallowed, so they cannot stop the refresh
                ' and the ItemModified event.
                Try
                    CType(SelectedItems(0).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).ResetToolTip()
                Catch ex As Exception

                End Try

            End If

            ' Repaints the list so the new text and tooltip are shown.
            ListViewControl.Refresh()

            ' This is raised only after the member was updated. Any earlier exception is reported
            ' by the outer Catch, so no ItemModified is raised.
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemModified, Nothing)

        Catch ex As Exception
            ' Any exception raised inside the Try, including one thrown while the dialog runs, is
            ' shown to the user instead of propagating.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

End Class
End Namespace
