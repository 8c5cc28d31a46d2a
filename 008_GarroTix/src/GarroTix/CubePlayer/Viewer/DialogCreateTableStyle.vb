' Collects a name and an optional description for a new table style, and sets a localized caption
' and title plus a header icon loaded from an embedded resource. The trimmed name and description
' are kept current by TextChanged handlers, which also enable OK only for a non-blank name. On OK,
' the name is looked up among the solution client's table styles, where confirming the overwrite
' prompt sets AllowOverwrite, and then screened for forbidden file-name characters before the
' dialog hides with mvarDialogOk True. Enter and Escape reuse the OK and Cancel handlers.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports System.Reflection  
Imports GarroTix.Common
Namespace GarroTix.CubePlayer.Viewer
Public Class DialogCreateTableStyle
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "private members"
    ''' <summary>
    ''' Trimmed text of the name box. It is also the key passed to the existing-item lookup.
    ''' </summary>
    Private mvarItemName As String
    Private mvarItemDescription As String
    ''' <summary>
    ''' Set only by a Yes answer in OnButtonOkClick, and reset at the start of each OK attempt.
    ''' </summary>
    Private mvarAllowOverwrite As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mvarItemName = ""
        mvarItemDescription = ""
        txtItemName.Select()
        ' Needed for the form-level KeyDown handler to see Enter and Escape while a text box has
        ' focus.
        Me.KeyPreview = True
        mvarAllowOverwrite = False
        UpdateButtonStatus()

        ' Runs before the Try block below, so it is not covered by that block's catch.
        PrepareHeaderIcons()



        ' Failures while applying localized strings, images or the main form's icon are ignored,
        ' and designer values remain.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CREATE_TABLE_STYLE_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CREATE_TABLE_STYLE_TITLE

            Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "methods override"
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        ' The form is hidden, not closed, so ItemName and the other properties stay readable
        ' afterwards.
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.HLP_70007, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Reset each time, so AllowOverwrite reflects only the answer given during this attempt.
        mvarAllowOverwrite = False

        ' Without a solution client OK exits quietly, leaving the dialog shown and mvarDialogOk
        ' unchanged.
        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub

        'Check if the item already exists
        If FormMain.MainForm.SolutionClient.TableStyles.CheckingExistingItem(mvarItemName) Then
            Dim tmpString As String
            tmpString = ""
            tmpString += "Item by this name already exists." + vbCrLf
            tmpString += "Do you want to overwrite?" + vbCrLf

            If MessageBox.Show(tmpString, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            mvarAllowOverwrite = True
        End If

        ' Even after the overwrite is confirmed, a name with a forbidden character still keeps the
        ' dialog open.
        If CheckItemName() = False Then Exit Sub

        mvarDialogOk = True
        Me.Hide()
    End Sub

#End Region
#Region "Private methods"
    ''' <summary>
    ''' IndexOfAny returns -1 when none of the nine listed characters appears. For example,
    ''' "Wide:Grey" returns 4 for ':', which triggers the warning and a False result.
    ''' </summary>
    Private Function CheckItemName() As Boolean
        Dim tmpString As String = Me.txtItemName.Text.Trim
        Dim invalidChars As Char() = New Char() _
        {"\"c, "/"c, ":"c, "*"c, "?"c, Chr(34), "<"c, ">"c, "|"c}
        Dim index As Integer
        index = tmpString.IndexOfAny(invalidChars)
        If index = -1 Then
            Return True
        Else
            MessageBox.Show("Invalid item name." & Chr(13) & _
            "Since item naming is strictly followed.Item cannot contain any of the following character." & Chr(13) & _
            "The invalid characters are: '\','/', ':', '*','?','" & Chr(34) & "','<','>',|" & "'", _
            "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
    End Function

    Private Sub UpdateButtonStatus()
        Dim statusCondition As Boolean
        statusCondition = Me.txtItemName.Text.Trim.Length > 0
        ' OK is enabled only when the trimmed name is non-empty. For example, "  A " gives length
        ' 1, so OK is enabled.
        ButtonOk.Enabled = statusCondition
    End Sub

    Private Sub PrepareHeaderIcons()
        Dim tmpIcon As System.Drawing.Icon
        Dim MyAssembly As Assembly
        Dim MyStream As System.IO.Stream


        ' Clear any items already in the ImageList control.
        ImageListHeader.Images.Clear()

        ' Set the format and size of the images.
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ' The ImageList size applies to every image in it, so the icon is shown at 32×32 with a
        ' 32-bit color depth.
        ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)

        ' Create a picture based on an Icon and add to the ImageList.
        MyAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Reads the icon embedded in this assembly under the manifest name "TableStyle.ico".
        MyStream = MyAssembly.GetManifestResourceStream("TableStyle.ico")
        Try
            tmpIcon = New System.Drawing.Icon(MyStream)

            AlphaImagelist.AddFromImage(tmpIcon, ImageListHeader)

            ' The icon is disposed once it has been handed to AlphaImagelist.AddFromImage.
            tmpIcon.Dispose()
        Finally
            ' The Finally block releases the resource stream even when building or adding the icon
            ' throws.
            If MyStream IsNot Nothing Then MyStream.Dispose()
        End Try

        ' The header shows the single image loaded above.
        PanelTop.Image = ImageListHeader.Images(0)

    End Sub

#End Region
    Public ReadOnly Property AllowOverwrite() As Boolean
        Get
            Return mvarAllowOverwrite
        End Get
    End Property

    Public ReadOnly Property ItemName() As String
        Get
            Return mvarItemName
        End Get
    End Property

    Public ReadOnly Property ItemDescription() As String
        Get
            Return mvarItemDescription
        End Get
    End Property


    Private Sub txtItemName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged
        ' Every edit refreshes the stored trimmed name and the OK button state.
        mvarItemName = Me.txtItemName.Text.Trim
        UpdateButtonStatus()

    End Sub

    Private Sub txtItemDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemDescription.TextChanged
        mvarItemDescription = Me.txtItemDescription.Text.Trim
    End Sub

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' A disabled OK also blocks Enter, so a blank name cannot slip through from the
                ' keyboard.
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

End Class
End Namespace
