' Builds a dialog where the caller chooses a relative time period and a date format, and reads the
' result back through public controls and fields. The constructor fills the period list, pairs
' five unit labels with five spinners, and links the period list to the spinner panel. OnLoad
' applies the caller's preselected index before the form is shown. This form has no handler of its
' own on OK or Cancel: the buttons carry DialogResult values, so a modal ShowDialog returns OK or
' Cancel and the caller then reads the controls.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Defines a time member relative to today for the query designer: the period chosen in
    ''' ComboBoxPeriod (0 calculates manually from the five spinners, years, quarters, months,
    ''' weeks and days; 1 to 10 are today, yesterday, last week, month, quarter and year, and this
    ''' week, month, quarter and year), and the date format that turns today into the member's
    ''' caption. VremenskiPomak of QueryDesignerDataSource reads the choice; MojIndeks preselects
    ''' the period. OK closes with DialogResult OK, Cancel with Cancel.
    ''' </summary>
    Public Class FormSelectedPeriod_New
        Inherits System.Windows.Forms.Form

        Public WithEvents ImageList16 As New ImageList
        Public WithEvents ImageList16Olap As New ImageList
        ''' <summary>
        ''' The fields are public so the caller can fill them before showing the form and read the
        ''' chosen values after it closes.
        ''' </summary>
        Public ReadOnly MemberCaption As New Label With {.AutoSize = True}
        Public ReadOnly ComboBoxPeriod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260}
        ''' <summary>
        ''' Each spinner accepts -9999 to 9999 and is positioned by the loop in the constructor, not
        ''' by its own number.
        ''' </summary>
        Public ReadOnly NumericUpDown1 As New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 50}
        Public ReadOnly NumericUpDown2 As New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 50}
        Public ReadOnly NumericUpDown3 As New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 50}
        Public ReadOnly NumericUpDown4 As New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 50}
        Public ReadOnly NumericUpDown5 As New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 50}
        Public ReadOnly TextBoxFormat As New TextBox With {.Width = 260}
        Public ReadOnly TextBoxSuggestedFormat As New TextBox With {.Width = 260, .ReadOnly = True}
        Public ReadOnly TextBoxMemberUniqueName As New TextBox With {.Width = 260, .ReadOnly = True}
        Public ReadOnly TextBoxLevelUniqueName As New TextBox With {.Width = 260, .ReadOnly = True}
        Public ReadOnly TextBoxHierarchyUniqueName As New TextBox With {.Width = 260, .ReadOnly = True}
        Public MyMember As Object
        Public MojFormat As String = ""
        Public MojLevelName As String = ""
        ''' <summary>
        ''' Read only in OnLoad. It must be set before the form loads, and only values from 0 to the
        ''' item count minus one (0 to 10) are applied.
        ''' </summary>
        Public MojIndeks As Integer
        ''' <summary>
        ''' Because the buttons carry DialogResult values, clicking either one ends ShowDialog with
        ''' that result without extra code.
        ''' </summary>
        Private ReadOnly cmdOk As New Button With {.DialogResult = DialogResult.OK}
        Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}

        Public Sub New()
            MyBase.New()
            ComboBoxPeriod.Items.AddRange(New Object() {My.Resources.CubePlayerLocalization.Z0015_CALC_MANUALY, My.Resources.CubePlayerLocalization.Z0015_TODAY, My.Resources.CubePlayerLocalization.Z0015_YESTERDAY,
                                                        "Last week", "Last month", "Last quarter", "Last year", "This week", "This month", "This quarter", "This year"})
            Dim MyLayout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Padding = New Padding(8)}
            Dim MySpinners As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
            Dim MyUnits() As String = {My.Resources.CubePlayerLocalization.Z00015_YEAR, My.Resources.CubePlayerLocalization.Z00015_QUARTER, My.Resources.CubePlayerLocalization.Z00015_MONTH, My.Resources.CubePlayerLocalization.Z00015_WEEK, My.Resources.CubePlayerLocalization.Z00015_DAY}
            Dim MyValues() As NumericUpDown = {NumericUpDown1, NumericUpDown2, NumericUpDown3, NumericUpDown4, NumericUpDown5}
            ' Pairs MyUnits(i) with MyValues(i), so the two arrays must stay the same length and
            ' in the same order, years through days.
            For i As Integer = 0 To MyValues.Length - 1
                MySpinners.Controls.Add(New Label With {.AutoSize = True, .Text = MyUnits(i), .Margin = New Padding(3, 6, 0, 0)})
                MySpinners.Controls.Add(MyValues(i))
            Next
            MyLayout.Controls.AddRange(New Control() {MemberCaption, New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z00015_DEFINE_TIME_DISTANCE}, ComboBoxPeriod, MySpinners,
                                                      New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z00015_DEFINE_TIME_FORMAT}, TextBoxFormat,
                                                      New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0018_SUGGESTED_FORMAT}, TextBoxSuggestedFormat,
                                                      TextBoxMemberUniqueName, TextBoxLevelUniqueName, TextBoxHierarchyUniqueName})
            Dim MyButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            MyButtons.Controls.AddRange(New Control() {cmdCancel, cmdOk})
            Controls.Add(MyLayout)
            Controls.Add(MyButtons)
            Text = My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(440, 420)
            AcceptButton = cmdOk
            CancelButton = cmdCancel
            ' The spinners are enabled only while the manual entry (index 0) is selected. Example:
            ' selecting index 4, "Last month", disables the whole spinner panel, and going back to
            ' 0 enables it again.
            AddHandler ComboBoxPeriod.SelectedIndexChanged, Sub() MySpinners.Enabled = ComboBoxPeriod.SelectedIndex = 0
        End Sub

        ''' <summary>
        ''' Setting SelectedIndex here raises SelectedIndexChanged, so the spinners' enabled state
        ''' matches the preselection before the form appears. An out-of-range MojIndeks such as 11
        ''' or -1 leaves no item selected, and the spinners stay enabled.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            If MojIndeks >= 0 AndAlso MojIndeks < ComboBoxPeriod.Items.Count Then ComboBoxPeriod.SelectedIndex = MojIndeks
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>
        ''' Same contract as in the operator dialog: images 168 and 169 of ImageList16, and any
        ''' failure is ignored.
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
                cmdOk.Image = ImageList16.Images(168)
                cmdCancel.Image = ImageList16.Images(169)
                Icon = CubePlayerIcon.GetCubePlayerIcon32
            Catch ex As Exception
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' The same dialog opened first for a member under the All member or the first child; the
    ''' designer keeps a separate VremenskiPomak for it.
    ''' </summary>
    Public Class FormSelectedPeriod_New_1
        Inherits FormSelectedPeriod_New
    End Class
End Namespace
