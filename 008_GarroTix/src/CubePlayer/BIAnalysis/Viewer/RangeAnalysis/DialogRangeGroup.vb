' Dialog that collects a minimum and maximum number for a range group and reports acceptance
' through the inherited mvarDialogOk flag. The two properties push values into the numeric
' controls, and the TextChanged handlers parse edited text back into the same backing fields. OK
' checks the raw text of both boxes, then checks that maximum is not below minimum before it sets
' the flag and hides the form. With KeyPreview on, Enter, Escape and F1 reach the same button
' handlers. The font and colour buttons edit header text boxes that act as preview swatches.
Imports GarroTixInteropAdomdQueryContext
Imports GarroTixInteropAdomdSolution

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class DialogRangeGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Public properties"
    ''' <summary>
    ''' Holds the last maximum that parsed as a number. Both the property setter and
    ''' C1MaximumValueTextChanged write it, so it can lag behind text the user is still editing.
    ''' </summary>
    Dim mvarMaximumValue As Double
    Public Property MaximumValue() As Double
        Get
            Return mvarMaximumValue
        End Get
        Set(ByVal value As Double)
            ' The field is set before the control so the getter returns the exact value the caller
            ' passed in.
            mvarMaximumValue = value
            C1MaximumValue.Value = mvarMaximumValue
        End Set
    End Property

    Dim mvarMinimumValue As Double
    Public Property MinimumValue() As Double
        Get
            Return mvarMinimumValue
        End Get
        Set(ByVal value As Double)
            mvarMinimumValue = value
            C1MinimumValue.Value = mvarMinimumValue
        End Set
    End Property
#End Region


#Region "Constructor"
    Public Sub New()

        InitializeComponent()
        ' The form sees key presses before the focused control does, which lets OnFormKeyDown map
        ' Enter, Escape and F1 to the buttons.
        Me.KeyPreview = True

        Try
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
            'devo ignorare l'errore. Se non riesco a fare il Set del testo del pulsante, mi tengo quello predefinito in ingles,
            'ma non devo bloccare l'esecuzione del programma
        End Try
    End Sub
#End Region

#Region "Protected Override Methodi"
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Checks the text rather than the fields, because the fields keep their last good value
        ' when the text stops parsing.
        If Not Me.IsNumericVariant(C1MaximumValue.Text) OrElse Not Me.IsNumericVariant(C1MinimumValue.Text) Then
            MessageBox.Show(Me, "Please enter numeric values for Minimum and Maximum.", "Exception Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf mvarMaximumValue < mvarMinimumValue Then
            Dim msg As String = ""
            msg += "Maximum value is less then mimimum value." & vbCrLf
            msg += "Please enter correct values (Maximum>Minimum)"
            MessageBox.Show(Me, msg, "Exception Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' The flag is set before Hide so a caller that reads it after the dialog returns sees
            ' the result. Hiding keeps the instance and its values readable.
            mvarDialogOk = True
            Hide()
        End If

    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Clearing the flag stops an earlier OK on the same hidden instance from carrying over.
        mvarDialogOk = False
        Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub
#End Region

#Region "Icons"
    Public Sub SetButtonIcons()
        Try
            ' The images are picked by fixed list positions. A missing index or icon throws, and
            ' the Catch below swallows it.
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
            'devo ignorare l'errore. Se non riesco a settare icone o immagini nei pulsati, 
            'non devo bloccare l'esecuzione del programma
        End Try

    End Sub
#End Region

#Region "Control Events"
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case (e.KeyCode)

            ' Passes Nothing as the sender. Enter is ignored while ButtonOk is disabled.
            Case Keys.Enter
                'premuto INVIO
                If ButtonOk.Enabled Then OnButtonOkClick(Nothing, New System.EventArgs())

            Case Keys.Escape
                'premuto esc
                OnButtonCancelClick(Nothing, New System.EventArgs())

            Case Keys.F1
                'premuto F1
                OnButtonHelpClick(Nothing, New System.EventArgs())

        End Select
    End Sub


    Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click
        ' Seeds the font dialog with the current preview font. Any result other than Cancel is
        ' taken as acceptance, unlike the colour handlers, which require OK.
        DialogSelectFont.Font = TextBoxMinimumFontHeader.Font
        Dim result As DialogResult = DialogSelectFont.ShowDialog()
        If Not result = DialogResult.Cancel Then
            TextBoxMinimumFontHeader.Text = DialogSelectFont.Font.FontFamily.Name
            TextBoxMinimumFontHeader.Font = DialogSelectFont.Font
            Me.UpdateButtonStatus()
        End If
    End Sub

    Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumBackColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then
            TextBoxMinimumBackColorHeader.BackColor = DialogSelectColor.Color
            Me.UpdateButtonStatus()
        End If
    End Sub

    Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
        DialogSelectColor.ShowHelp = True
        ' The fore colour is stored as the swatch box's BackColor, not its ForeColor, so it reads
        ' back from the same property.
        DialogSelectColor.Color = TextBoxMinimumForeColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then
            TextBoxMinimumForeColorHeader.BackColor = DialogSelectColor.Color
            Me.UpdateButtonStatus()
        End If
    End Sub

    Private Sub OnLabelSelectMinimumBorderColorHeader(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectBorderColor.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumBorderColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then
            TextBoxMinimumBorderColorHeader.BackColor = DialogSelectColor.Color
            Me.UpdateButtonStatus()
        End If
    End Sub

    Private Sub C1MaximumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MaximumValue.TextChanged
        If C1MaximumValue.Text IsNot Nothing Then
            If Me.IsNumericVariant(C1MaximumValue.Text) Then
                ' Text that does not parse leaves the last good value in place; OK refuses while a
                ' box holds such text.
                mvarMaximumValue = CDbl(C1MaximumValue.Text)
            End If
        End If
    End Sub

    Private Sub C1MinimumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1MinimumValue.TextChanged
        ' Mirrors the maximum handler: text that does not parse leaves mvarMinimumValue unchanged.
        If C1MinimumValue.Text IsNot Nothing Then
            If Me.IsNumericVariant(C1MinimumValue.Text) Then
                mvarMinimumValue = CDbl(C1MinimumValue.Text)
            End If
        End If
    End Sub

    Private Sub UpdateButtonStatus()
    End Sub
#End Region

#Region "private metodi"
    ''' <summary>
    ''' The answer rests on whether CDbl succeeds. Numeric variant types and strings are converted,
    ''' and a failed conversion throws and returns False through the Catch, so "12.5" gives True and
    ''' "abc" gives False. Any other type, such as Nothing or Boolean, matches no Case and falls out
    ''' with the default False. String parsing follows the current culture.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Dim doubleValue As Double
            Select Case VarType(VariantValue)
                Case VariantType.Integer, VariantType.Decimal, VariantType.Double, VariantType.Single, VariantType.Long, VariantType.Currency
                    doubleValue = CDbl(VariantValue)
                    ' IsNumeric on a value already converted to Double is always True, so reaching
                    ' this line means the conversion worked.
                    If IsNumeric(doubleValue) Then
                        Return True
                    End If
                Case VariantType.String
                    doubleValue = CDbl(VariantValue)
                    If IsNumeric(doubleValue) Then
                        Return True
                    End If
            End Select
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

End Class
End Namespace
