' Dialog that lets the user put a cube's hierarchies into a new order and returns their unique
' names in that order. The caller constructs it with a cube, fills it through
' InitailiseControlState with a CPStrings list of unique names, and can set button images with
' SetButtonIcons. The user reorders rows with the move buttons while selection changes repaint the
' chosen row and toggle those buttons. OK rebuilds the Heirarchies property from the on-screen row
' order, sets mvarDialogOk and hides the form, so the caller can then read Heirarchies from the
' same instance.
Option Explicit On 
Option Strict On

Imports GarroTix.Strings
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Public Class FormOrganizeDimensions
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    '
    ' my local storage variables
    '
    Private mvarCube As Cube
    ''' <summary>
    ''' Result list, created on first use by the Heirarchies property and refilled on each
    ''' successful OK.
    ''' </summary>
    Private mvarHeirarchies As CPStrings
    ''' <summary>
    ''' Item under the pointer at the last mouse press, or Nothing when the press missed every item.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    ''' <summary>
    ''' "R" selects the left/right and row captions and images; any other value, including the
    ''' default "C", selects the up/down and column ones.
    ''' </summary>
    Private MySource As String
    ''' <summary>
    ''' Row currently painted with highlight colours by ListViewControl_SelectedIndexChanged, so its
    ''' colours can be reset when the selection moves.
    ''' </summary>
    Private lastSelected As ListViewItem

    ''' <summary>
    ''' Captions are set inside a Try, so a failing resource lookup skips the remaining captions and
    ''' the icon, but InitColors still runs afterwards.
    ''' </summary>
    Public Sub New(ByRef MyCube As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, Optional ByVal MSource As String = "C")
        MyBase.New()

        InitializeComponent()


        mvarCube = MyCube
        mvarSelectedListItem = Nothing

        '
        ' activate KeyDown events
        '
        Me.KeyPreview = True

        '
        ' to further distinguish between Organise Columns and
        ' Organise Rows
        '
        MySource = MSource

        ' Only the caption text and images depend on MySource; list filling and the result logic
        ' are the same for both values.
        Try
            '
            ' control properties
            '
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            If (MySource = "R") Then
                ButtonMoveUp.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_LEFT
                ButtonMoveDown.Text = My.Resources.CubePlayerLocalization.Z0022_MOVE_RIGHT
                PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DIMENSIONS + " - " + My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW
            Else
                ButtonMoveUp.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_UP
                ButtonMoveDown.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DOWN
                PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_DIMENSIONS + " - " + My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN
            End If

            Me.Text = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_ORGANIZE

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception


        End Try

        InitColors()
    End Sub

    ''' <summary>
    ''' Picks the form style and panel colours by testing the exact type of the current
    ''' ToolStripManager renderer against five renderer classes; an unmatched renderer gets the blue
    ''' style.
    ''' </summary>
    Private Sub InitColors()
        Try

            Dim ThisVersion As Boolean = True
            ' Each branch compares True with the result of an exact-type test, so only a renderer
            ' of that very class matches, not a subclass.
            If ThisVersion = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf ThisVersion = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)

                Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf ThisVersion = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)

                Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf ThisVersion = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf ThisVersion = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If

            ' Runs after every branch and in the Catch as well, so the form background ends up
            ' white whichever style was picked.
            Me.BackColor = Color.White
           
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub
    ''' <summary>
    ''' Must be called after construction; items are added in the order of MyHeirarchies, and that
    ''' order is what OK returns unless the user moves rows.
    ''' </summary>
    Public Sub InitailiseControlState(ByVal MyHeirarchies As CPStrings)
        Dim MyDimCount As Integer
        Dim MyHier As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim MyLSI As ListViewItem
        Try
            ' OK is disabled first and re-enabled only at the end, so a Nothing or empty list, or
            ' an exception during the fill, leaves the dialog unable to accept.
            ButtonOk.Enabled = False
            ListViewControl.SmallImageList = ImageList16Olap
            ListViewControl.Items.Clear()

            If MyHeirarchies Is Nothing Then
                Exit Sub
            End If

            If MyHeirarchies.Count <= 0 Then
                Exit Sub
            End If

            For MyDimCount = 0 To MyHeirarchies.Count - 1
                MyHier = Nothing
                ' A name the cube cannot resolve returns Nothing and is skipped, so the list can
                ' end up shorter than the input.
                MyHier = mvarCube.HeirarchyFromUniqueName(MyHeirarchies(MyDimCount))
                If Not MyHier Is Nothing Then
                    MyLSI = Nothing

                    ' A hierarchy whose unique name differs from its dimension's gets an icon by
                    ' origin on an XMLA server, or a fixed icon otherwise; one matching its
                    ' dimension gets an icon by dimension kind.
                    If Not MyHier.Dimension.UniqueName = MyHier.UniqueName Then
                        If MyHier.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.adXmla Then
                            Select Case MyHier.HierarchyOrigin
                                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.adhiOriginAttribute
                                    ' The row text joins dimension and hierarchy names, e.g.
                                    ' dimension "Time" with hierarchy "Fiscal" shows
                                    ' "Time.Fiscal"; the Tag holds the Heirarchy object that OK
                                    ' reads back.
                                    MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 48)
                                    MyLSI.Tag = MyHier
                                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.adhiOriginUnnatural
                                    MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 47)
                                    MyLSI.Tag = MyHier
                                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.adhiOriginUserDefined
                                    MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 46)
                                    MyLSI.Tag = MyHier
                                Case Else
                                    MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 46)
                                    MyLSI.Tag = MyHier
                            End Select
                        Else
                            MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 11)
                            MyLSI.Tag = MyHier

                        End If
                    Else
                        Dim MyPos As Boolean = True

                        ' The tests run in order, so the first True flag among standard, time and
                        ' measure chooses the icon; if none is True the standard icon is used.
                        If MyPos = MyHier.Dimension.IsStandardDimension Then
                            MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 6)
                            MyLSI.Tag = MyHier
                        ElseIf MyPos = MyHier.Dimension.IsTimeDimension Then
                            MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 9)
                            MyLSI.Tag = MyHier
                        ElseIf MyPos = MyHier.Dimension.IsMeasureDimension Then
                            MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 10)
                            MyLSI.Tag = MyHier
                        Else
                            MyLSI = ListViewControl.Items.Add(MyHier.Dimension.Name & "." & MyHier.Name, 6)
                            MyLSI.Tag = MyHier
                        End If
                    End If

                End If
            Next

            ' With HideSelection on, the built-in highlight vanishes when the list loses focus;
            ' the colours painted in ListViewControl_SelectedIndexChanged keep the chosen row
            ' visible.
            ListViewControl.HideSelection = True

            If ListViewControl.Items.Count > 0 Then
                ' Selecting the first row raises SelectedIndexChanged, which paints it and sets
                ' the move buttons for that position.
                ListViewControl.Items(0).Selected = True
            End If

            ButtonOk.Enabled = (ListViewControl.Items.Count > 0)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Image indices and move-button images depend on MySource the same way the captions do;
    ''' failures are swallowed and leave the remaining images unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            If (MySource = "R") Then
                ButtonMoveUp.Image = ImageList16.Images(158)
                ButtonMoveDown.Image = ImageList16.Images(159)
            Else
                ButtonMoveUp.Image = ImageList16.Images(34)
                ButtonMoveDown.Image = ImageList16.Images(35)
            End If


            ButtonOk.ImageAlign = ContentAlignment.MiddleLeft
            ButtonCancel.ImageAlign = ContentAlignment.MiddleLeft

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Receives keys before the child controls because the constructor turns on KeyPreview; Enter
    ''' accepts only while OK is enabled.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub
    ''' <summary>
    ''' Never returns Nothing, since the list is created on first read.
    ''' </summary>
    Public ReadOnly Property Heirarchies() As CPStrings
        Get
            If mvarHeirarchies Is Nothing Then
                mvarHeirarchies = New CPStrings
            End If
            Return mvarHeirarchies
        End Get
    End Property
    ''' <summary>
    ''' Reads the list in its current on-screen order. Only tags whose exact type is
    ''' Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy count.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        ' An empty list leaves the dialog open and the previous Heirarchies untouched.
        If ListViewControl.Items.Count <= 0 Then Exit Sub

        ' Cleared before the rows are read, so an OK that finds no matching tags leaves
        ' Heirarchies empty while the dialog stays open.
        Heirarchies.Clear()

        Dim MyLSI As ListViewItem
        ' Items are read in their current on-screen order, e.g. rows "Time.Fiscal",
        ' "Product.Category" produce those two unique names in that order.
        For Each MyLSI In ListViewControl.Items
            If MyLSI.Tag IsNot Nothing Then
                If MyLSI.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                    Heirarchies.Add(DirectCast(MyLSI.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName)
                End If
            End If
        Next

        If Heirarchies.Count <= 0 Then
            Exit Sub
        End If
        mvarDialogOk = True
        ' Hides rather than closes, so the instance and its Heirarchies stay available to the
        ' caller.
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Sets the result to False and hides; Heirarchies keeps whatever the last successful OK
    ''' stored.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try

        Catch ex As Exception

        End Try
    End Sub
    Private Sub OnButtonMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveUp.Click
        MoveUpDown(True)
    End Sub
    Private Sub OnButtonMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveDown.Click
        MoveUpDown(False)
    End Sub
    ''' <summary>
    ''' Passes the list and the direction to Tools.ListItemMoveUpDown; True comes from the move-up
    ''' button and False from the move-down button.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        Call Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner.Tools.ListItemMoveUpDown(ListViewControl, MoveUp)
    End Sub
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the only column at 95 percent of the list width, e.g. 400 pixels gives 380;
            ' the Catch covers a list with no column yet.
            ListViewControl.Columns(0).Width = CInt(ListViewControl.Width * 0.95)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ' Both move buttons are disabled on every press; ToggleButtonState turns them back on when
        ' the selection changes.
        ButtonMoveUp.Enabled = False
        ButtonMoveDown.Enabled = False
        mvarSelectedListItem = Nothing

        If ListViewControl.Items Is Nothing Then
            Exit Sub
        End If
        If ListViewControl.Items.Count <= 0 Then Exit Sub

        mvarSelectedListItem = NodeHitTest(e.X, e.Y, ListViewControl)
        If Not mvarSelectedListItem Is Nothing Then
            If mvarSelectedListItem.Tag Is Nothing Then
                Exit Sub
            End If

            If Not mvarSelectedListItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Goes through the same checks as the OK button, so a double-click on a list with no usable
    ''' rows does not close the dialog.
    ''' </summary>
    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        OnButtonOkClick(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Returns the item at the point only when the point also lies inside that item's Bounds
    ''' rectangle; otherwise Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        Dim MyLVI As ListViewItem = MyListView.GetItemAt(x, y)

        If Not MyLVI Is Nothing Then
            Dim MyP As New Point
            MyP.X = x
            MyP.Y = y
            Dim MyR As Rectangle = MyLVI.Bounds
            If MyR.Contains(MyP) Then
                Return MyLVI
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Enables a move only when exactly one row is selected and it has room to move, e.g. with
    ''' three rows index 0 allows only down, index 2 only up, index 1 both.
    ''' </summary>
    Private Sub ToggleButtonState()
        Dim MoveUp As Boolean = False
        Dim MoveDown As Boolean = False

        If ListViewControl.SelectedItems.Count = 1 Then
            With ListViewControl.SelectedItems(0)
                MoveUp = (.Index > 0)
                MoveDown = (.Index < ListViewControl.Items.Count - 1)
            End With
        End If

        ButtonMoveUp.Enabled = MoveUp
        ButtonMoveDown.Enabled = MoveDown
    End Sub
    Private Sub ListViewControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.SelectedIndexChanged

        ' Restores the previous row's default colours only if it is still in the list, so a row
        ' removed since it was painted is ignored.
        If lastSelected IsNot Nothing Then
            If ListViewControl.Items.Contains(lastSelected) Then
                lastSelected.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
                lastSelected.BackColor = ListViewControl.BackColor
            End If
        End If

        ' Multiple or no selection clears lastSelected, so no row keeps the manual highlight.
        If ListViewControl.SelectedItems.Count = 1 Then
            lastSelected = ListViewControl.SelectedItems.Item(0)
            lastSelected.ForeColor = Color.FromKnownColor(KnownColor.HighlightText)
            lastSelected.BackColor = Color.FromKnownColor(KnownColor.Highlight)
        Else
            lastSelected = Nothing
        End If

        ToggleButtonState()

    End Sub

End Class
End Namespace
