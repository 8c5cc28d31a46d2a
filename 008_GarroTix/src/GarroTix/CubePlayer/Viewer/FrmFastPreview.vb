Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' The zoomed view of a fast preview result of the MDX editor: a window of its own whose grid
''' reads the result's grid XML.
''' </summary>
Public Class FrmFastPreview
    Inherits System.Windows.Forms.Form

    Private ReadOnly GridResult As New C1.Win.C1FlexGrid.C1FlexGrid()

    Public Sub New()
        Me.Text = "CubePlayer"
        Me.Size = New Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        GridResult.Dock = DockStyle.Fill
        Me.Controls.Add(GridResult)
    End Sub

    ''' <summary>
    ''' Shows the result held in MyResult, read from its start; the stream stays with its owner.
    ''' </summary>
    Public Shared Sub Preview(ByVal MyResult As System.IO.MemoryStream)
        If MyResult Is Nothing Then Exit Sub
        Dim MyForm As New FrmFastPreview()
        MyResult.Position = 0
        With MyForm.GridResult
            .BeginUpdate()
            .ReadXml(MyResult)
            .Styles.Normal.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            .AutoSizeCols()
            .EndUpdate()
        End With
        MyForm.Show(FormMain.MainForm)
    End Sub

End Class
End Namespace
