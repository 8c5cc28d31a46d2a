' Takes a Y-axis value from the caller and hands it back after the user acts on it. The caller
' assigns ImageList16 before calling SetButtonIcons, presets FrozenColumns, Mid_High, MojLevelName
' and DoWeHaveFrozenColumns, and then shows the form. Each button handler records the outcome in
' DialogOk and ResetToDefault and hides the form rather than closing it, so the boxes and flags
' can still be read afterwards.
Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Asks for a value of the graph's Y axis: its start, or a reference line. The value goes in
    ''' and comes out through FrozenColumns; a mid reference line (MojLevelName ending in "_MID")
    ''' also takes its upper bound through Mid_High. When a value is already set
    ''' (DoWeHaveFrozenColumns), the reset button lets the caller drop it (ResetToDefault).
    ''' </summary>
    Public Class Dialog_Graph_Y_Start
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        Public ImageList16 As System.Windows.Forms.ImageList
        Public ImageList16Olap As System.Windows.Forms.ImageList

        Private mvarDialogOk As Boolean
        Private mvarResetToDefault As Boolean
        Private mvarMojLevelName As String = ""

        Private WithEvents NUDValue As New System.Windows.Forms.NumericUpDown
        Private WithEvents NUDMidHigh As New System.Windows.Forms.NumericUpDown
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
            ' An empty caption falls back to the localized Y-axis title, and so does Nothing,
            ' because VB compares Nothing as equal to an empty string.
            Me.Text = If(MyCaption <> "", MyCaption, My.Resources.CubePlayerLocalization.Z0053_AXIS_Y)
            For Each box As System.Windows.Forms.NumericUpDown In New System.Windows.Forms.NumericUpDown() {NUDValue, NUDMidHigh}
                box.DecimalPlaces = 2
                ' Both boxes accept the whole Decimal range, so any value that converts to Decimal
                ' is stored without clamping, negative values included.
                box.Minimum = Decimal.MinValue
                box.Maximum = Decimal.MaxValue
                box.Width = 140
            Next
            NUDValue.Location = New System.Drawing.Point(12, 15)
            NUDMidHigh.Location = New System.Drawing.Point(170, 15)
            ' The box stays hidden until MojLevelName ends in _MID, but Mid_High can still be read
            ' and written while it is hidden.
            NUDMidHigh.Visible = False
            cmdOk.SetBounds(12, 70, 96, 26)
            cmdCancel.SetBounds(114, 70, 96, 26)
            cmdReset.SetBounds(216, 70, 102, 26)
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            cmdReset.Text = My.Resources.CubePlayerLocalization.TABLE_STYLE_RESET
            ' The button starts disabled, and only the caller setting DoWeHaveFrozenColumns to
            ' True makes a reset possible.
            cmdReset.Enabled = False
            Me.Controls.AddRange(New System.Windows.Forms.Control() {NUDValue, NUDMidHigh, cmdOk, cmdCancel, cmdReset})
            ' Enter clicks cmdOk and Escape clicks cmdCancel, so keyboard use runs through the
            ' same handlers that set DialogOk.
            Me.AcceptButton = cmdOk
            Me.CancelButton = cmdCancel
        End Sub

        Public Property FrozenColumns() As Double
            Get
                Return CDbl(NUDValue.Value)
            End Get
            Set(ByVal value As Double)
                ' CDec throws OverflowException for NaN, infinity or a magnitude beyond Decimal's
                ' range, so such values cannot be preset.
                NUDValue.Value = CDec(value)
            End Set
        End Property

        Public Property Mid_High() As Double
            Get
                Return CDbl(NUDMidHigh.Value)
            End Get
            Set(ByVal value As Double)
                NUDMidHigh.Value = CDec(value)
            End Set
        End Property

        ''' <summary>
        ''' The menu tag of the reference line being set; the mid line shows the second box.
        ''' </summary>
        Public Property MojLevelName() As String
            Get
                Return mvarMojLevelName
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, which keeps ToUpperInvariant below from
                ' failing and hides the second box.
                mvarMojLevelName = If(value, "")
                ' The suffix test ignores letter case: "Line_mid" and "LINE_MID" show the box and
                ' "MID_LINE" hides it, and each new name works out visibility again.
                NUDMidHigh.Visible = mvarMojLevelName.ToUpperInvariant().EndsWith("_MID")
            End Set
        End Property

        Public Property DoWeHaveFrozenColumns() As Boolean
            Get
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
            ' Hide keeps the form and its controls alive, so the caller can still read the values
            ' once the form is out of view.
            Me.Hide()
        End Sub

        Private Sub OnButtonCancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
            ' The flag is set explicitly so that a reused instance does not keep an earlier OK.
            mvarDialogOk = False
            Me.Hide()
        End Sub

        Private Sub OnButtonResetClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReset.Click
            mvarDialogOk = True
            ' Reset also counts as OK, so a caller must test ResetToDefault before using the
            ' values. No handler clears this flag, so it stays True for the life of the instance.
            mvarResetToDefault = True
            Me.Hide()
        End Sub
    End Class
End Namespace
