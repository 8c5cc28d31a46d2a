' Offers the query designer one choice out of three radio buttons and OK/Cancel, all built in
' code. The constructor's first argument decides which choices are shown and how they are
' labelled. After the dialog hides, the caller reads DialogOk and the choice properties.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Asks the query designer which kind of calculation a new member gets: an MDX query
    ''' expression, a simple calculation or a math calculation. Opened as "range_member" it offers
    ''' MDX or math only; as "SetOrRange" it asks whether the dropped members make a set (MDXeditor)
    ''' or a range (Math). Like FormSelectLag it hides on OK or Cancel, so DialogOk and the choice
    ''' stay readable.
    ''' </summary>
    Public Class FormMemberDialogsOption
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The image lists are public so the caller can fill them before calling SetButtonIcons.
        ''' </summary>
        Public WithEvents ImageList16 As New ImageList
        Public WithEvents ImageList16Olap As New ImageList
        ''' <summary>
        ''' DialogOk stays False unless OK is clicked, so closing the window from its title bar
        ''' counts as a cancel.
        ''' </summary>
        Private mvarDialogOk As Boolean
        Private ReadOnly mvarSender As String
        Private ReadOnly GroupBoxOptions As New GroupBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' MDX starts checked, so MDXeditor is True if the user changes nothing. The three buttons
        ''' share one container, so only one of them can be checked at a time.
        ''' </summary>
        Private ReadOnly RBMdx As New RadioButton With {.AutoSize = True, .Checked = True}
        Private ReadOnly RBSimple As New RadioButton With {.AutoSize = True}
        Private ReadOnly RBMath As New RadioButton With {.AutoSize = True}
        Private ReadOnly cmdOk As New Button
        Private ReadOnly cmdCancel As New Button

        Public Sub New(Optional ByVal TkoMeZvao As String = "", Optional ByVal memberName As String = "")
            MyBase.New()
            ' TkoMeZvao picks the mode that SetTexts reads. memberName is not kept.
            mvarSender = TkoMeZvao
            Dim MyOptions As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
            MyOptions.Controls.AddRange(New Control() {RBMdx, RBSimple, RBMath})
            GroupBoxOptions.Controls.Add(MyOptions)
            Dim MyButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            ' With right-to-left flow and Cancel added first, Cancel sits at the far right and OK
            ' sits to its left.
            MyButtons.Controls.AddRange(New Control() {cmdCancel, cmdOk})
            ' The filled group box is added before the bottom-docked buttons, so it takes only the
            ' space the button strip leaves free.
            Controls.Add(GroupBoxOptions)
            Controls.Add(MyButtons)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(300, 170)
            KeyPreview = True
            AcceptButton = cmdOk
            CancelButton = cmdCancel
            ' Both buttons, including the Enter and Esc keys set just above, go through Finish.
            AddHandler cmdOk.Click, Sub() Finish(True)
            AddHandler cmdCancel.Click, Sub() Finish(False)
            SetTexts()
        End Sub

        Private Sub Finish(ByVal MyOk As Boolean)
            mvarDialogOk = MyOk
            Hide()
        End Sub

        Private Sub SetTexts()
            Text = My.Resources.CubePlayerLocalization.Z0071_MEMBER_DIALOG_SELECTOR
            GroupBoxOptions.Text = My.Resources.CubePlayerLocalization.Z0071_MEMBER_DIALOG_SELECTOR_CALCULATION_TYPE
            RBMdx.Text = My.Resources.CubePlayerLocalization.Z0071_MEMBER_DIALOG_SELECTOR_MDX
            RBSimple.Text = My.Resources.CubePlayerLocalization.Z0071_MEMBER_DIALOG_SELECTOR_SIMPLE
            RBMath.Text = My.Resources.CubePlayerLocalization.Z0071_MEMBER_DIALOG_SELECTOR_MATH
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ' For example, "range_member" hides Simple, while "SetOrRange" also relabels the MDX
            ' and Math choices as set and range. Any other value shows all three choices.
            Select Case mvarSender
                Case "range_member"
                    RBSimple.Visible = False
                Case "SetOrRange"
                    Text = My.Resources.CubePlayerLocalization.Z0074_SET_OR_RANGE
                    GroupBoxOptions.Text = My.Resources.CubePlayerLocalization.Z0074_SET_OR_RANGE
                    RBMdx.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_SET
                    RBMath.Text = "Range"
                    RBSimple.Visible = False
            End Select
        End Sub

        Public Sub SetButtonIcons()
            Try
                ' Any failure, such as missing images or a missing icon, is caught, and the
                ' buttons simply have no images.
                cmdOk.Image = ImageList16.Images(168)
                cmdCancel.Image = ImageList16.Images(169)
                Icon = CubePlayerIcon.GetCubePlayerIcon32
            Catch ex As Exception
            End Try
        End Sub

        Public ReadOnly Property DialogOk() As Boolean
            Get
                Return mvarDialogOk
            End Get
        End Property

        Public ReadOnly Property MDXeditor() As Boolean
            Get
                Return RBMdx.Checked
            End Get
        End Property

        ''' <summary>
        ''' In both restricted modes Simple is hidden and starts unchecked, so it stays False.
        ''' </summary>
        Public ReadOnly Property Simple() As Boolean
            Get
                Return RBSimple.Checked
            End Get
        End Property

        Public ReadOnly Property Math() As Boolean
            Get
                Return RBMath.Checked
            End Get
        End Property

    End Class
End Namespace
