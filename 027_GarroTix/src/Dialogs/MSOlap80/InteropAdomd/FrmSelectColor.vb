' Shows a dialog where the user picks a foreground and a background color for table cells, an
' optional numbered match condition and an element text, with a sample text box previewing the
' colors. The constructor fills localized captions and the condition list, then InitColors matches
' the dialog's visual style to the active tool strip renderer. The two color buttons run
' SelectColor, which opens a ColorDialog and stores the pick through CellForeColor or
' CellBackColor, whose setters also repaint the preview. On OK the colors, the condition and the
' element text are packed into one delimited string that is left in MeasureFormat.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Orion

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class FrmSelectColor
    Inherits DialogPopupBaseNoTab

    ''' <summary>
    ''' Result string, assembled only in ButtonOk_Click; it stays empty until OK is pressed unless a
    ''' caller assigns MeasureFormat.
    ''' </summary>
    Private mvarMeasureFormat As String = ""
    Private varFirstSelected As Boolean = False

    Private textBoxString As Object = ""

    ''' <summary>
    ''' The defaults are black text on white. These initializers do not recolor the preview box;
    ''' only the CellForeColor and CellBackColor setters and SelectColor do.
    ''' </summary>
    Private mvarForeColor As Color = Color.Black
    Private mvarBackColor As Color = Color.White
    Private mvarConditionString As String

    Public Sub New(ByVal title As String, ByVal caption As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = My.Resources.CubePlayerLocalization.Z0063_COLORS

        ButtonOk.Enabled = True
        ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        ' Stays disabled until a condition is picked, when TextBoxCondition_SelectedIndexChanged
        ' turns it on.
        TextBoxConditionElement.Enabled = False
        TextBoxConditionElement.Text = ""

        LabelMeasureCaption.TextAlign = ContentAlignment.MiddleLeft
        LabelMeasureCaption.Text = My.Resources.CubePlayerLocalization.Z0063_CONDITION

        PanelTop.PanelText = caption
        ' Fixed sample text that shows the picked fore and back colors; it is not part of the
        ' result.
        TextBoxSelectedColor.Text = "Abcd 12.345,00"
        TextBoxSelectedColor.TextAlign = HorizontalAlignment.Center


        ' Each caption starts with a digit and " - ". ButtonOk_Click reads only that leading
        ' digit, so the numbering here must stay in step with the branches there.
        TextBoxCondition.Items.Add("1 - " & My.Resources.CubePlayerLocalization.Z0061_SET_TABLE_CONDITION_NONE)
        TextBoxCondition.Items.Add("2 - " & My.Resources.CubePlayerLocalization.Z0061_SET_TABLE_CONDITION_STARTS)
        TextBoxCondition.Items.Add("3 - " & My.Resources.CubePlayerLocalization.Z0061_SET_TABLE_CONDITION_ENDS)
        TextBoxCondition.Items.Add("4 - " & My.Resources.CubePlayerLocalization.Z0061_SET_TABLE_CONDITION_CONTAINS)
        TextBoxCondition.Items.Add("5 - " & My.Resources.CubePlayerLocalization.Z0061_SET_TABLE_CONDITION_LEVEL)
        TextBoxCondition.Items.Add("6 - " & My.Resources.CubePlayerLocalization.Z0062_STRIPES_DATA)
        TextBoxCondition.Items.Add("7 - " & My.Resources.CubePlayerLocalization.Z0062_STRIPES_HIERARCHY)
        TextBoxCondition.Items.Add("8 - " & My.Resources.CubePlayerLocalization.Z0062_STRIPES)

        ButtonSelectBackColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACKCOLOR
        ButtonSelectForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_FORECOLOR

        ' Runs after InitializeComponent because it sets colors on PanelTop, PanelBottom and the
        ' form itself.
        InitColors()

    End Sub


    Public Property MeasureFormat() As String
        Get
            Return mvarMeasureFormat
        End Get
        Set(ByVal Value As String)
            mvarMeasureFormat = Value
        End Set
    End Property
    Public Sub InitColors()
        Dim bTest = True
        Try
            ' Compares the exact runtime type of the global tool strip renderer with each theme's
            ' renderer class. A renderer derived from one of these classes would not match and
            ' falls to the Else branch.
            If System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer) = bTest Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)

                Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer) = bTest Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)

                Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) = bTest Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) = bTest Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = Color.White
            ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) = bTest Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If


            ' Every branch ends with a white form background, including the Office2007Renderer
            ' branch that already set it.
            Me.BackColor = Color.White
        Catch ex As Exception
            ' If reading the renderer or applying a style throws, only the white background is
            ' applied, and any visual style assignment not yet reached is skipped.
            Me.BackColor = Color.White
            ' do nothing, depends on the theme
        End Try
    End Sub

    Public ReadOnly Property FirstSelected() As Boolean
        Get
            Return varFirstSelected
        End Get
    End Property

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        MeasureFormat = TextBoxCondition.Text
    End Sub


    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Setting DialogResult first makes a modal ShowDialog call return OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Dim varCondition As String = TextBoxCondition.Text
        If String.IsNullOrEmpty(varCondition) Then
            varCondition = "1 - none"
        End If


        Dim conditionString As String = ""
        ' Only the leading digit of the combo text is matched, so the fixed English tokens below
        ' are written whatever language the item captions are in. If no item is selected, the
        ' "1 - none" token is written.
        If varCondition.StartsWith("1") Then
            conditionString = "1 - none"
        ElseIf TextBoxCondition.Text.StartsWith("2") Then
            conditionString = "2 - starts with"
        ElseIf TextBoxCondition.Text.StartsWith("3") Then
            conditionString = "3 - ends with"
        ElseIf TextBoxCondition.Text.StartsWith("4") Then
            conditionString = "4 - contains"
        ElseIf TextBoxCondition.Text.StartsWith("5") Then
            conditionString = "5 - levelUN"
        ElseIf TextBoxCondition.Text.StartsWith("6") Then
            conditionString = "6 - stripesD"
        ElseIf TextBoxCondition.Text.StartsWith("7") Then
            conditionString = "7 - stripesH"
        ElseIf TextBoxCondition.Text.StartsWith("8") Then
            conditionString = "8 - stripes"
        End If

        ' Fields are joined with "||" as fore ARGB, back ARGB, font, condition token, element
        ' text. For black on white, item "4 - …" and element "abc", this yields
        ' "-16777216||-1||Tahoma||4 - contains||abc". The font is always Tahoma, and the element
        ' text is appended last as typed.
        MeasureFormat = CellForeColor.ToArgb.ToString & "||" & CellBackColor.ToArgb.ToString & "||"
        MeasureFormat = MeasureFormat & "Tahoma||" & conditionString & "||"
        MeasureFormat = MeasureFormat & TextBoxConditionElement.Text

        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting this also recolors the preview text, so a caller can seed both the preview and the
    ''' ColorDialog before showing the form.
    ''' </summary>
    Public Property CellForeColor() As Color
        Get
            Return mvarForeColor
        End Get
        Set(ByVal Value As Color)
            mvarForeColor = Value
            TextBoxSelectedColor.ForeColor = Value
        End Set
    End Property

    Public Property CellBackColor() As Color
        Get
            Return mvarBackColor
        End Get
        Set(ByVal Value As Color)
            mvarBackColor = Value
            TextBoxSelectedColor.BackColor = Value
        End Set
    End Property

    Public Property ConditionString() As String
        Get
            Return mvarConditionString
        End Get
        Set(ByVal Value As String)
            mvarConditionString = Value
        End Set
    End Property


    ''' <summary>
    ''' Opens a full ColorDialog seeded with the current fore or back color and stores the user's
    ''' pick in the matching property; Cancel leaves both colors unchanged.
    ''' </summary>
    Private Sub SelectColor(ByVal IsForeColor As Boolean)

        Dim colorDialog As New ColorDialog
        Try
            ' A failure while seeding the dialog is ignored, so the dialog still opens, with its
            ' own default color.
            Try
                colorDialog.FullOpen = True
                If IsForeColor Then
                    colorDialog.Color = CellForeColor
                Else
                    colorDialog.Color = CellBackColor
                End If
            Catch ex As Exception

            End Try


            If colorDialog.ShowDialog(Me) = DialogResult.OK Then
                If IsForeColor Then
                    ' A pick whose alpha, red, green and blue are all zero is replaced: with white
                    ' for the foreground here, and with black for the background below.
                    If (colorDialog.Color.A = 0 AndAlso colorDialog.Color.B = 0 AndAlso _
                        colorDialog.Color.G = 0 AndAlso colorDialog.Color.R = 0) Then
                        CellForeColor = Color.White
                    Else
                        CellForeColor = colorDialog.Color
                    End If
                    TextBoxSelectedColor.ForeColor = CellForeColor
                Else
                    If (colorDialog.Color.A = 0 AndAlso colorDialog.Color.B = 0 AndAlso _
                        colorDialog.Color.G = 0 AndAlso colorDialog.Color.R = 0) Then
                        CellBackColor = Color.Black
                    Else
                        CellBackColor = colorDialog.Color
                    End If

                    TextBoxSelectedColor.BackColor = CellBackColor
                End If
            End If
        Catch ex As Exception
            ' Errors from showing the dialog or applying the color go to the shared error handler
            ' instead of escaping the button click.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    Private Sub ButtonSelectBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
        ' OK is enabled again on each color click, although the constructor already enables it.
        ButtonOk.Enabled = True
        SelectColor(False)
    End Sub

    Private Sub ButtonSelectForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
        ButtonOk.Enabled = True
        SelectColor(True)
    End Sub

    ''' <summary>
    ''' Shadows hides the base member of the same name, so only calls made through this class's type
    ''' reach this version. A failure loading any image or the icon is swallowed and skips the
    ''' assignments after it.
    ''' </summary>
    Public Shadows Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TextBoxCondition_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCondition.SelectedIndexChanged
        ' The element box is usable only while a condition is shown. Clearing the selection also
        ' clears its text, so no leftover element text is written into MeasureFormat.
        If String.IsNullOrEmpty(Me.TextBoxCondition.Text) Then
            Me.TextBoxConditionElement.Enabled = False
            Me.TextBoxConditionElement.Text = ""
        Else
            Me.TextBoxConditionElement.Enabled = True
        End If
    End Sub
End Class
End Namespace
