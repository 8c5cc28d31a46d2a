' A dialog that turns a numeric up-down value and a before/after radio choice into a signed count,
' which the caller reads through Index. OK and Cancel, or Enter and Escape, set DialogOk and hide
' the form, so the caller can read both properties after the dialog returns. SetButtonIcons fills
' the captions and icons, and it hides the period controls when the form was built with "Today".
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Public Class FormSelectLag
    ''' <summary>
    ''' Set only by the OK and Cancel handlers, so it stays False if the form is closed any other
    ''' way.
    ''' </summary>
    Dim mvarDialogOk As Boolean
    Dim Sender As String
    Dim MemName As String
    Public Sub New(Optional ByVal TkoMeZvao As String = "", Optional ByVal memberName As String = "")
        MyBase.New()
        InitializeComponent()
        Me.Sender = TkoMeZvao
        ' Lets the form's KeyDown handler see Enter and Escape before the focused control does.
        Me.KeyPreview = True
        Me.MemName = memberName
    End Sub
    Private Sub OnButtonOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        mvarDialogOk = True
        ' Hides rather than closes, so DialogOk and the controls behind Index are still readable.
        Me.Hide()
    End Sub
    Private Sub OnButtonCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case (e.KeyCode)
            Case Is = Keys.Enter
                ' Enter does nothing while OK is disabled, so the keyboard cannot get past that
                ' state.
                If Not cmdOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Is = Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Is = Keys.F1
        End Select
    End Sub

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return Me.mvarDialogOk
        End Get
    End Property
    Public ReadOnly Property Index() As Integer
        Get
            Dim vrazi As [Boolean] = True

            ' Select Case True takes the first radio button that is checked. For example, NUDIndex
            ' 3 gives 4 with Before, -4 with After, and 2 if neither is checked.
            Select Case vrazi
                Case RBBefore.Checked
                    Return Convert.ToInt32(Me.NUDIndex.Value + 1)
                Case RBAfter.Checked
                    Return Convert.ToInt32(Me.NUDIndex.Value + 1) * -1
                Case Else
                    Return 2
            End Select
        End Get
    End Property
    Public Sub SetButtonIcons()
        Try
            cmdOk.Image = ImageList16.Images(168)
            cmdCancel.Image = ImageList16.Images(169)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            LabelPeriods.Text = My.Resources.CubePlayerLocalization.LABEL_PERIODS
            LabelSelectedMemberAnd.Text = My.Resources.CubePlayerLocalization.Z0025_LABEL_PERIODS_AND
            LabelSelectedperiod.Text = My.Resources.CubePlayerLocalization.Z0025_SELECTED_MEMBER + "."
            GroupBoxOptions.Text = My.Resources.CubePlayerLocalization.LABEL_OPTIONS
            RBAfter.Text = My.Resources.CubePlayerLocalization.LABEL_AFTER
            RBBefore.Text = My.Resources.CubePlayerLocalization.LABEL_BEFORE
            ' Only the exact string "Today" hides the count and direction controls; Index still
            ' reads from them.
            If Me.Sender = "Today" Then
                LabelPeriods.Enabled = False
                GroupBoxOptions.Enabled = False
                LabelPeriods.Visible = False
                LabelPeriods.Visible = False
                GroupBoxOptions.Visible = False
                NUDIndex.Visible = False
            Else
                LabelPeriods.Enabled = True
                GroupBoxOptions.Enabled = True
                NUDIndex.Visible = True
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub FormSelectLag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub LabelMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
End Namespace
