' Offers two radio buttons in one table, so choosing one clears the other, and the single-panel
' choice starts checked. The caller reads ApplyToSiglePanel once the dialog closes with OK. The
' property only mirrors the radio state, so it reads True after a cancel as well.
Namespace GarroTix.Controls.MSOlap80.InteropAdomd

''' <summary>
''' Asks whether a change of a dashboard applies to the current panel only or to all its panels.
''' </summary>
Public Class DialogApplyAllPanels
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public ImageList16 As ImageList
    Public ImageList16Olap As ImageList
    Private ReadOnly RadioSinglePanel As New RadioButton With {.Text = "Apply to the current panel", .AutoSize = True, .Checked = True}
    Private ReadOnly RadioAllPanels As New RadioButton With {.Text = "Apply to all panels", .AutoSize = True}

    Public Sub New(ByVal MyCaption As String, ByVal MyDescription As String)
        MyBase.New()
        ' A null or empty caption falls back to "Apply".
        Me.Text = If(String.IsNullOrEmpty(MyCaption), "Apply", MyCaption)
        Dim table As TableLayoutPanel = GarroTix.CubePlayer.Viewer.CreateFieldTable(Me)
        If Not String.IsNullOrEmpty(MyDescription) Then GarroTix.CubePlayer.Viewer.AddField(table, "", New Label With {.Text = MyDescription, .AutoSize = True})
        GarroTix.CubePlayer.Viewer.AddField(table, "", RadioSinglePanel)
        GarroTix.CubePlayer.Viewer.AddField(table, "", RadioAllPanels)
        ' OK is enabled from the start because one choice is always checked.
        ButtonOk.Enabled = True
    End Sub

    Public Sub SetButtonIcons()
        ' ImageList16 must be set before this call. If it is Nothing or too short, the exception
        ' is swallowed and the buttons keep no icon.
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property ApplyToSiglePanel() As Boolean
        Get
            Return RadioSinglePanel.Checked
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
