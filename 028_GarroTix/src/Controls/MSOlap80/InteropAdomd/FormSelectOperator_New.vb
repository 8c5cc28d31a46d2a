' Builds a small modal dialog that asks how several selected items are combined, and reports the
' choice through two string properties. The constructor's mode argument sets the captions of the
' three radio buttons, and a read-only flag keeps that mode fixed for the form's lifetime. OK and
' Cancel only record a flag and hide the form, so the caller can still read DialogOk,
' MojMemberName and MojFormat afterwards. SetButtonIcons is a separate call the caller makes once
' ImageList16 holds images.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Asks how several selected designer items are joined into one member or set. MojMemberName
    ''' is the function the joined items go into ("Aggregate(" or nothing), and MojFormat the text
    ''' put after each item; the builders drop the last three characters and a "|" becomes a line
    ''' break. Members join with + (Plus), - (Minus) or Aggregate; opened as "SET", items join as a
    ''' plain set, a Union (+) or an Except (-). Like FormSelectLag it hides on OK or Cancel.
    ''' </summary>
    Public Class FormSelectOperator_New
        Inherits System.Windows.Forms.Form

        Public WithEvents ImageList16 As New ImageList
        Public WithEvents ImageList16Olap As New ImageList
        Private mvarDialogOk As Boolean
        ''' <summary>
        ''' Fixed in the constructor; both MojMemberName and MojFormat branch on it, so the same
        ''' radio button means a different operator in each mode.
        ''' </summary>
        Private ReadOnly mvarIsSet As Boolean
        Private ReadOnly GroupBoxOptions As New GroupBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' Starting checked guarantees one option is always selected, so MojFormat never has to
        ''' handle "nothing chosen".
        ''' </summary>
        Private ReadOnly RBFirst As New RadioButton With {.AutoSize = True, .Checked = True}
        Private ReadOnly RBSecond As New RadioButton With {.AutoSize = True}
        Private ReadOnly RBThird As New RadioButton With {.AutoSize = True}
        Private ReadOnly cmdOk As New Button
        Private ReadOnly cmdCancel As New Button

        Public Sub New(Optional ByVal TkoMeZvao As String = "", Optional ByVal memberName As String = "")
            MyBase.New()
            ' Only an argument equal to "SET" turns on set mode; the default empty string leaves
            ' the member operators.
            mvarIsSet = TkoMeZvao = "SET"
            Dim MyOptions As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
            MyOptions.Controls.AddRange(New Control() {RBFirst, RBSecond, RBThird})
            GroupBoxOptions.Controls.Add(MyOptions)
            Dim MyButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            MyButtons.Controls.AddRange(New Control() {cmdCancel, cmdOk})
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
            ' Both buttons go through Finish instead of closing the form, so the form object and
            ' its selection survive after it is dismissed.
            AddHandler cmdOk.Click, Sub() Finish(True)
            AddHandler cmdCancel.Click, Sub() Finish(False)
            Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR
            GroupBoxOptions.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_1
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            If mvarIsSet Then
                RBFirst.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Set
                RBSecond.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Union
                RBThird.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Except
            Else
                RBFirst.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Plus
                RBSecond.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Minus
                RBThird.Text = My.Resources.CubePlayerLocalization.Z0046_OPERATOR_Aggregate
            End If
        End Sub

        ''' <summary>
        ''' Hiding rather than closing keeps the controls alive for the property reads; a caller
        ''' that reuses the form sees the last flag until the next click.
        ''' </summary>
        Private Sub Finish(ByVal MyOk As Boolean)
            mvarDialogOk = MyOk
            Hide()
        End Sub

        ''' <summary>
        ''' Images 168 and 169 must exist in ImageList16; any exception is caught and ignored, so a
        ''' shorter list simply leaves the buttons and form without icons.
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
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

        Public ReadOnly Property MojMemberName() As String
            Get
                ' Aggregate is the only choice that needs a wrapping function; Plus, Minus and
                ' every set option return an empty string.
                If Not mvarIsSet AndAlso RBThird.Checked Then Return "Aggregate("
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' In set mode RBFirst falls through to ", |", RBSecond gives " + |", RBThird " - |". In
        ''' member mode RBFirst gives " + |", RBSecond " - |", and Aggregate falls through to ", |",
        ''' so the items become comma-separated arguments inside "Aggregate(".
        ''' </summary>
        Public ReadOnly Property MojFormat() As String
            Get
                If mvarIsSet Then
                    If RBSecond.Checked Then Return " + |"
                    If RBThird.Checked Then Return " - |"
                    Return ", |"
                End If
                If RBFirst.Checked Then Return " + |"
                If RBSecond.Checked Then Return " - |"
                Return ", |"
            End Get
        End Property

    End Class
End Namespace
