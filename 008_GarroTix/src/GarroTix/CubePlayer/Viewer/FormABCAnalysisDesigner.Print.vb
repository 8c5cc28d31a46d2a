' The print setup's document of the ABC designer: its ABC, expected and found tables as grids,
' where the other print commands render a capture of the panel.
Imports GarroTix.BIAnalysis.ABC

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormABCAnalysisDesigner

    Private Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As Global.GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument)
        Try
            With MyPrintDocument
                .PageLayouts.Default.PageSettings.Landscape = True
                Me.SetDocumentInfo(.DocumentInfo)
                .StartDoc()
                If Me.Tag IsNot Nothing AndAlso Me.Tag.GetType.IsSubclassOf(GetType(ABCAnalysisBaseObject)) Then
                    .DocumentInfo.Title = CType(Me.Tag, ABCAnalysisBaseObject).Name
                End If
                .GenerateTitlePage(.DocumentInfo.Title)
                ' Each table that has been built is printed as its grid, in the order of the view.
                If Me.ABCAnalysisTableSource IsNot Nothing Then .InsertC1FlexGrid(Me.ABCAnalysisTableSource.GridQueryControl)
                If Me.ABCAnalysisTableExpectedSource IsNot Nothing Then .InsertC1FlexGrid(Me.ABCAnalysisTableExpectedSource.GridQueryControl)
                If Me.ABCAnalysisTableFoundSource IsNot Nothing Then .InsertC1FlexGrid(Me.ABCAnalysisTableFoundSource.GridQueryControl)
            End With
        Catch ex As Exception
            If Not (ex.InnerException Is Nothing) Then
                MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' The document is closed even when rendering fails.
            MyPrintDocument.EndDoc()
        End Try
    End Sub

End Class
End Namespace
