' Asks the user for a name and, when it is accepted, builds a new function group tied to the query
' client passed in. The constructor stores the client and loads images and localized captions.
' Typing enables OK only while the trimmed name is non-empty. OK rejects names containing
' forbidden path characters, then checks the name case-insensitively against the client's existing
' groups before creating the group and setting the inherited mvarDialogOk flag. The caller reads
' QueryFunctionGroup after the dialog hides; it stays Nothing unless OK succeeded.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogFunctionGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' The client whose QueryFunctionGroups are checked for duplicates and which is handed to the
    ''' new group.
    ''' </summary>
    Private mvarQueryClient As AdomdInterop.QueryFunction.QueryClient
    ''' <summary>
    ''' Holds the result; set only on a successful OK.
    ''' </summary>
    Private mvarQueryFunctionGroup As AdomdInterop.QueryFunction.QueryFunctionGroup


    '==========================================================================================
    Public Sub New(ByRef MyQueryClient As QueryClient)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        txtItemName.Select()
        ' Lets the form see key presses before the focused text box, so the KeyDown handler below
        ' can map Enter and Escape.
        Me.KeyPreview = True

        mvarQueryClient = MyQueryClient
        mvarQueryFunctionGroup = Nothing

        ' Any failure while loading images or captions is swallowed, so the dialog still opens
        ' with its designer defaults.
        Try
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME

            Me.Icon = FormMain.MainForm.Icon
        Catch Err As Exception
        End Try

    End Sub

    '==========================================================================================
    Public ReadOnly Property ItemName() As String
        Get
            ' Trimmed, so "  Sales " yields "Sales"; every check and the new group's names use
            ' this trimmed value.
            Return txtItemName.Text.Trim
        End Get
    End Property
    Public ReadOnly Property QueryClient() As AdomdInterop.QueryFunction.QueryClient
        Get
            Return mvarQueryClient
        End Get
    End Property
    Public ReadOnly Property QueryFunctionGroup() As AdomdInterop.QueryFunction.QueryFunctionGroup
        Get
            Return mvarQueryFunctionGroup
        End Get
    End Property
    '==========================================================================================
#Region "Event Map Of Controls"

#End Region
    '==========================================================================================
    Private Sub OnTextBoxChanged(ByVal MySender As Object, ByVal e As EventArgs) Handles txtItemName.TextChanged
        UpdateButtonStatus()
    End Sub
    '==========================================================================================
    Private Sub UpdateButtonStatus()
        Dim flag As Boolean

        ' Whitespace-only text trims to length zero and keeps OK disabled.
        flag = (txtItemName.Text.Trim.Length > 0)
        ButtonOk.Enabled = flag
    End Sub
    '==========================================================================================
    Private Function CheckItemName() As Boolean
        Dim strName As String

        strName = txtItemName.Text.Trim
        ' IndexOfAny returns -1 only when none of the nine characters occur; "Q1/Q2" returns 2 and
        ' is rejected.
        If strName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            Return True
        Else
            MessageBox.Show("Invalid item name." + Chr(13) + _
                            "Since item naming is strictly followed." + _
                            "Item cannot contain any of the following character." + Chr(13) + _
                            "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
            Return False
        End If

    End Function
    '=======================================================================================
#Region "Manage close event"
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ' Cancel clears the flag but leaves any group from an earlier successful OK in place.
        mvarDialogOk = False
        Me.Hide()
    End Sub
    '=======================================================================================
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
    End Sub
    '=======================================================================================
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        Dim varGroup As AdomdInterop.QueryFunction.QueryFunctionGroup
        Dim msg As String = ""
        Dim mbexist As Boolean = False

        ' Repeats the empty check because this handler is also reached from the KeyDown handler.
        If ItemName = "" Then
            Return
        End If

        If Not CheckItemName() Then
            Return
        End If

        ' A missing client or group list ends the click silently: no message, no group, and the
        ' dialog stays open.
        If QueryClient Is Nothing Then
            Return
        End If
        If QueryClient.QueryFunctionGroups Is Nothing Then
            Return
        End If
        For Each varGroup In QueryClient.QueryFunctionGroups
            ' Both sides are upper-cased, so "sales" matches an existing "Sales"; the loop stops
            ' at the first match.
            If varGroup.Name.ToUpper.Equals(ItemName.ToUpper) Then
                mbexist = True
                Exit For
            End If
        Next varGroup

        If mbexist = True Then
            msg = "Group by this name " + vbNewLine
            msg += "'" + ItemName + "'" + vbNewLine
            msg += "already exists. " + vbNewLine
            MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' The trimmed name fills all three name arguments, and the group is typed as FUNCTION.
            mvarQueryFunctionGroup = New AdomdInterop.QueryFunction.QueryFunctionGroup(QueryClient, _
                            ItemName, ItemName, ItemName, AdomdInterop.QueryFunction.GroupTypeEnum.FUNCTION)
            mvarDialogOk = True

            ' Hide keeps the form instance alive, so QueryFunctionGroup and the flag remain
            ' readable afterwards.
            Me.Hide()
        End If
    End Sub
#End Region
    '===========================================================================================
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter does nothing while OK is disabled, matching what a click allows.
                If (Not ButtonOk.Enabled) Then
                    Return
                End If
                ' The sender is Nothing; the handler does not use it.
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

End Class
End Namespace
