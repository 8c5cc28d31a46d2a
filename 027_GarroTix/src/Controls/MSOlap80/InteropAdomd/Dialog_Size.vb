' Collects a whole-number size between 1 and 100. The caller presets FrozenColumns and
' DoWeLineThickness, shows the form, and afterwards reads FrozenColumns, DialogOk and
' ResetToDefault. The button handlers record the outcome and hide the form rather than closing it,
' so the value stays readable. SetButtonIcons works only once ImageList16 has been assigned.
Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Asks for the graph's point size ("POINT_SIZE") or line thickness ("LINE_THICKNESS"). The
    ''' size goes in and comes out through FrozenColumns. When a size is already set
    ''' (DoWeLineThickness), the reset button lets the caller drop it (ResetToDefault).
    ''' </summary>
    Public Class Dialog_Size
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        Public ImageList16 As System.Windows.Forms.ImageList
        Public ImageList16Olap As System.Windows.Forms.ImageList

        Private mvarDialogOk As Boolean
        Private mvarResetToDefault As Boolean

        Private WithEvents NUDSize As New System.Windows.Forms.NumericUpDown
        Private WithEvents cmdOk As New System.Windows.Forms.Button
        Private WithEvents cmdCancel As New System.Windows.Forms.Button
        Private WithEvents cmdReset As New System.Windows.Forms.Button

        Public Sub New(ByVal MyMode As String, ByVal MyCaption As String)
            MyBase.New()
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.MaximizeBox = False
            Me.ShowInTaskbar = False
            Me.KeyPreview = True
            Me.ClientSize = New System.Drawing.Size(330, 110)
            ' A non-empty caption wins over the mode, and any mode other than LINE_THICKNESS,
            ' including POINT_SIZE, gets the point-size title.
            If MyCaption <> "" Then
                Me.Text = MyCaption
            ElseIf MyMode = "LINE_THICKNESS" Then
                Me.Text = "Line thickness"
            Else
                Me.Text = "Point size"
            End If
            ' The default of zero decimal places keeps the box to whole numbers, which matches the
            ' Integer property.
            NUDSize.Minimum = 1
            NUDSize.Maximum = 100
            NUDSize.Location = New System.Drawing.Point(12, 15)
            cmdOk.SetBounds(12, 70, 96, 26)
            cmdCancel.SetBounds(114, 70, 96, 26)
            cmdReset.SetBounds(216, 70, 102, 26)
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            cmdReset.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RESET
            ' The button is disabled until the caller sets DoWeLineThickness to True.
            cmdReset.Enabled = False
            Me.Controls.AddRange(New System.Windows.Forms.Control() {NUDSize, cmdOk, cmdCancel, cmdReset})
            Me.AcceptButton = cmdOk
            Me.CancelButton = cmdCancel
        End Sub

        Public Property FrozenColumns() As Integer
            Get
                Return CInt(NUDSize.Value)
            End Get
            Set(ByVal value As Integer)
                ' The value is clamped into the box's range first, because NumericUpDown.Value
                ' throws for anything outside Minimum to Maximum. For example, 0 becomes 1, 250
                ' becomes 100, and 37 stays 37.
                NUDSize.Value = System.Math.Max(NUDSize.Minimum, System.Math.Min(NUDSize.Maximum, CDec(value)))
            End Set
        End Property

        Public Property DoWeLineThickness() As Boolean
            Get
                ' The flag is kept only as the reset button's Enabled state.
                Return cmdReset.Enabled
            End Get
            Set(ByVal value As Boolean)
                cmdReset.Enabled = value
            End Set
        End Property

        Public ReadOnly Property DialogOk() As Boolean
            Get
                Return mvarDialogOk
            End Get
        End Property

        Public ReadOnly Property ResetToDefault() As Boolean
            Get
                Return mvarResetToDefault
            End Get
        End Property

        Public Sub SetButtonIcons()
            ' An error at any step skips the rest.
            Try
                cmdOk.Image = Me.ImageList16.Images.Item(AdomdControlBase.GeneralIcons16.icoButtonOK)
                cmdCancel.Image = Me.ImageList16.Images.Item(AdomdControlBase.GeneralIcons16.icoButtonCancel)
                Me.Icon = AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Catch ExceptionInfo As Exception
            End Try
        End Sub

        Private Sub OnButtonOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
            mvarDialogOk = True
            ' Hide instead of Close keeps the control alive, so FrozenColumns can still be read
            ' after the form disappears.
            Me.Hide()
        End Sub

        Private Sub OnButtonCancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
            ' The flag is cleared explicitly so that a reused instance does not report an earlier
            ' OK.
            mvarDialogOk = False
            Me.Hide()
        End Sub

        Private Sub OnButtonResetClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReset.Click
            mvarDialogOk = True
            ' Reset counts as OK too, so test ResetToDefault first. No handler clears it, so it
            ' stays True for the rest of the instance's life.
            mvarResetToDefault = True
            Me.Hide()
        End Sub
    End Class
End Namespace
