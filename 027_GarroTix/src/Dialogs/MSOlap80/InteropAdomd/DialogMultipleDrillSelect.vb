' Shows a checkable list of items and lets the user confirm one or more of them. A caller fills
' the list through AddItem, shows the form, then reads the inherited mvarDialogOk flag and
' SelectedItems. The OK button is enabled only while at least one item is checked. It is recounted
' after every check change and every mouse release in the list. OK, Cancel and the Enter, Escape
' and F1 keys all go through the same overridden click handlers. OK and Cancel hide the form
' rather than close it, so the checked items can still be read afterwards.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports GarroTix.Connectors
Imports GarroTix.Common
Imports CubesPlayer

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogMultipleDrillSelect
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        ListViewControl.Items.Clear()
        ' The single column is stretched to the full list width. Columns(0) must already exist,
        ' because this line sits outside the Try and would throw from the constructor.
        ListViewControl.Columns(0).Width = ListViewControl.Width

        ' This also runs outside the Try, so a failure to load the embedded icon escapes the
        ' constructor.
        PrepareHeaderIcons()
        ' The form sees keys before the focused control does, which is what lets OnMeKeyDown
        ' handle Enter, Escape and F1 anywhere in the dialog.
        Me.KeyPreview = True

        ' Any localization failure is swallowed, leaving the captions set in the designer.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_MULTIPLE_DRILL_SELECT_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_MULTIPLE_DRILL_SELECT_TITLE
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception

        End Try
        InitColors()
    End Sub

    Public Sub InitColors()
        Try
            ' Select Case True runs the first Case whose type test holds. Is compares exact types,
            ' so a subclass of one of these renderers falls through to Case Else.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(Office2007Renderer.Black.Office2007Renderer)
                    MyBase.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(Office2007Renderer.Office2007Renderer)
                    MyBase.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(Office2007Renderer.Silver.Office2007Renderer)
                    MyBase.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    MyBase.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' The background ends up white on every path, including the Catch.
            Me.BackColor = Color.White


        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#Region "Handle Buttons"

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        ' Hiding keeps the list alive, so the caller can still read SelectedItems after the dialog
        ' returns.
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            ' Only "hr-HR" picks Croatian help. A culture with an empty name, a Nothing culture
            ' and any other culture all reach an English call.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case Is = "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DIALOG_MULTIPLE_DRILL_SELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case Is = ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DIALOG_MULTIPLE_DRILL_SELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select

            End If
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DIALOG_MULTIPLE_DRILL_SELECT, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' If CheckedItems is Nothing, nothing happens. With zero checked items the handler returns
        ' without setting the flag, so the dialog stays open.
        If (ListViewControl.CheckedItems Is Nothing) Then
        Else
            If ListViewControl.CheckedItems.Count <= 0 Then
                Exit Sub
            End If
            mvarDialogOk = True
            Me.Hide()
        End If
    End Sub

#End Region

#Region "Control Behavior"

    Private Sub ListViewControl_chks(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        Dim dummy As String = ""
        CheckList()

    End Sub

    ''' <summary>
    ''' The OK button's state is recounted after a mouse release in the list, as after every
    ''' check change.
    ''' </summary>
    Private Sub ListViewControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseUp
        ' CheckList re-enables the button whenever any item is checked, so disabling it first does
        ' not change the final state.
        ButtonOk.Enabled = False
        CheckList()
    End Sub

    ''' <summary>
    ''' All items are scanned rather than CheckedItems. For example, five items with two checked
    ''' give chkCount 2, which enables OK.
    ''' </summary>
    Private Sub CheckList()
        Dim chkCount As Integer = 0
        For Each item As ListViewItem In ListViewControl.Items
            If item.Checked Then
                chkCount += 1
            End If
        Next
        ButtonOk.Enabled = chkCount > 0
    End Sub

    ''' <summary>
    ''' Nothing is returned, not an empty collection, when no item is checked, so callers must test
    ''' for Nothing before iterating.
    ''' </summary>
    Public ReadOnly Property SelectedItems() As ListView.CheckedListViewItemCollection
        Get
            If ListViewControl.CheckedItems Is Nothing Then
                Return Nothing
            Else
                If ListViewControl.CheckedItems.Count <= 0 Then
                    Return Nothing
                Else
                    Return ListViewControl.CheckedItems
                End If
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Items are appended in call order. Only the constructor clears the list, so repeated calls
    ''' keep adding.
    ''' </summary>
    Public Sub AddItem(ByVal myItem As ListViewItem)
        ListViewControl.Items.Add(myItem)
    End Sub

    ''' <summary>
    ''' GetItemAt finds the item under the point, and the Bounds check confirms the point lies
    ''' inside it. Nothing is returned for empty space.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim item As ListViewItem = ListViewControl.GetItemAt(x, y)
        If item IsNot Nothing Then
            Dim hitPoint As New Point
            hitPoint.X = x
            hitPoint.Y = y
            Dim rect As Rectangle = item.Bounds
            If rect.Contains(hitPoint) Then
                Return item
            End If
        End If
        Return Nothing
    End Function

#Region "Handle Keys"

    Private Sub PrepareHeaderIcons()
        ImageListHeader.Images.Clear()
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ' The header images are 32 by 32 at 32-bit depth. PanelTop takes Images(0), so
        ' AddFromImage must add at least one image or that index throws.
        ImageListHeader.ImageSize = New Size(32, 32)

        Dim thisAssembly As System.Reflection.Assembly
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Using icoStream As System.IO.Stream = thisAssembly.GetManifestResourceStream("MultiDrillSelect.ico")
            Using mIcon As Icon = New Icon(icoStream)
                GarroTix.Common.AlphaImagelist.AddFromImage(mIcon, Me.ImageListHeader)
            End Using
        End Using
        PanelTop.Image = Me.ImageListHeader.Images(0)
    End Sub
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is ignored while OK is disabled, which keeps the keyboard path consistent
                ' with the button.
                If Not (ButtonOk.Enabled) Then Exit Sub
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                Me.OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' The constructor does not call this, so the button images appear only when a caller invokes
    ''' it. A failed lookup is swallowed and leaves the remaining images unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()


        Catch ex As Exception

        End Try

    End Sub
End Class

End Namespace
