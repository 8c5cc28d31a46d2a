' A dialog for picking the colors, font emphasis and text direction of a grid cell style, with a
' one-cell grid that previews the result as it changes. The caller assigns cStyle, which registers
' a grid style based on the given value and applies it to cell (0,0). From then on, the color
' buttons, the bold/italic/underline boxes and the orientation radio buttons all edit that
' registered style, held in newStyle. Chosen colors are also kept in CellForeColor and
' CellBackColor, and the direction is kept as a string in TextOrientation. OK closes the dialog
' with DialogResult.OK, after which the caller reads cStyle and these properties.
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports GarroTix.Forms.FormBase
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase


Namespace Dialogs.MSOlap80.InteropAdomd
Public Class FrmHIerarchyTextStyle
    Inherits DialogPopupBaseNoTab

    ''' <summary>
    ''' Sets the captions from localized resources and then applies the theme. The preview grid
    ''' stays unstyled until the caller assigns cStyle.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal caption As String)
        MyBase.New()

        ' Add initialization for the component.
        InitializeComponent()

        ' Turning off highlighting lets the selected preview cell be drawn with its own style
        ' rather than the selection color. The cStyle setter and the rbDown handler set this
        ' again.
        C1FlexGridClassic1.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never

        Me.Text = My.Resources.CubePlayerLocalization.Z0091_SET
        ' OK starts enabled, so the dialog can be accepted without any change. The color buttons
        ' set it again before opening the picker.
        Me.ButtonOk.Enabled = True

        Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        Me.LabelMeasureCaption.TextAlign = ContentAlignment.MiddleLeft
        Me.LabelMeasureCaption.Text = My.Resources.CubePlayerLocalization.Z0063_CONDITION


        PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0091_HIERYRCHY_STYLE
        ' Fixed sample text whose fore and back colors show the colors picked so far.
        TextBoxSelectedColor.Text = "Abcd 12.345,00"
        Me.TextBoxSelectedColor.TextAlign = HorizontalAlignment.Center

        rbUp.Text = My.Resources.CubePlayerLocalization.Z0091_HIERYRCHY_STYLE_RB_UP
        rbDown.Text = My.Resources.CubePlayerLocalization.Z0091_HIERYRCHY_STYLE_RB_DOWN
        rbHorizontal.Text = My.Resources.CubePlayerLocalization.Z0091_HIERYRCHY_STYLE_RB_HORIZONTAL

        ' Replaces the label text assigned a few lines above, so the label ends up showing this
        ' text.
        LabelMeasureCaption.Text = My.Resources.CubePlayerLocalization.Z0091_TEXT_ORIENTATION
        ButtonSelectBackColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACKCOLOR
        ButtonSelectForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_FORECOLOR

        ' Called last, so the theme colors it sets override the designer values.
        InitColors()
    End Sub

    ''' <summary>
    ''' The style registered in the preview grid. The cStyle getter returns it and every editing
    ''' handler changes it. It stays Nothing until cStyle is assigned.
    ''' </summary>
    Dim newStyle As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Holds the value last passed to the cStyle setter, as it was given.
    ''' </summary>
    Public mvarcStyle As C1.Win.C1FlexGrid.CellStyle
    Dim mvarMeasureFormat As String = ""

    ''' <summary>
    ''' The getter returns the registered newStyle, not the value that was set. For example, a
    ''' caller sets cStyle = s, the user edits, and reading cStyle afterwards gives the edited grid
    ''' style.
    ''' </summary>
    Property cStyle As C1.Win.C1FlexGrid.CellStyle
        Get
            Return newStyle
        End Get
        Set(value As C1.Win.C1FlexGrid.CellStyle)
            mvarcStyle = value

            ' Gives the preview cell some text so that font and direction changes are visible.
            C1FlexGridClassic1.SetData(0, 0, "Ab cde")

            ' The name depends on whether "NewStyleForCell" is already registered in this grid. On
            ' a second assignment of cStyle, the new style is registered as "NewStyleForCell_1"
            ' and the cell is pointed at it.
            If C1FlexGridClassic1.Styles.Contains("NewStyleForCell") = True Then
                newStyle = C1FlexGridClassic1.Styles.Add("NewStyleForCell_1", value)
                C1FlexGridClassic1.SetCellStyle(0, 0, "NewStyleForCell_1")
            Else
                newStyle = C1FlexGridClassic1.Styles.Add("NewStyleForCell", value)
                C1FlexGridClassic1.SetCellStyle(0, 0, "NewStyleForCell")
            End If
            ' Suppresses highlighting again after the cell's style has been replaced.
            C1FlexGridClassic1.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never


        End Set
    End Property
    Public Property MeasureFormat As String
        Get
            Return mvarMeasureFormat
        End Get
        Set(ByVal value As String)
            mvarMeasureFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Matches the dialog's visual style to the renderer the application's tool strips use. The
    ''' dark and light themes also repaint the top and bottom panels.
    ''' </summary>
    Public Sub InitColors()
        Try
            ' Select Case on a Type compares exact types, so a renderer subclass falls through to
            ' Case Else.
            Select Case ToolStripManager.Renderer.GetType()
                Case GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Case GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = System.Drawing.Color.White
                Case GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' The background ends up white on every branch, and the Catch does the same, so a
            ' failed renderer lookup still leaves a white dialog.
            Me.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            Me.BackColor = System.Drawing.Color.White
        End Try

    End Sub

    Public Sub InitOutside()

    End Sub


    Dim varFirstSelected As Boolean = False
    Public ReadOnly Property FirstSelected As Boolean
        Get
            Return varFirstSelected
        End Get
    End Property
    Dim textBoxString As Object = ""
    Dim mvarForeColor As Color = Color.Black
    Dim mvarBackColor As Color = Color.White
    Public Property CellForeColor() As Color
        Get
            Return mvarForeColor
        End Get
        Set(ByVal value As Color)
            mvarForeColor = value
            TextBoxSelectedColor.ForeColor = value

        End Set
    End Property
    Public Property CellBackColor() As Color
        Get
            Return mvarBackColor
        End Get
        Set(ByVal value As Color)
            mvarBackColor = value
            TextBoxSelectedColor.BackColor = value

        End Set
    End Property
    Dim mvarTextOrientation As String = ""
    Public Property TextOrientation() As String
        Get
            Return mvarTextOrientation
        End Get
        Set(ByVal value As String)
            mvarTextOrientation = value
        End Set
    End Property

    Dim mvarConditionString As String
    Public Property ConditionString() As String
        Get
            Return mvarConditionString
        End Get
        Set(ByVal value As String)
            mvarConditionString = value
        End Set
    End Property

    ''' <summary>
    ''' Opens a color picker seeded from the preview style. On OK, it stores the chosen color in the
    ''' matching Cell property, the sample text box and, when present, newStyle.
    ''' </summary>
    Private Sub SelectColor(ByVal IsForeColor As Boolean)
        Dim colorPicker As New ColorDialog

        Try
            ' When cStyle has not been assigned, reading newStyle fails here. The failure is
            ' swallowed so the picker still opens with its default color.
            Try
                colorPicker.FullOpen = True
                If IsForeColor Then
                    colorPicker.Color = newStyle.ForeColor
                Else
                    colorPicker.Color = newStyle.BackColor
                End If
            Catch ex As Exception
            End Try
            If (colorPicker.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
                If IsForeColor Then
                    ' A color with all four channels at zero (A=0, R=0, G=0, B=0) becomes white
                    ' for the fore color. The back-color branch maps the same value to black
                    ' instead. Opaque black (A=255) is kept as chosen.
                    If colorPicker.Color.A = 0 AndAlso colorPicker.Color.B = 0 AndAlso colorPicker.Color.G = 0 AndAlso colorPicker.Color.R = 0 Then
                        CellForeColor = Color.White
                    Else
                        CellForeColor = colorPicker.Color
                    End If
                    TextBoxSelectedColor.ForeColor = CellForeColor
                    ' The preview changes only once a style has been registered. Without one, only
                    ' the stored color and the text box change.
                    If Not (newStyle Is Nothing) Then newStyle.ForeColor = CellForeColor

                Else
                    If colorPicker.Color.A = 0 AndAlso colorPicker.Color.B = 0 AndAlso colorPicker.Color.G = 0 AndAlso colorPicker.Color.R = 0 Then
                        CellBackColor = Color.Black
                    Else
                        CellBackColor = colorPicker.Color
                    End If

                    TextBoxSelectedColor.BackColor = CellBackColor

                    If Not (newStyle Is Nothing) Then newStyle.BackColor = CellBackColor
                    C1FlexGridClassic1.Focus()
                End If
            End If
        Catch ex As Exception
            E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' OK is enabled before the picker opens, so it stays enabled even if the picker is cancelled.
    ''' </summary>
    Private Sub ButtonSelectBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
        Me.ButtonOk.Enabled = True
        SelectColor(False)
    End Sub

    Private Sub ButtonSelectForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
        Me.ButtonOk.Enabled = True
        SelectColor(True)
    End Sub
    ''' <summary>
    ''' The constructor does not call this, so callers invoke it themselves. Any failure while
    ''' loading the images or the icon is swallowed, and the dialog opens without them.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try
    End Sub


    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting the other two buttons to False runs their own CheckedChanged handlers as well. Up
    ''' and Down center the text, while horizontal aligns it left-center.
    ''' </summary>
    Private Sub rbUp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUp.CheckedChanged
        C1FlexGridClassic1.Focus()
        If rbUp.Checked = True Then
            rbHorizontal.Checked = False
            rbDown.Checked = False
            If Not (newStyle Is Nothing) Then
                C1FlexGridClassic1.Focus()
                newStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Up
                newStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                C1FlexGridClassic1.Focus()
            End If
        End If

        ' Callers read this string through TextOrientation. It is assigned on every CheckedChanged
        ' of this button, whether the button became checked or unchecked.
        TextOrientation = "UP"
    End Sub

    Private Sub rbHorizontal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbHorizontal.CheckedChanged
        C1FlexGridClassic1.Focus()
        If rbHorizontal.Checked = True Then
            rbUp.Checked = False
            rbDown.Checked = False
            If Not (newStyle Is Nothing) Then
                C1FlexGridClassic1.Focus()
                newStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Normal
                newStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                C1FlexGridClassic1.Focus()
            End If

        End If
        TextOrientation = "HORIZONTAL"
    End Sub

    Private Sub rbDown_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDown.CheckedChanged
        C1FlexGridClassic1.Focus()
        C1FlexGridClassic1.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        If rbDown.Checked = True Then
            rbUp.Checked = False
            rbHorizontal.Checked = False
            If Not (newStyle Is Nothing) Then
                C1FlexGridClassic1.Focus()
                newStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Down
                newStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                C1FlexGridClassic1.Focus()
            End If
        End If

        TextOrientation = "DOWN"
    End Sub

    Private Sub C1FlexGridClassic1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1FlexGridClassic1.Click

    End Sub

    ''' <summary>
    ''' The bold, italic and underline flags mirror their check boxes, and SetFontStyle combines
    ''' them into a single font.
    ''' </summary>
    Dim bold As Boolean = False
    Private Sub ChkBold_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBold.CheckedChanged
        If ChkBold.Checked Then
            bold = True
        Else
            bold = False
        End If
        SetFontStyle()
    End Sub
    Dim italic As Boolean = False
    Private Sub ChkItalic1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkItalic1.CheckedChanged
        If ChkItalic1.Checked Then
            italic = True
        Else
            italic = False
        End If
        SetFontStyle()
    End Sub
    Dim underline As Boolean = False
    Private Sub ChkUnderline_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUnderline.CheckedChanged
        If ChkUnderline.Checked Then
            underline = True
        Else
            underline = False
        End If
        SetFontStyle()
    End Sub
    ''' <summary>
    ''' Builds a new Font with the same name, size and unit as newStyle's current font, using a
    ''' style made from the three flags. For example, with bold and underline checked and italic
    ''' clear, the style is Bold Or Underline. newStyle.Font is read without a Nothing check, so
    ''' cStyle must be assigned before any check box changes.
    ''' </summary>
    Private Sub SetFontStyle()
        Dim newFontStyle As System.Drawing.FontStyle
        Dim newFont As Font
        newFontStyle = Nothing

        ' The branches cover all eight combinations of the three flags. Regular is used when none
        ' is set.
        If bold = True And italic = True And underline = True Then
            newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline, newStyle.Font.Unit)
        ElseIf bold = True And italic = True Then
            newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, newStyle.Font.Unit)
        ElseIf bold = True And underline = True Then
            newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline, newStyle.Font.Unit)
        Else
            If bold = True Then
                newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Bold, newStyle.Font.Unit)
            Else
                If italic = True And underline = True Then
                    newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline, newStyle.Font.Unit)
                Else
                    If italic = True Then
                        newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Italic, newStyle.Font.Unit)
                    Else
                        If underline = True Then
                            newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Underline, newStyle.Font.Unit)
                        Else
                            newFont = New Font(newStyle.Font.Name, newStyle.Font.Size, System.Drawing.FontStyle.Regular, newStyle.Font.Unit)
                        End If
                    End If
                End If
            End If
        End If

        ' Assigning the new font to the registered style redraws the preview cell with the chosen
        ' emphasis.
        newStyle.Font = newFont

    End Sub
End Class
End Namespace
