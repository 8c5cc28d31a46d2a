' Builds calculated tuple measures for the query designer by pairing an existing measure with a
' member of another hierarchy, and lets the user rename or re-format an existing tuple measure.
' Both methods show a FrmTupleMeasureDetails dialog seeded from the source measure. When DialogOk
' is set, they read the name, solve order and format string back and fill a new cube-scope Measure
' named under measuresHUn. A tuple measure keeps its parts as joined strings, using "|||||" for
' MDX and hierarchy names and "|||" for WITH MEMBER expressions, so a tuple can be extended again
' later. Each method returns Nothing on cancel or after showing an exception message.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Forms.MSOlap80.InteropAdomd.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.MSOlap80.SqlParser

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits Global.GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Methods "

    ''' <summary>
    ''' destinationH is assigned to a Measure variable before the Try, so it must be a Measure at
    ''' run time or the conversion throws out of this function uncaught. Exit Function paths return
    ''' Nothing, because mainNewMeasure is never assigned to the function's return value there.
    ''' </summary>
    Private Function GetMeasureTuple(ByVal destinationH As IHierarchy, ByVal inputH As IHierarchy) As Measure

        Dim mainNewMeasure As Measure
        Dim mm As Measure = destinationH
        Dim frmxx As FrmTupleMeasureDetails
        Dim newIndexX As Integer
        Dim newMeasureName As String = ""
        Dim formatString As String = ""
        Dim newIndex As Integer
        Dim checked As Boolean = False
        Dim possibleTuple As Boolean

        Try
            frmxx = New FrmTupleMeasureDetails()
            frmxx.ImageList16 = Me.ImageList16
            frmxx.ImageList16Olap = Me.ImageList16Olap

            ' The dialog gets every hierarchy the result will span, joined by "|||||". For an
            ' existing tuple, TupleHierarchies already holds its list, so the input hierarchy is
            ' appended to that list rather than to a single hierarchy name.
            If mm.IsItTuple Then
                frmxx.InputHierarchyUN = mm.TupleHierarchies & "|||||" & inputH.Heirarchy.UniqueName
            Else

                frmxx.InputHierarchyUN = mm.HierarchyUniqueName & "|||||" & inputH.Heirarchy.UniqueName

            End If
            frmxx.SetButtonIcons()
            ' An empty solve order falls back to 0.
            If Not String.IsNullOrEmpty(mm.SolveOrder) Then
                frmxx.SolveOrder = mm.SolveOrder.ToString
            Else
                frmxx.SolveOrder = 0
            End If

            If Not mm.FormatString Is Nothing Then
                frmxx.FormatString = mm.FormatString
            Else
                frmxx.FormatString = ""
            End If

            ' The suggested name is "measure,input", for example "Sales,Bikes". The input's Name
            ' is used when its Caption is empty, and there is no suggestion when the measure has
            ' no member caption.
            If Not mm.MemberCaption Is Nothing Then


                If inputH.Caption <> "" Then
                    frmxx.MeasureName = mm.Caption & "," & inputH.Caption
                Else
                    frmxx.MeasureName = mm.Caption & "," & inputH.Name
                End If

            Else
                frmxx.MeasureName = ""
            End If

            ' The dialog is modal and owned by CPParentForm when that is set, otherwise by this
            ' control; the owner is brought back to the front afterwards.
            If Not CPParentForm Is Nothing Then
                frmxx.ShowDialog(CPParentForm)
                frmxx.SendToBack()
                CPParentForm.BringToFront()
            Else
                frmxx.ShowDialog(Me)
                frmxx.SendToBack()
                Me.BringToFront()

            End If
            ' Results are read only on OK and before the form is disposed; Index becomes the solve
            ' order.
            If frmxx.DialogOk Then
                checked = True
                newIndex = frmxx.Index
                newMeasureName = frmxx.txtMeasureName.Text
                newIndexX = frmxx.Index
                formatString = frmxx.cboFormatString.Text
            End If
            frmxx.Close()
            frmxx.Dispose()
            frmxx = Nothing

            ' A cancelled dialog returns Nothing.
            If Not checked Then Exit Function
            mainNewMeasure = New Measure(mm.MeasureGroup, MeasureScopeEnum.msCube)
            If mm.IsItTuple Then
                ' An MDX tuple cannot name two members of one hierarchy. If the input hierarchy is
                ' already in the tuple, a message lists the tuple's hierarchies from
                ' HierarchiesList and nothing is returned.
                possibleTuple = DoesMeasureTupleContainsHierarchy(mm, inputH)
                If possibleTuple Then


                    Dim kName As String

                    kName = HierarchiesList(mm)

                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS & ":" & vbCrLf & vbCrLf & _
                                        "          " & inputH.Heirarchy.UniqueName & vbCrLf & vbCrLf & _
                                           My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_1 & ". " & My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_2 & "." & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0041_TUPLE_H_EXISTS_3 & ":" & vbCrLf & vbCrLf & _
                                        kName, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Function
                End If

                mainNewMeasure.OlapType = OlapType.Measure    'set the olap type
                mainNewMeasure.Name = newMeasureName       'set the measure name
                ' For example, measuresHUn "[Measures]" and name "Sales,Bikes" give
                ' "[Measures].[Sales,Bikes]".
                mainNewMeasure.UniqueName = measuresHUn & ".[" & newMeasureName & "]"   'set the measure unique name
                mainNewMeasure.MemberCaption = newMeasureName
                mainNewMeasure.Caption = newMeasureName  'set the caption

                mainNewMeasure.MemberChildrenCardinality = 0
                mainNewMeasure.MemberDefault = False

                ' A RangeMember contributes its AggregateUniqueName in place of its own unique
                ' name.
                If TypeOf inputH Is RangeMember Then
                    ' The outer parentheses of the existing tuple are stripped and the new member
                    ' appended. For "(a,b)", Substring(1, 3) yields "a,b", and the result is
                    ' "(a,b,c)".
                    mainNewMeasure.MemberExpression = "(" & mm.MemberExpression.Substring(1, mm.MemberExpression.Length - 2) & "," & CType(inputH, RangeMember).AggregateUniqueName & ")"
                Else
                    mainNewMeasure.MemberExpression = "(" & mm.MemberExpression.Substring(1, mm.MemberExpression.Length - 2) & "," & inputH.UniqueName & ")"
                End If

                ' A template measure is replaced by the MeasureTemplate result before its tuple
                ' lists are read below. MemberExpression above was taken from the original.
                If mm.IsTemplate Then
                    mm = mm.MeasureTemplate(mm.MeasureTemplateType, "", "", "", mm.FormatString, mm.SolveOrder, "", "")
                End If

                mainNewMeasure.MemberKey = String.Empty
                mainNewMeasure.MemberIsPlaceholder = False
                mainNewMeasure.MemberIsData = False
                mainNewMeasure.IsItTuple = True
                ' One more part is appended to each list, so all three lists stay the same length.
                mainNewMeasure.TupleMDX = mm.TupleMDX & "|||||" & inputH.UniqueName
                mainNewMeasure.TupleHierarchies = mm.TupleHierarchies & "|||||" & inputH.Heirarchy.UniqueName

                mainNewMeasure.FormatString = formatString
                mainNewMeasure.SolveOrder = newIndexX
                mainNewMeasure.TupleWithMemberExpressionMDX = mm.TupleWithMemberExpressionMDX & "|||" & inputH.WithMemberExpression
            Else
                ' A plain measure starts a two-part tuple from its own unique name and the input
                ' member.
                mainNewMeasure.OlapType = OlapType.Measure    'set the olap type
                mainNewMeasure.Name = newMeasureName       'set the measure name
                mainNewMeasure.UniqueName = measuresHUn & ".[" & newMeasureName & "]"   'set the measure unique name
                mainNewMeasure.MemberCaption = newMeasureName
                mainNewMeasure.Caption = newMeasureName  'set the caption

                mainNewMeasure.MemberChildrenCardinality = 0
                mainNewMeasure.MemberDefault = False
                If TypeOf inputH Is RangeMember Then
                    ' For example, "([Measures].[Sales],[Product].[Bikes])".
                    mainNewMeasure.MemberExpression = "(" & mm.UniqueName & "," & CType(inputH, RangeMember).AggregateUniqueName & ")"
                Else
                    mainNewMeasure.MemberExpression = "(" & mm.UniqueName & "," & inputH.UniqueName & ")"
                End If

                mainNewMeasure.MemberKey = String.Empty
                mainNewMeasure.MemberIsPlaceholder = False
                mainNewMeasure.MemberIsData = False
                mainNewMeasure.SolveOrder = newIndexX
                mainNewMeasure.FormatString = formatString
                mainNewMeasure.IsItTuple = True
                ' The lists start with two parts, and TupleWithMemberExpressionMDX uses the
                ' shorter "|||" separator.
                mainNewMeasure.TupleMDX = mm.UniqueName & "|||||" & inputH.UniqueName
                mainNewMeasure.TupleHierarchies = mm.Heirarchy.UniqueName & "|||||" & inputH.Heirarchy.UniqueName
                mainNewMeasure.TupleWithMemberExpressionMDX = mm.WithMemberExpression & "|||" & inputH.WithMemberExpression

            End If


        Catch ex As Exception
            ' Any failure discards the partly built measure and reports the message instead of
            ' throwing.
            mainNewMeasure = Nothing
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return mainNewMeasure

    End Function

    ''' <summary>
    ''' Reopens the tuple dialog for an existing tuple measure. On OK it returns a fresh Measure
    ''' that takes its name, unique name, caption, format string and solve order from the dialog.
    ''' Its expression and tuple lists are copied unchanged from mm, so the tuple's members cannot
    ''' be changed here.
    ''' </summary>
    Private Function EditMeasureTuple(ByVal mm As Measure) As Measure

        Dim mainNewMeasure As Measure
        Dim frmxx As FrmTupleMeasureDetails
        Dim newIndexX As Integer
        Dim newMeasureName As String = ""
        Dim formatString As String = ""
        Dim newIndex As Integer
        Dim checked As Boolean = False

        Try
            frmxx = New FrmTupleMeasureDetails()
            frmxx.ImageList16 = Me.ImageList16
            frmxx.ImageList16Olap = Me.ImageList16Olap
            frmxx.SetButtonIcons()
            If Not String.IsNullOrEmpty(mm.SolveOrder) Then
                frmxx.SolveOrder = mm.SolveOrder.ToString
            Else
                frmxx.SolveOrder = 0
            End If
            frmxx.FormatString = mm.FormatString
            ' The current caption is offered as the starting name.
            frmxx.MeasureName = mm.Caption
            If Not CPParentForm Is Nothing Then
                frmxx.ShowDialog(CPParentForm)
                frmxx.SendToBack()
                CPParentForm.BringToFront()
            Else
                frmxx.ShowDialog(Me)
                frmxx.SendToBack()
                Me.BringToFront()
            End If
            If frmxx.DialogOk Then
                checked = True
                newIndex = frmxx.Index
                newMeasureName = frmxx.txtMeasureName.Text
                newIndexX = frmxx.Index
                formatString = frmxx.cboFormatString.Text
            End If
            frmxx.Close()
            frmxx.Dispose()
            frmxx = Nothing

            ' Cancel returns Nothing, so the caller keeps the original measure.
            If Not checked Then Return Nothing

            mainNewMeasure = New Measure(mm.MeasureGroup, MeasureScopeEnum.msCube)
            mainNewMeasure.OlapType = OlapType.Measure    'set the olap type
            mainNewMeasure.Name = newMeasureName       'set the measure name
            mainNewMeasure.UniqueName = measuresHUn & ".[" & newMeasureName & "]"   'set the measure unique name
            mainNewMeasure.MemberCaption = newMeasureName
            mainNewMeasure.Caption = newMeasureName  'set the caption

            mainNewMeasure.MemberChildrenCardinality = 0
            mainNewMeasure.MemberDefault = False
            ' The expression and tuple lists are copied as they are, so a rename leaves the MDX
            ' untouched.
            mainNewMeasure.MemberExpression = mm.MemberExpression
            mainNewMeasure.MemberKey = String.Empty
            mainNewMeasure.MemberIsPlaceholder = False
            mainNewMeasure.MemberIsData = False
            mainNewMeasure.SolveOrder = newIndexX
            mainNewMeasure.FormatString = formatString
            mainNewMeasure.IsItTuple = True
            mainNewMeasure.TupleMDX = mm.TupleMDX
            mainNewMeasure.TupleHierarchies = mm.TupleHierarchies
            mainNewMeasure.TupleWithMemberExpressionMDX = mm.TupleWithMemberExpressionMDX

        Catch ex As Exception
            ' Errors are shown to the user, and Nothing is returned in place of a half-built
            ' measure.
            mainNewMeasure = Nothing
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return mainNewMeasure

    End Function

#End Region

End Class
End Namespace
