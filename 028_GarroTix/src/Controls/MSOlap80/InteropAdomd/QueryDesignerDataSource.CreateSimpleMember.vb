' Creates a simple calculated measure from a menu command. The handler opens a modal
' DialogMeasureCalculateSimple over the control's list view and, once the user confirms, reads
' back the name, operation, format string, solver order and two chosen items. It then copies those
' two items into a new list. The dialog is disposed before its values are used, and any exception
' is shown in a message box instead of propagating.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView

#Region "Measure Calculation"

        Private Sub OnMenuCreateSimpleMember(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim listview As New ListView
            Dim lvi As ListViewItem

            Dim formatString As String = ""
            Dim solverOrder As String = ""
            Dim captionDefault As String = ""
            Dim captionDim1 As String = ""
            Dim captionDim2 As String = ""
            Dim dimensionUniquename2 As String = ""
            Dim dimensionUniquename As String = ""
            Dim dimensionCaption2 As String = ""
            Dim dimensionCaption As String = ""
            Dim dimensionFullPath2 As String = ""
            Dim dimensionFullPath As String = ""
            Dim folder2 As String = ""
            Dim folder As String = ""

            If sender Is Nothing Then Return
            ' The type test is exact, so a sender derived from ToolStripMenuItem is ignored like
            ' any other.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Return

            Dim menu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If menu Is Nothing Then Return

            Dim operation As DialogMeasureCalculateSimple.OperatorEnum = DialogMeasureCalculateSimple.OperatorEnum.None
            Dim measureObject As QueryMeasure = Nothing
            Dim tag As String = ""
            Dim measureName As String = ""
            Dim folder2default As String = ""

            Dim m1 As Object
            Dim m2 As Object

            Try
                ' Operation None and a Nothing measure make the dialog open empty for a new
                ' calculation.
                Dim dlg As New DialogMeasureCalculateSimple(Me.ListViewControl, Me.DataType.ToString, operation)
                dlg.ImageList16 = Me.ImageList16
                dlg.ImageList16Olap = Me.ImageList16Olap
                dlg.InitialiseControlState(measureObject)
                dlg.SetButtonIcons()
                Dim result = dlg.ShowDialog()

                Dim iOperation As Integer = 0

                ' Values are copied only on OK; after a cancel the name stays empty and the checks
                ' below leave the handler.
                If dlg.DialogOk Then
                    measureName = dlg.MeasureName
                    captionDefault = measureName
                    folder2 = folder2default
                    iOperation = dlg.Operation
                    formatString = dlg.myFormatString
                    solverOrder = dlg.mySolverOrder
                    m1 = DirectCast(dlg.M1, ListViewItem)
                    m2 = DirectCast(dlg.M2, ListViewItem)
                End If

                ' Everything needed is already in locals, so the dialog is released before the
                ' results are built.
                dlg.Close()
                dlg.Dispose()
                dlg = Nothing

                ' captionDefault was taken from measureName, so both tests stop on a cancelled
                ' dialog or a blank name.
                If captionDefault = "" Then
                    Exit Sub
                End If

                If measureName = "" Then
                    Exit Sub
                End If

                '/* build results to send back to structure panel */
                Dim results As New ListView
                ' Fresh items receive only Text and Tag, since an item owned by one ListView
                ' cannot be added to another.
                Dim lvi1 As New ListViewItem
                Dim lvi2 As New ListViewItem

                lvi1.Text = DirectCast(m1, ListViewItem).Text
                lvi1.Tag = DirectCast(m1, ListViewItem).Tag
                lvi2.Text = DirectCast(m2, ListViewItem).Text
                lvi2.Tag = DirectCast(m2, ListViewItem).Tag

                results.Items.Add(lvi1)
                results.Items.Add(lvi2)

            Catch ex As Exception
                ' The user sees the message and the handler returns normally.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

        End Sub


#End Region


    End Class
End Namespace
