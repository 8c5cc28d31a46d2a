Imports System.Windows.Forms
Namespace Dialogs.MSOlap80.InteropAdomd
Public Class FrmSelectOption

    Dim varFirstSelected As Boolean = False

    Sub New(ByVal title As String, ByVal caption As String, ByVal imageA As Image, ByVal imageB As Image)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.Text = title
        If caption = "R" Then
            caption = My.Resources.CubePlayerLocalization.Z0011_ADD_TO_ROW
            LabelLocation.Text = My.Resources.CubePlayerLocalization.Z0011_LABEL_LEFT
            Label1.Text = My.Resources.CubePlayerLocalization.Z0011_LABEL_RIGHT
        ElseIf caption = "C" Then
            caption = My.Resources.CubePlayerLocalization.Z0011_ADD_TO_COLUMNS
            LabelLocation.Text = My.Resources.CubePlayerLocalization.Z0011_LABEL_TOP
            Label1.Text = My.Resources.CubePlayerLocalization.Z0011_LABEL_BOTTOM
        Else
            caption = "Add dimension"
        End If
        LabelLocation.TextAlign = ContentAlignment.MiddleCenter
        Label1.TextAlign = ContentAlignment.MiddleCenter
        PanelTop.PanelText = caption
        btnA.Image = imageA
        btnB.Image = imageB
        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
        InitColors()

    End Sub
    Public Sub InitColors()
        Try
            Dim COMMON_NET_VERSION As Boolean = 1

            If COMMON_NET_VERSION = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Blue
                PanelTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer))
            ElseIf COMMON_NET_VERSION = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                PanelTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))
                PanelTop.PanelForeColor = System.Drawing.Color.FromArgb(CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(52, Byte), Integer))
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer))

            ElseIf COMMON_NET_VERSION = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Blue
            ElseIf COMMON_NET_VERSION = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Me.BackColor = Color.White
            ElseIf COMMON_NET_VERSION = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
            End If
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub
    Public ReadOnly Property FirstSelected() As Boolean
        Get
            Return varFirstSelected
        End Get
    End Property
    Private Sub btnA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnA.Click
        varFirstSelected = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnB.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
