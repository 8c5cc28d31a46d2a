' Asks the user how to resolve a copy conflict with an existing item, and reports the choice. The
' constructor fills every caption from localized resources and installs a default callback that
' only closes the form. Each of the three choice controls builds a CopyReplaceDialogResult holding
' its option and the state of the DoThisForAllCtl checkbox, stores it in DialogResult and passes
' it to the callback. Cancelling stores Unknown and closes without calling back. Callers set
' CallBack and RemainingConflicts before showing the form, then read the choice from the callback
' argument or from DialogResult.
Namespace GarroTix.Utility.Configuration.Forms
Public Class CopyReplaceDialog

    Public Delegate Sub CallbackProcedure(ByVal e As CopyReplaceDialogResult)
    Enum CopyReplaceEnum
        Unknown = 0
        Replace = 1
        DontCopy = 2
        KeepBothFiles = 3
        ''' <summary>
        ''' KeepBoth is an alias with the same value, 3, so either name compares equal.
        ''' </summary>
        KeepBoth = KeepBothFiles
    End Enum

    ''' <summary>
    ''' Carries the chosen option, whether to apply it to later conflicts, and the dialog that
    ''' produced it, so one callback can serve several dialogs.
    ''' </summary>
    Public Class CopyReplaceDialogResult
        Inherits EventArgs

        Sub New(ByVal Dialog As CopyReplaceDialog, ByVal Result As CopyReplaceEnum, ByVal DoThisForAll As Boolean)
            mvarDialog = Dialog
            mvarResult = Result
            mvarAll = DoThisForAll
        End Sub
        Private mvarDialog As CopyReplaceDialog
        Public Property Dialog() As CopyReplaceDialog
            Get
                Return mvarDialog
            End Get
            Set(ByVal value As CopyReplaceDialog)
                mvarDialog = value
            End Set
        End Property
        Private mvarResult As CopyReplaceEnum
        Public Property Result() As CopyReplaceEnum
            Get
                Return mvarResult
            End Get
            Set(ByVal value As CopyReplaceEnum)
                mvarResult = value
            End Set
        End Property
        Private mvarAll As Boolean
        Public Property DoThisForAll() As Boolean
            Get
                Return mvarAll
            End Get
            Set(ByVal value As Boolean)
                mvarAll = value
            End Set
        End Property
    End Class

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Without a caller-supplied callback, any choice just closes the form, and the caller then
        ' reads DialogResult.
        mvarCallback = AddressOf DefaultAction
        Me.Text = My.Resources.CubePlayerLocalization.Z00134_COPY_ITEM
        Me.Label1.Text = My.Resources.CubePlayerLocalization.Z00134_COPY_THERE_IS_ALREADY
        Me.Label2.Text = My.Resources.CubePlayerLocalization.Z00134_COPY_CLICK_ITEM_TO_KEEP
        Me.ReplaceCtl.Title = My.Resources.CubePlayerLocalization.Z00134_COPY_AND_REPLACE
        Me.ReplaceCtl.SubTitle = My.Resources.CubePlayerLocalization.Z00134_COPY_REPLACE_THE_FILE
        Me.DontCopyCtl.Title = My.Resources.CubePlayerLocalization.Z00134_COPY_DONT_COPY
        Me.DontCopyCtl.SubTitle = My.Resources.CubePlayerLocalization.Z00134_COPY_NO_FILES_WILL_BE_CHANGED
        Me.KeepBothFilesCtl.Title = My.Resources.CubePlayerLocalization.Z00134_COPY_BUT_KEEP_BOTH
        ' The placeholder in the renamed-file text is filled with an empty string here.
        Me.KeepBothFilesCtl.SubTitle = String.Format(My.Resources.CubePlayerLocalization.Z00134_COPY_FILE_WILL_BE_RENAMED, "")
    End Sub

    Dim mvarCallback As CallbackProcedure
    ''' <summary>
    ''' Setting a callback replaces the default close, so a custom callback must close the dialog
    ''' itself if it should go away. If this is set to Nothing, the choice controls do nothing and
    ''' DialogResult is not updated.
    ''' </summary>
    Public Overloads Property CallBack() As CallbackProcedure
        Get
            Return mvarCallback
        End Get
        Set(ByVal value As CallbackProcedure)
            mvarCallback = value
        End Set
    End Property

    ''' <summary>
    ''' The count includes the current conflict: 5 shows "next 4" and shows the checkbox, while 1 or
    ''' less hides it because no later conflicts remain.
    ''' </summary>
    Public WriteOnly Property RemainingConflicts() As Integer
        Set(ByVal value As Integer)
            DoThisForAllCtl.Text = String.Format(My.Resources.CubePlayerLocalization.Z00134_COPY_DO_THIS_FOR_NEXT_N_CONFLICTS, value - 1)
            DoThisForAllCtl.Visible = (value > 1)
        End Set
    End Property

    ''' <summary>
    ''' Starts as Unknown with DoThisForAll False, which is what a reader sees if the form closes
    ''' before any choice is made.
    ''' </summary>
    Dim mvarDialogResult As New CopyReplaceDialogResult(Me, CopyReplaceEnum.Unknown, False)
    Public ReadOnly Property DialogResult() As CopyReplaceDialogResult
        Get
            Return mvarDialogResult
        End Get
    End Property

    Private Sub DefaultAction(ByVal e As CopyReplaceDialogResult)
        Me.Close()
    End Sub

    Private Sub ReplaceCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplaceCtl.Click
        If Not mvarCallback Is Nothing Then
            mvarDialogResult = New CopyReplaceDialogResult(Me, CopyReplaceEnum.Replace, Me.DoThisForAllCtl.Checked)
            Me.mvarCallback.Invoke(mvarDialogResult)
        End If
    End Sub

    Private Sub DontCopyCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DontCopyCtl.Click
        If Not mvarCallback Is Nothing Then
            mvarDialogResult = New CopyReplaceDialogResult(Me, CopyReplaceEnum.DontCopy, Me.DoThisForAllCtl.Checked)
            Me.mvarCallback.Invoke(mvarDialogResult)
        End If
    End Sub

    Private Sub KeepBothFilesCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeepBothFilesCtl.Click
        If Not mvarCallback Is Nothing Then
            mvarDialogResult = New CopyReplaceDialogResult(Me, CopyReplaceEnum.KeepBothFiles, Me.DoThisForAllCtl.Checked)
            Me.mvarCallback.Invoke(mvarDialogResult)
        End If
    End Sub

    ''' <summary>
    ''' Records Unknown but keeps the checkbox state, and bypasses the callback, so a caller relying
    ''' only on the callback is not told about the cancel.
    ''' </summary>
    Private Sub CancelCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelCtl.Click
        mvarDialogResult = New CopyReplaceDialogResult(Me, CopyReplaceEnum.Unknown, Me.DoThisForAllCtl.Checked)
        Me.Close()
    End Sub
End Class
End Namespace
