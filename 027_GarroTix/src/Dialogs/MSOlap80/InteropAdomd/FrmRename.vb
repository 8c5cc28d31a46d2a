' Rename dialog that shows the current name read-only and collects a replacement. The caller sets
' OldName, which also fills the read-only box, then shows the form and reads NewName afterwards.
' NewName follows every edit of the new-name box. OK closes the form with an OK result only when
' that box is non-empty. The constructor ends by matching the ribbon visual style to the active
' tool strip renderer.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class FrmRename

    Private mvarOldName As String
    Private mvarNewName As String

    Public Sub New(ByVal title As String, ByVal caption As String)

        InitializeComponent()

        ButtonOk.Enabled = True
        ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
        TextBoxOldName.Enabled = False
        TextBoxOldName.Text = ""

        PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0085_RENAME

        ' Enabled but read-only, so the old name can be selected and copied but not edited.
        TextBoxOldName.Enabled = True
        TextBoxOldName.ReadOnly = True
        TextBoxNewName.Select()

        InitColors()

    End Sub

    Public Sub InitColors()

        Try
            ' Compares exact runtime types, so a subclass of any of these renderers falls through
            ' to the Else branch.
            If True _
             = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = CType(3, C1.Win.C1Ribbon.VisualStyle)

            ElseIf True _
             = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
                Me.BackColor = Color.White
            ElseIf True _
             = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = CType(5, C1.Win.C1Ribbon.VisualStyle)
            Else
                Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
            End If
            ' The background ends up white on every branch, and the Catch does the same if reading
            ' the renderer or setting the style throws.
            Me.BackColor = Color.White
        Catch ex As Exception
            'ignore
            Me.BackColor = Color.White
        End Try

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        ' An empty name keeps DialogResult at None, so the dialog stays open. Whitespace-only text
        ' counts as a name.
        If TextBoxNewName.Text = "" Then
            Me.DialogResult = DialogResult.None
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    Public Property NewName() As String

        Get
            Return Me.mvarNewName
        End Get
        Set(ByVal value As String)
            Me.mvarNewName = value
        End Set

    End Property

    Public Property OldName() As String

        Get
            Return Me.mvarOldName
        End Get

        Set(ByVal value As String)
            Me.mvarOldName = value
            ' Writes through to the read-only box, so setting OldName also updates what the user
            ' sees.
            Me.TextBoxOldName.Text = value
        End Set

    End Property

    Public Sub SetButtonIcons()

        ' Any failure loading the images or the icon is swallowed, which leaves the buttons
        ' without images.
        Try

            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub TextBoxOldName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxOldName.TextChanged
    End Sub

    Private Sub TextBoxNewName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNewName.TextChanged
        ' Setting NewName from code does not update the box, so only typing keeps the two in step.
        Me.NewName = Me.TextBoxNewName.Text
    End Sub

End Class
End Namespace
