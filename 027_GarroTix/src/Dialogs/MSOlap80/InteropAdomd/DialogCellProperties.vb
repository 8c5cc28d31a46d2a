' Collects which cell properties a query requests. The constructor builds one check box per entry
' of mvarPropertyNames and keys it by that name in mvarChecks. The cell_* properties read and
' write those boxes through Flag. The master box enables or disables the property boxes, and OK or
' Cancel records the outcome in mvarDialogOk before hiding the form, so callers can still read the
' state afterwards.
Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Chooses the CELL PROPERTIES a query asks for: one check box a property, and one that switches
''' the CELL PROPERTIES clause on. The callers read the cell_* flags back after DialogOk.
''' </summary>
Public Class DialogCellProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order sets the top-to-bottom layout of the boxes. Each name is also a key that the cell_*
    ''' properties pass to Flag, so renaming an entry here means renaming the matching property's
    ''' key.
    ''' </summary>
    Private Shared ReadOnly mvarPropertyNames As String() = {"BACK_COLOR", "FORE_COLOR", "FONT_FLAGS", "FONT_SIZE", "VALUE", _
        "FORMAT_STRING", "FORMATTED_VALUE", "NON_EMPTY_BEHAVIOR", "CELL_ORDINAL", "SOLVE_ORDER", "CELL_EVALUATION_LIST"}
    ''' <summary>
    ''' Filled once in the constructor; a name missing from it makes Flag throw
    ''' KeyNotFoundException.
    ''' </summary>
    Private mvarChecks As New Dictionary(Of String, CheckBox)
    ''' <summary>
    ''' Set only by the two button handlers; a form closed any other way keeps the value from the
    ''' previous run.
    ''' </summary>
    Private mvarDialogOk As Boolean
    Friend WithEvents CheckBoxActive As New CheckBox
    Friend WithEvents ButtonOk As New Button
    Friend WithEvents ButtonCancel As New Button
    Public ImageList16 As ImageList
    Public ImageList16Olap As ImageList
    Public serverIs As String = "2005"
    Public IsItDesigner As Boolean = True

    Public Sub New(ByVal MyCaption As String, ByVal MyDescription As String)
        Me.Text = If(MyCaption <> "", MyCaption, "Cell Properties")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        ' Height is 60 + 22 * 11 + 40 = 342. The last box ends at 40 + 22 * 10 + 20 = 280, and the
        ' buttons sit at 342 - 34 = 308.
        Me.ClientSize = New Size(260, 60 + 22 * mvarPropertyNames.Length + 40)
        CheckBoxActive.Text = "CELL PROPERTIES"
        CheckBoxActive.SetBounds(12, 12, 230, 20)
        Controls.Add(CheckBoxActive)
        For i As Integer = 0 To mvarPropertyNames.Length - 1
            Dim myCheck As New CheckBox
            myCheck.Text = mvarPropertyNames(i)
            ' Indented under the master box and 22 pixels apart, which matches the height reserved
            ' above.
            myCheck.SetBounds(30, 40 + 22 * i, 210, 20)
            mvarChecks.Add(mvarPropertyNames(i), myCheck)
            Controls.Add(myCheck)
        Next
        ButtonOk.Text = "OK"
        ButtonOk.SetBounds(92, ClientSize.Height - 34, 75, 24)
        ButtonCancel.Text = "Cancel"
        ButtonCancel.SetBounds(173, ClientSize.Height - 34, 75, 24)
        Controls.Add(ButtonOk)
        Controls.Add(ButtonCancel)
        ' Enter and Esc trigger the same handlers as clicking, so they also set mvarDialogOk.
        Me.AcceptButton = ButtonOk
        Me.CancelButton = ButtonCancel
        ' The master box starts unchecked, so the property boxes open disabled until it is
        ' checked.
        UpdateChecks()
    End Sub

    ''' <summary>
    ''' ImageList16 must be assigned first. Any failure leaves the buttons without images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    ''' <summary>
    ''' Setting a new value raises CheckedChanged, so UpdateChecks re-enables or disables the
    ''' property boxes to match.
    ''' </summary>
    Public Property CellPropertiesActive() As Boolean
        Get
            Return CheckBoxActive.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBoxActive.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Reads a box even while it is disabled, so callers must check CellPropertiesActive to know
    ''' whether the flags apply.
    ''' </summary>
    Private Property Flag(ByVal MyName As String) As Boolean
        Get
            Return mvarChecks(MyName).Checked
        End Get
        Set(ByVal value As Boolean)
            mvarChecks(MyName).Checked = value
        End Set
    End Property
    Public Property cell_BACK_COLOR() As Boolean
        Get
            Return Flag("BACK_COLOR")
        End Get
        Set(ByVal value As Boolean)
            Flag("BACK_COLOR") = value
        End Set
    End Property
    Public Property cell_FORE_COLOR() As Boolean
        Get
            Return Flag("FORE_COLOR")
        End Get
        Set(ByVal value As Boolean)
            Flag("FORE_COLOR") = value
        End Set
    End Property
    Public Property cell_FONT_FLAGS() As Boolean
        Get
            Return Flag("FONT_FLAGS")
        End Get
        Set(ByVal value As Boolean)
            Flag("FONT_FLAGS") = value
        End Set
    End Property
    Public Property cell_FONT_SIZE() As Boolean
        Get
            Return Flag("FONT_SIZE")
        End Get
        Set(ByVal value As Boolean)
            Flag("FONT_SIZE") = value
        End Set
    End Property
    Public Property cell_VALUE() As Boolean
        Get
            Return Flag("VALUE")
        End Get
        Set(ByVal value As Boolean)
            Flag("VALUE") = value
        End Set
    End Property
    Public Property cell_FORMAT_STRING() As Boolean
        Get
            Return Flag("FORMAT_STRING")
        End Get
        Set(ByVal value As Boolean)
            Flag("FORMAT_STRING") = value
        End Set
    End Property
    Public Property cell_FORMATTED_VALUE() As Boolean
        Get
            Return Flag("FORMATTED_VALUE")
        End Get
        Set(ByVal value As Boolean)
            Flag("FORMATTED_VALUE") = value
        End Set
    End Property
    Public Property cell_NON_EMPTY_BEHAVIOR() As Boolean
        Get
            Return Flag("NON_EMPTY_BEHAVIOR")
        End Get
        Set(ByVal value As Boolean)
            Flag("NON_EMPTY_BEHAVIOR") = value
        End Set
    End Property
    Public Property cell_CELL_ORDINAL() As Boolean
        Get
            Return Flag("CELL_ORDINAL")
        End Get
        Set(ByVal value As Boolean)
            Flag("CELL_ORDINAL") = value
        End Set
    End Property
    Public Property cell_SOLVE_ORDER() As Boolean
        Get
            Return Flag("SOLVE_ORDER")
        End Get
        Set(ByVal value As Boolean)
            Flag("SOLVE_ORDER") = value
        End Set
    End Property
    Public Property cell_CELL_EVALUATION_LIST() As Boolean
        Get
            Return Flag("CELL_EVALUATION_LIST")
        End Get
        Set(ByVal value As Boolean)
            Flag("CELL_EVALUATION_LIST") = value
        End Set
    End Property

    ' The property boxes only count while the clause is switched on.
    Private Sub UpdateChecks() Handles CheckBoxActive.CheckedChanged
        For Each myCheck As CheckBox In mvarChecks.Values
            myCheck.Enabled = CheckBoxActive.Checked
        Next
    End Sub
    ''' <summary>
    ''' Hide instead of Close keeps the form and its check boxes alive for the caller to read. Under
    ''' ShowDialog, hiding also ends the modal loop.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        mvarDialogOk = True
        Hide()
    End Sub
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Hide()
    End Sub
End Class
End Namespace
