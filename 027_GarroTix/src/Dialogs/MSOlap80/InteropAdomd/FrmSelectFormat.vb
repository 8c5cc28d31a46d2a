' A dialog for editing the format string of a query measure, with a drop-down of preset thousand,
' million, percent and plain number patterns. The constructor fills the controls from the
' QueryMeasure and applies theme colours. The text-changed handler keeps MeasureFormat in step
' with the box, the reset button restores the measure's original string or a short format based on
' the data range, and OK stores the text. When the caption argument is "MeasureAsLabelFormat", OK
' leaves the measure's FormatStringToUse alone and the result stays only in MeasureFormat.
' GrafMaxValue should be set before reset or SetCurrentMeasureFormat, because the short formats
' are chosen from it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class FrmSelectFormat
    ''' <summary>
    ''' Turned on in the constructor by the marker caption; it decides whether OK writes to the
    ''' measure and whether reset uses a range-based short format.
    ''' </summary>
    Private MeasureAsLabelFormat As Boolean = False
    Private QMeasure As QueryMeasure
    
    ''' <summary>
    ''' Follows the box text through TextChanged, and is also set on reset and on OK.
    ''' </summary>
    Private mvarMeasureFormat As String = ""
    ''' <summary>
    ''' Both limits start at 0, and with a maximum of 0 ShortFormatNoZeros returns "n".
    ''' </summary>
    Public GrafMinValue As Double = 0
    Public GrafMaxValue As Double = 0
    Private varFirstSelected As Boolean = False

    Private textBoxString As Object = ""

    ''' <summary>
    ''' Becomes True after a reset and goes back to False on the next text edit.
    ''' </summary>
    Public ValueResetedToDefault As Boolean = False

    Public Sub New(ByVal title As String, ByVal caption As String, ByVal Qm As QueryMeasure)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Me.Text = My.Resources.CubePlayerLocalization.Z0004_FORMAT_STRING
        Me.ButtonOk.Enabled = True
        ' The caption only acts as a marker here; it is then replaced by the measure caption for
        ' the panel heading.
        If caption = "MeasureAsLabelFormat" Then
            MeasureAsLabelFormat = True
        End If

        caption = Qm.MeasureCaption

        Me.ButtonOk.Text = "OK"


        Me.LabelMeasure.TextAlign = ContentAlignment.MiddleLeft
        Me.LabelMeasureCaption.TextAlign = ContentAlignment.MiddleLeft

        QMeasure = Qm

        LabelMeasureCaption.Text = Qm.MeasureCaption
        ' Assigning Text raises TextChanged, so MeasureFormat already holds the measure's current
        ' format before the dialog is shown.
        TextBoxFormatString.Text = Qm.FormatStringToUse


        Me.PanelTop.PanelText = caption

        ' Empty entries separate the groups. A comma just before the decimal point or the end of
        ' the pattern divides the value by 1000, so "#,#0,.0 K" shows 12345 as "12.3 K".
        Me.TextBoxFormatString.Items.Add("")

        Me.TextBoxFormatString.Items.Add("#,#0,. K")
        Me.TextBoxFormatString.Items.Add("#,#0,.0 K")
        Me.TextBoxFormatString.Items.Add("#,#0,.00 K")
        Me.TextBoxFormatString.Items.Add("")

        Me.TextBoxFormatString.Items.Add("#,#0,, M")
        Me.TextBoxFormatString.Items.Add("#,#0,,.0 M")
        Me.TextBoxFormatString.Items.Add("#,#0,,.00 M")
        Me.TextBoxFormatString.Items.Add("")

        Me.TextBoxFormatString.Items.Add("#,##0%")
        Me.TextBoxFormatString.Items.Add("#,##0.0%")
        Me.TextBoxFormatString.Items.Add("#,##0.00%")
        Me.TextBoxFormatString.Items.Add("")

        Me.TextBoxFormatString.Items.Add("#,###")
        Me.TextBoxFormatString.Items.Add("#,###.#")
        Me.TextBoxFormatString.Items.Add("#,###.##")
        Me.TextBoxFormatString.Items.Add("")

        Me.TextBoxFormatString.Items.Add("#,##0")
        Me.TextBoxFormatString.Items.Add("#,##0.0")
        Me.TextBoxFormatString.Items.Add("#,##0.00")

        Me.InitColors()
    End Sub

    Public Property MeasureFormat() As String
        Get
            Return Me.mvarMeasureFormat
        End Get
        Set(ByVal Value As String)
            Me.mvarMeasureFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Only Max picks the band, and Min is ignored. For example, Max 250000 falls in the second
    ''' band and gives "#,#0, K", which shows 250000 as "250 K". Values that no band covers, such as
    ''' 0, negatives or exactly 1000, give "n".
    ''' </summary>
    Private Function ShortFormatNoZeros(ByVal Max As Double, ByVal Min As Double) As String
        Dim Result As String = ""
        Dim Condicion As Boolean = True
        If Condicion = (Max > 0 AndAlso Max < 1000) Then Result = "#,#0"
        If Condicion = (Max > 1000 AndAlso Max < 1000000) Then Result = "#,#0, K"
        If Condicion = (Max >= 1000000) Then Result = "#,#0,, M"
        If Result = "" Then Result = "n"
        Return Result
    End Function

    ''' <summary>
    ''' Uses the same bands as ShortFormatNoZeros but with two decimals, so Max 2500000 gives
    ''' "#,#0,,.00 M", which shows 2500000 as "2.50 M".
    ''' </summary>
    Private Function ShortFormat(ByVal Max As Double, ByVal Min As Double) As String
        Dim Result As String = ""
        Dim Condicion As Boolean = True
        If Condicion = (Max > 0 AndAlso Max < 1000) Then Result = "#,#0.00"
        If Condicion = (Max > 1000 AndAlso Max < 1000000) Then Result = "#,#0,.00 K"
        If Condicion = (Max >= 1000000) Then Result = "#,#0,,.00 M"
        If Result = "" Then Result = "n"
        Return Result
    End Function

    Public Sub InitColors()
        Try
            Dim Condicion As Boolean = True
            ' Matches the exact renderer type, so any other renderer falls through to visual style
            ' 4.
            If Condicion = (Windows.Forms.ToolStripManager.Renderer.GetType() _
                Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = CType(3, C1.Win.C1Ribbon.VisualStyle)
            Else
                If Condicion = (Windows.Forms.ToolStripManager.Renderer.GetType _
                    Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                    Me.VisualStyle = CType(3, C1.Win.C1Ribbon.VisualStyle)
                    Me.PanelTop.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = System.Drawing.Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = System.Drawing.Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)

                Else
                    If Condicion = (Windows.Forms.ToolStripManager.Renderer.GetType _
                        Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                        Me.VisualStyle = CType(5, C1.Win.C1Ribbon.VisualStyle)
                        Me.PanelTop.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)
                        Me.PanelTop.BackColor1 = System.Drawing.Color.FromArgb(232, 232, 232)
                        Me.PanelTop.BackColor2 = System.Drawing.Color.FromArgb(232, 232, 232)
                        Me.PanelTop.PanelForeColor = System.Drawing.Color.FromArgb(52, 52, 52)
                        Me.PanelBottom.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)

                    Else
                        If Condicion = (Windows.Forms.ToolStripManager.Renderer.GetType _
                            Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                            Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
                            Me.BackColor = System.Drawing.Color.White

                        Else
                            If Condicion = (Windows.Forms.ToolStripManager.Renderer.GetType _
                                Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                                Me.VisualStyle = CType(5, C1.Win.C1Ribbon.VisualStyle)
                            Else
                                Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
                            End If
                        End If

                    End If
                End If
            End If
            ' The form background ends up white in every branch, whatever the theme.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
            'obliga a que el programa aparezca siempre
            'con esto se evita el error de los colores ocultos
        End Try
    End Sub


    Public Sub SetCurrentMeasureFormat(ByVal currentformat As String)
        ' "FORMAT_DEFAULT" is a marker that is replaced by the range-based short format, not a
        ' format string of its own.
        If currentformat = "FORMAT_DEFAULT" Then
            Me.TextBoxFormatString.Text = Me.ShortFormatNoZeros(Me.GrafMaxValue, Me.GrafMinValue)
        Else
            Me.TextBoxFormatString.Text = currentformat

        End If

    End Sub

    Public ReadOnly Property FirstSelected() As Boolean
        Get
            Return varFirstSelected
        End Get
    End Property

    Private Sub ButtonResetToDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResetToDefault.Click
        ' This assignment raises TextChanged; in label mode the box is then overwritten with the
        ' short format.
        TextBoxFormatString.Text = QMeasure.FormatStringOriginal
        ButtonOk.Enabled = True
        If MeasureAsLabelFormat = True Then
            MeasureFormat = Me.ShortFormatNoZeros(Me.GrafMaxValue, GrafMinValue)
            TextBoxFormatString.Text = MeasureFormat
        Else
            Me.MeasureFormat = QMeasure.FormatStringOriginal
        End If
        ' Set last so that the TextChanged events raised by the assignments above cannot leave it
        ' False.
        Me.ValueResetedToDefault = True

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFormatString.TextChanged
        Me.MeasureFormat = TextBoxFormatString.Text
        Me.ValueResetedToDefault = False
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' In label mode the measure itself is not changed.
        If MeasureAsLabelFormat = False Then
            QMeasure.FormatStringToUse = TextBoxFormatString.Text
        End If
        ' Read again from the box so that the result matches what is shown when the dialog closes.
        MeasureFormat = TextBoxFormatString.Text
        Me.Close()
    End Sub
    Public Sub SetButtonIcons()
        Try
            ' If an image or icon lookup fails, the error is swallowed and the dialog still opens,
            ' only without its icons.
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
