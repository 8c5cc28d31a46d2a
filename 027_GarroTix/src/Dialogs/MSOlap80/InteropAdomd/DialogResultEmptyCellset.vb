Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Shows a query result that the grid cannot show: an empty cell set, a single value, or the
    ''' message of a failed run. The caller fills txtResult (or CellValue) before ShowDialog.
    ''' </summary>
    Public Class DialogResultEmptyCellset
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        Public ImageList16 As System.Windows.Forms.ImageList
        Public ImageList16Olap As System.Windows.Forms.ImageList

        Public txtResult As New System.Windows.Forms.TextBox
        Private WithEvents cmdOk As New System.Windows.Forms.Button

        Public Sub New()
            MyBase.New()
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.ClientSize = New System.Drawing.Size(460, 260)
            Me.Text = "CubePlayer"
            txtResult.Multiline = True
            txtResult.ReadOnly = True
            txtResult.ScrollBars = ScrollBars.Both
            txtResult.SetBounds(12, 12, 436, 196)
            txtResult.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            cmdOk.SetBounds(352, 220, 96, 26)
            cmdOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Controls.AddRange(New System.Windows.Forms.Control() {txtResult, cmdOk})
            Me.AcceptButton = cmdOk
            Me.CancelButton = cmdOk
        End Sub

        ''' <summary>
        ''' A single value returned by the query, shown as its text.
        ''' </summary>
        Public WriteOnly Property CellValue() As Object
            Set(ByVal value As Object)
                txtResult.Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Public Sub SetButtonIcons()
            ' An error at any step skips the rest.
            Try
                cmdOk.Image = Me.ImageList16.Images.Item(ImageIndex.IconOk)
                Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Catch ExceptionInfo As Exception
            End Try
        End Sub

        Private Sub OnButtonOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
            Me.Hide()
        End Sub
    End Class
End Namespace
