' Builds the shared editor form in code: a one-column table fills the popup, with name, parent and
' expression rows whose visibility each subclass picks through the constructor. On OK, the boxes
' are checked and the subclass Save runs, with any exception shown in a message box. Only after a
' successful Save is the result flag set and the form hidden, so callers read the subclass result
' properties once the dialog returns with DialogOk True. KeyPreview routes Escape and F1 to the
' cancel and help handlers. Hiding rather than closing leaves the form undisposed, so its
' properties can still be read.
Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' What the definition editors (calculated members, sets and measures, named sets, measure
    ''' groups, inner queries) share: a name box, an optional parent box and an MDX expression box
    ''' between the popup dialog's banner and its buttons. OK (or OnTSButtonSave) runs the
    ''' editor's Save; when it succeeds DialogOk is True and the dialog hides, otherwise it stays
    ''' open.
    ''' </summary>
    Public MustInherit Class DialogDefinitionEditorBase
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

        Public WithEvents ImageList16 As ImageList
        Public WithEvents ImageList16Olap As ImageList
        Protected WithEvents txtItemName As TextBox
        Protected WithEvents txtParent As TextBox
        Protected WithEvents txtExpression As TextBox
        Protected LabelName As Label
        Protected LabelParent As Label
        Protected LabelExpression As Label
        Private mvarIsItDesignerCall As Boolean
        ''' <summary>
        ''' The help topic id each subclass passes in, later handed to ShowHelpTopic.
        ''' </summary>
        Private mvarHelpTopic As Integer

        Protected Sub New(ByVal MyHelpTopic As Integer, ByVal MyHasParent As Boolean, ByVal MyHasExpression As Boolean)
            MyBase.New()
            mvarHelpTopic = MyHelpTopic
            ImageList16 = New ImageList
            ImageList16Olap = New ImageList
            ' Each label is added before its box, and with a single column every control gets its
            ' own row in the order added: name label, name box, parent label, parent box,
            ' expression label, expression box.
            Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .Padding = New Padding(8)}
            LabelName = New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME}
            txtItemName = New TextBox With {.Dock = DockStyle.Fill}
            layout.Controls.Add(LabelName)
            layout.Controls.Add(txtItemName)
            LabelParent = New Label With {.AutoSize = True, .Visible = MyHasParent}
            txtParent = New TextBox With {.Dock = DockStyle.Fill, .Visible = MyHasParent}
            layout.Controls.Add(LabelParent)
            layout.Controls.Add(txtParent)
            LabelExpression = New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.ELEMENT_EXPRESSION, .Visible = MyHasExpression}
            txtExpression = New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both, .AcceptsReturn = True, .WordWrap = False, .Visible = MyHasExpression}
            layout.Controls.Add(LabelExpression)
            layout.Controls.Add(txtExpression)
            ' The first five rows size to their content, and the sixth row, the expression box,
            ' takes all the remaining height.
            layout.RowCount = 6
            For i As Integer = 0 To 4
                layout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            Next
            layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            Me.Controls.Add(layout)
            ' Bringing the table to the front makes it docked last, so its Fill takes only the
            ' space left by the other docked panels instead of lying under them.
            layout.BringToFront()
            ' Lets the form see Escape and F1 before the focused text box does, which
            ' OnFormKeyDown relies on.
            Me.KeyPreview = True
            ' The resource lookups are wrapped so that a failed lookup leaves the buttons'
            ' existing captions instead of stopping construction.
            Try
                Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>True when a designer opened the editor; the objects it saves are marked as the designer's own.</summary>
        Public Property IsItDesignerCall() As Boolean
            Get
                Return mvarIsItDesignerCall
            End Get
            Set(ByVal value As Boolean)
                mvarIsItDesignerCall = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the icons and sets the OK button's enabled state from whatever name is already in
        ''' the box; it is Overridable so a subclass can add its own setup.
        ''' </summary>
        Public Overridable Sub InitialiseControlState()
            SetButtonIcons()
            UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Forwards to InitialiseControlState, so any override of that method also runs when this
        ''' name is called.
        ''' </summary>
        Public Sub InitailiseControlState()
            InitialiseControlState()
        End Sub

        Public Sub SetButtonIcons()
            Try
                ' Only the cancel index is checked against the image count; the image lists start
                ' empty, so until images are added, the buttons get none but the window icon is
                ' still set.
                If ImageList16.Images.Count > GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonCancel Then
                    ButtonHelp.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonHelp)
                    ButtonOk.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonOK)
                    ButtonCancel.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonCancel)
                End If
                Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>Saves as the OK button does, without showing the dialog.</summary>
        Public Sub OnTSButtonSave(ByVal MySender As Object, ByVal e As EventArgs)
            OnButtonOkClick(MySender, e)
        End Sub

        ''' <summary>Creates or changes the edited object from the boxes; False keeps the dialog open.</summary>
        Protected MustOverride Function Save() As Boolean

        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
            ' A blank or whitespace-only name is rejected before Save, so no subclass Save sees an
            ' empty trimmed name.
            If txtItemName.Text.Trim = "" Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00003_CAN_NOT_BE_EMPTY, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The expression is checked only when the subclass made its box visible, which lets a
            ' name-only editor save with it empty.
            If txtExpression.Visible AndAlso txtExpression.Text.Trim = "" Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00005_MDX_CANNOT_BE_EMPTY, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim saved As Boolean = False
            ' An exception from Save becomes an error box and counts as not saved, so the dialog
            ' stays open with the user's input.
            Try
                saved = Save()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            If Not saved Then Exit Sub
            ' This is set only after Save returns True, so DialogOk True means the subclass
            ' reported success.
            mvarDialogOk = True
            Me.Hide()
        End Sub

        Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
            mvarDialogOk = False
            ' Hides with DialogOk False; whatever an earlier successful Save did is not undone.
            Me.Hide()
        End Sub

        Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
            Try
                Dim language As Connectors.MSOlap80.Constants.LanguageEnum = Connectors.MSOlap80.Constants.LanguageEnum.English
                ' Croatian help is chosen only for the exact culture name hr-HR; any other
                ' culture, or none, gets English.
                If My.Resources.CubePlayerLocalization.Culture IsNot Nothing AndAlso My.Resources.CubePlayerLocalization.Culture.Name = "hr-HR" Then language = Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, mvarHelpTopic, language)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' This also runs when the expression changes, but only the name decides; an empty
        ''' expression is caught at OK instead.
        ''' </summary>
        Private Sub UpdateButtonStatus() Handles txtItemName.TextChanged, txtExpression.TextChanged
            ButtonOk.Enabled = txtItemName.Text.Trim.Length > 0
        End Sub

        Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode
                Case Keys.Escape
                    ' A Nothing sender is passed because neither handler uses its sender.
                    OnButtonCancelClick(Nothing, EventArgs.Empty)
                Case Keys.F1
                    OnButtonHelpClick(Nothing, EventArgs.Empty)
            End Select
        End Sub

    End Class
End Namespace
