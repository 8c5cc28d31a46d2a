' Shows the measures of a query as a checkable list and lets the user pick exactly two of them,
' which are returned through Measure1 and Measure2 when DialogOk is True. The list is filled on
' the first Activated event, not in the constructors, from the QueryMeasures given to the second
' constructor, and each row's Tag holds its QueryMeasure. The ItemChecked handler keeps
' mvarSelectedItemsArrayList in step with the checked rows, while mvarFirstPass silences that
' handler during bulk changes. Toolbar buttons reorder rows, check or uncheck all rows, or open a
' set editor for the checked measures, and UpdateButtonStatus and UpdateButtonStatus1 decide which
' controls are enabled.
Option Explicit On
Option Strict On

Imports System.Windows.Forms.VisualStyles
Imports GarroTix.Constants
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Strings
Imports GarroTix.CubesPlayerResizeBar
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeGraphMeasures
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Private Members"

    Private mvarHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    ''' <summary>
    ''' Row last clicked or moved. The button-state methods reselect it and use its Index to enable
    ''' Move Up and Move Down.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    Private mvarDialogOk As Boolean
    Private mvarMdxCommand As String
    ''' <summary>
    ''' While True, OnListViewControlItemChecked returns at once and UpdateButtonStatus counts no
    ''' checked rows. Bulk check or uncheck code sets it so that it can fill or empty
    ''' mvarSelectedItemsArrayList itself.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' Source for MdxCommand. Entries are matched by their exact runtime type, and entries of any
    ''' other type are skipped.
    ''' </summary>
    Private mvarArrayList As New ArrayList()
    ''' <summary>
    ''' Collection passed to the first constructor. ClearSourceMembers empties it when the dialog
    ''' closes through OK or Cancel.
    ''' </summary>
    Private mvarMembers As Connectors.MSOlap80.AdomdInterop.Server.Members
    ''' <summary>
    ''' Starts True so that the first Activated event fills the list exactly once.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Tags of the checked rows, in the order they were checked, with no duplicates. OnButtonOk
    ''' requires exactly two entries, and OnTSSave builds the set from them.
    ''' </summary>
    Private mvarSelectedItemsArrayList As New ArrayList()
    Private mvarQmeasuresDialogDT As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures

    ''' <summary>
    ''' Holds the first and second checked rows, in list order, as read by OnButtonOk.
    ''' </summary>
    Private QM1 As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
    Private QM2 As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

#End Region ' Private Members

#Region "Constructors"

    Public Sub New(ByRef MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.Server.Members)
        InitializeComponent()
        ' KeyPreview sends keys to OnMeKeyDown before the focused control sees them, so Enter,
        ' Escape and F1 work anywhere in the dialog.
        KeyPreview = True
        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarMembers = MyMembers
        mvarPrepare = True

        ' Only a hierarchy that is not a Measure dimension is sorted alphabetically. Otherwise the
        ' list keeps the order in which rows are added.
        If (MyHeirarchy.DimensionType <> Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.Measure) Then
            ListViewControl.Sorting = SortOrder.Ascending
        End If

        ' If a localized resource lookup fails, the exception is swallowed and the captions set by
        ' the designer remain.
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception
        End Try

        InitColors()

    End Sub

    Public Sub InitColors()

        Try

            Dim rColor As System.Drawing.Color

            '''''''''''''
            'Ribbon
            '''''''''''''
            Dim rTypeChecker As Boolean = True
            ' Comparing True with the type test is the same as using the test directly. Only an
            ' exact renderer type matches, and any other renderer falls through to blue.
            If (rTypeChecker = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf (rTypeChecker = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = System.Drawing.Color.White

            ElseIf (rTypeChecker = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                'default is blue
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If

            ' The background ends up white on every path, including the Catch below.
            Me.BackColor = System.Drawing.Color.White

        Catch ex As Exception
            Me.BackColor = System.Drawing.Color.White

        End Try

    End Sub

    ''' <summary>
    ''' Used to choose a pair of measures. Sorting None keeps the rows in the order of the QMeasures
    ''' collection, so MoveUpDown can reorder them freely.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByRef QMeasures As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures)
        InitializeComponent()
        KeyPreview = True
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarHeirarchy = MyHeirarchy
        mvarQmeasuresDialogDT = QMeasures
        mvarPrepare = True
        ListViewControl.Sorting = SortOrder.None
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception
        End Try

        InitColors()

    End Sub

#End Region  ' Constructors

#Region "Properties"

    ''' <summary>
    ''' Set by OnButtonOk to the first checked row, in list order rather than in check order.
    ''' </summary>
    Public Property Measure1() As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Get

            Return QM1

        End Get
        Set(ByVal value As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            QM1 = value
        End Set
    End Property

    ''' <summary>
    ''' Set by OnButtonOk to the second checked row. It is left unchanged when fewer than two rows
    ''' are checked.
    ''' </summary>
    Public Property Measure2() As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Get

            Return QM2

        End Get
        Set(ByVal value As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            QM2 = value
        End Set
    End Property


#End Region  ' Properties

#Region "Private Methods"

    ''' <summary>
    ''' Runs from the first Activated event. The Exit Try paths for a missing or empty measure
    ''' collection still reach UpdateButtonStatus and still restore the cursor.
    ''' </summary>
    Private Sub InitailiseControlState()

        Cursor = Cursors.WaitCursor
        mvarFirstPass = True

        Try
            If (mvarQmeasuresDialogDT Is Nothing) Then Exit Try
            If (mvarQmeasuresDialogDT.Count <= 0) Then Exit Try
            ' Appends the count to the caption. For example, a caption "Measures" with 5 measures
            ' becomes "Measures ( 5 Members)". The mvarPrepare guard keeps this from being
            ' appended twice.
            Me.Text = Me.Text & " ( " & mvarQmeasuresDialogDT.Count.ToString & " Members)"
            ListViewControl.SmallImageList = ImageList16Olap
            Dim j As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Dim hx As ListViewItem
            For Each j In mvarQmeasuresDialogDT

                hx = ListViewControl.Items.Add(j.MeasureCaption)
                hx.ImageIndex = 30
                hx.ImageIndex = 31
                ' OnButtonOk and OnTSSave cast this Tag back to QueryMeasure.
                hx.Tag = j
            Next
        Catch Ex As Exception

        End Try

        UpdateButtonStatus()
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Every control is disabled first and then enabled again from the current state. After an Exit
    ''' Try, everything stays disabled.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        Try
            TSCreateSet.Enabled = False
            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False
            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False
            ButtonOk.Enabled = False

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            TSCheckAll.Enabled = ListViewControl.Items.Count > 0
            TSUncheckAll.Enabled = ListViewControl.Items.Count > 0

            Dim SelectedItems As Integer = 0

            ' The loop stops at the first checked row, so SelectedItems is only ever 0 or 1. It
            ' records whether any row is checked, not how many. On the first pass it stays 0, so
            ' OK starts disabled.
            If Not (mvarFirstPass) Then
                Dim j As ListViewItem
                For Each j In ListViewControl.Items
                    If j.Checked Then
                        SelectedItems += 1
                        Exit For
                    End If
                Next
            End If

            mvarFirstPass = False

            ButtonOk.Enabled = (SelectedItems > 0)
            ' A set can be created only when some row is checked and the hierarchy is not a
            ' measure hierarchy.
            TSCreateSet.Enabled = (SelectedItems > 0) AndAlso (Not Heirarchy.IsMeasureHierarchy)

            If (Not mvarSelectedListItem Is Nothing) Then
                If (ListViewControl.Items.Count > 1) Then
                    TSMoveUp.Enabled = mvarSelectedListItem.Index > 0
                    TSMoveDown.Enabled = mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1)
                End If
                ' Clearing and reselecting keeps the remembered row as the only highlighted one
                ' after a move or a bulk change.
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If

        Catch Ex As Exception
        End Try

    End Sub

    Private Sub MoveUpDown(ByVal MoveUp As Boolean)

        Dim CurrentItem As Object
        Dim CurrentIndex As Integer
        Dim NewIndex As Integer = 0

        ' Sorting is turned off so the reinserted row stays at NewIndex instead of being placed by
        ' sort order. Once this runs, the list stays unsorted.
        ListViewControl.Sorting = SortOrder.None
        mvarSelectedListItem = Nothing

        If ListViewControl.SelectedItems.Count = 1 Then
            ' The item is cloned, removed, and the clone is reinserted. The first row moved up and
            ' the last row moved down stay where they are.
            CurrentItem = ListViewControl.SelectedItems(0).Clone
            CurrentIndex = ListViewControl.SelectedItems(0).Index
            ListViewControl.BeginUpdate()
            ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
            If MoveUp Then
                NewIndex = System.Math.Max(CurrentIndex - 1, 0)
                ListViewControl.Items.Insert(NewIndex, CType(CurrentItem, ListViewItem))
            Else
                NewIndex = System.Math.Min(CurrentIndex + 1, ListViewControl.Items.Count)
                ListViewControl.Items.Insert(NewIndex, CType(CurrentItem, ListViewItem))
            End If
            ' With no single selected row, NewIndex stays 0. The code below then selects row 0 and
            ' remembers it, so the list must not be empty when this is called.
            ListViewControl.Items(NewIndex).Selected = True
            ListViewControl.EndUpdate()
        End If

        ListViewControl.Items(NewIndex).Selected = True
        mvarSelectedListItem = ListViewControl.Items(NewIndex)
        mvarSelectedListItem.Selected = True

        ' UpdateButtonStatus1 runs last and enables OK because a row is now selected, whatever the
        ' checked state.
        UpdateButtonStatus()
        UpdateButtonStatus1()
    End Sub

#End Region  ' Private Methods

#Region "Public Object Properties"

    Public ReadOnly Property Heirarchy() As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    Public ReadOnly Property Cube() As Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return mvarHeirarchy.Cube
        End Get
    End Property

    ''' <summary>
    ''' The text is built once, as a comma-separated list, and cached in mvarMdxCommand. Later calls
    ''' return the cache and do not rebuild it. While the result is empty, it is rebuilt on each
    ''' call.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get

            Dim oMember As Connectors.MSOlap80.AdomdInterop.Server.Member
            Dim oObj As Object
            Dim oUpdateMeasureCommand As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Dim oMeasureHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

            If (mvarMdxCommand Is Nothing) Then mvarMdxCommand = ""
            If (mvarMdxCommand = "") Then
                If (mvarArrayList Is Nothing) Then Return mvarMdxCommand
                If (mvarArrayList.Count <= 0) Then Return mvarMdxCommand

                For Each oObj In mvarArrayList
                    ' Measures and hierarchies contribute UniqueNameDrillThrough, strings are
                    ' added as they are, and members contribute UniqueName. For example, a string
                    ' "X" followed by a member with UniqueName "Y" gives "X,Y".
                    If (oObj.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)) Then
                        oUpdateMeasureCommand = CType(oObj, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        If (mvarMdxCommand <> "") Then mvarMdxCommand = mvarMdxCommand & ","
                        mvarMdxCommand = mvarMdxCommand & oUpdateMeasureCommand.UniqueNameDrillThrough
                    ElseIf (oObj.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then
                        oMeasureHeirarchy = CType(oObj, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        If (mvarMdxCommand <> "") Then mvarMdxCommand = mvarMdxCommand & ","
                        mvarMdxCommand = mvarMdxCommand & oMeasureHeirarchy.UniqueNameDrillThrough
                    ElseIf (oObj.GetType Is GetType(String)) Then
                        Dim oMemberExpression As String = ""
                        oMemberExpression = CStr(oObj)
                        If (mvarMdxCommand <> "") Then mvarMdxCommand = mvarMdxCommand & ","
                        mvarMdxCommand = mvarMdxCommand & oMemberExpression
                    ElseIf (oObj.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                        oMember = CType(oObj, Connectors.MSOlap80.AdomdInterop.Server.Member)
                        If (mvarMdxCommand <> "") Then mvarMdxCommand = mvarMdxCommand & ","
                        mvarMdxCommand = mvarMdxCommand & oMember.UniqueName
                    End If
                Next
            End If

            Return mvarMdxCommand

        End Get

    End Property
#End Region  ' Public Object Properties

    ''' <summary>
    ''' Returns the same list that the check handlers update. The getter recreates an empty list if
    ''' it was set to Nothing, and setting it replaces the list those handlers write to.
    ''' </summary>
    Public Property Members() As ArrayList
        Get
            If (mvarSelectedItemsArrayList Is Nothing) Then mvarSelectedItemsArrayList = New ArrayList()
            Return mvarSelectedItemsArrayList
        End Get
        Set(ByVal Value As ArrayList)
            mvarSelectedItemsArrayList = Value
        End Set
    End Property

#Region "Public Properties"

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Public Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal value As String)
            mvarWithMemberExpression = value
        End Set
    End Property

#End Region  ' Public Properties

#Region "Listview Control - Event Handlers"

    ''' <summary>
    ''' Adds the row's Tag to mvarSelectedItemsArrayList on check and removes it on uncheck. The
    ''' Contains tests keep each Tag in the list at most once.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        If (mvarFirstPass = True) Then
            Exit Sub
        End If

        mvarSelectedListItem = Nothing
        If Not e.Item Is Nothing Then mvarSelectedListItem = e.Item
        Try

            If Not (mvarSelectedItemsArrayList Is Nothing) Then
                If mvarSelectedItemsArrayList.Count > -1 Then
                    'when a item is checked...store in the array list
                    'when his item is uncheked, remove from the arraylist

                    If mvarSelectedListItem.Checked = True Then
                        If (mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) = False) Then
                            mvarSelectedItemsArrayList.Add(mvarSelectedListItem.Tag)
                        End If
                    Else
                        If (mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) = True) Then
                            mvarSelectedItemsArrayList.Remove(mvarSelectedListItem.Tag)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Column 0 is kept at 95% of the control width. For example, 400 pixels gives
            ' CInt(380.0) = 380.
            ListViewControl.Columns(0).Width = CInt(ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown

        ' Move buttons are disabled before the hit test, so a click on empty space leaves them off
        ' and clears the remembered row.
        TSMoveUp.Enabled = False
        TSMoveDown.Enabled = False

        mvarSelectedListItem = Nothing

        If (ListViewControl.Items Is Nothing) Then Exit Sub
        If (ListViewControl.Items.Count <= 0) Then Exit Sub

        mvarSelectedListItem = NodeHitTest(e.X, e.Y)

        If (mvarSelectedListItem Is Nothing) Then Exit Sub
        If (mvarSelectedListItem.Tag Is Nothing) Then Exit Sub

        UpdateButtonStatus1()

    End Sub

    ''' <summary>
    ''' Unlike UpdateButtonStatus, this enables OK whenever a row is selected, without looking at
    ''' check marks, and it leaves Create Set disabled.
    ''' </summary>
    Private Sub UpdateButtonStatus1()
        'clone of original , but with additional condition on Select Item

        Try

            TSCreateSet.Enabled = False
            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False
            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False
            ButtonOk.Enabled = False

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            TSCheckAll.Enabled = ListViewControl.Items.Count > 0
            TSUncheckAll.Enabled = ListViewControl.Items.Count > 0

            Dim SelectedItems As Integer = 0

            If (mvarSelectedListItem Is Nothing) Then Exit Try

            'for measures, make sure only one can be selected
            SelectedItems = 1

            mvarFirstPass = False

            ButtonOk.Enabled = (SelectedItems > 0)

            If (Not mvarSelectedListItem Is Nothing) Then
                If (ListViewControl.Items.Count > 1) Then
                    TSMoveUp.Enabled = mvarSelectedListItem.Index > 0
                    TSMoveDown.Enabled = mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1)
                End If
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If

        Catch Ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' GetItemAt finds the row under the point, and the check against Bounds confirms that the
    ''' point lies inside that row's rectangle. Otherwise the method returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim rCoords As System.Drawing.Point

        Dim rResult As ListViewItem = ListViewControl.GetItemAt(x, y)
        If Not rResult Is Nothing Then
            rCoords = New System.Drawing.Point
            rCoords.X = x
            rCoords.Y = y
            Dim rRect As Rectangle = rResult.Bounds
            If rRect.Contains(rCoords) Then
                Return rResult
            End If
        End If
        Return Nothing
    End Function

#End Region  ' Listview Control - Event Handlers

#Region "Toolstrip Control - Event Handlers"

    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Try

            If (ListViewControl.Items Is Nothing) Then Exit Sub
            If (ListViewControl.Items.Count <= 0) Then Exit Sub

            ' With mvarFirstPass True, the ItemChecked handler ignores each j.Checked change, so
            ' the list is rebuilt here with one Tag per row in list order.
            mvarFirstPass = True
            mvarSelectedItemsArrayList.Clear()

            Dim j As ListViewItem
            For Each j In ListViewControl.Items
                j.Checked = True
                mvarSelectedItemsArrayList.Add(j.Tag)
            Next

            mvarFirstPass = False
        Catch Ex As Exception

        End Try
        ' Reset again outside the Try so that an exception cannot leave check events suppressed.
        ' UpdateButtonStatus then sees the checked rows and enables OK.
        mvarFirstPass = False
        UpdateButtonStatus()

    End Sub

    Private Sub OnTSMoveDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        MoveUpDown(False)
    End Sub

    Private Sub OnTSMoveUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        MoveUpDown(True)
    End Sub

    Private Sub OnTSSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click
        'create named set

        Dim mvarMemberNames As String = ""
        Try

            Dim oSetMdx As String
            Dim oStrings As CPStrings = New CPStrings()
            Dim oTempMemberNames As String = ""

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try


            ' Joins the MeasureName of each checked Tag, in check order, with ",|". For example, A
            ' then B gives "A,|B", which is wrapped below as "{|A,|B|}". A Tag that is not a
            ' QueryMeasure throws, and the Catch ends the handler.
            For i As Integer = 0 To mvarSelectedItemsArrayList.Count - 1
                If (mvarMemberNames <> "") Then mvarMemberNames = mvarMemberNames & ",|"
                mvarMemberNames = mvarMemberNames & CType(mvarSelectedItemsArrayList(i), Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName
            Next

            If (mvarMemberNames = "") Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            oTempMemberNames = "{|" + mvarMemberNames + "|}"

            oSetMdx = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(oTempMemberNames)

            Dim oLocalCalculatedSet As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing

            ' The set text is handed to the calculated set editor for this dialog's hierarchy.
            ' That editor is shown modally and disposed afterwards.
            Dim bForm As DialogCalculatedSetEditor = New DialogCalculatedSetEditor(Heirarchy, "Set", oSetMdx)
            bForm.ImageList16 = ImageList16
            bForm.ImageList16Olap = ImageList16Olap
            bForm.InitialiseControlState()
            bForm.ShowDialog()

            If Not bForm Is Nothing Then
                If (bForm.DialogOk = True) Then
                    oLocalCalculatedSet = bForm.LocalCalculatedSet

                End If
            End If

            bForm.Close()
            bForm.Dispose()

            bForm = Nothing

        Catch Ex As Exception
        End Try

    End Sub

    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Try

            If (ListViewControl.Items Is Nothing) Then Exit Sub
            If (ListViewControl.Items.Count <= 0) Then Exit Sub

            ' Suppresses the ItemChecked handler while every row is unchecked, because the
            ' selection list has already been cleared directly.
            mvarFirstPass = True
            mvarSelectedItemsArrayList.Clear()

            Dim j As ListViewItem
            For Each j In ListViewControl.Items
                j.Checked = False
            Next

        Catch Ex As Exception
        End Try
        mvarFirstPass = False
        UpdateButtonStatus()
    End Sub

#End Region  ' Toolstrip Control - Event Handlers


#Region "Button Control - Event Handlers"

    ''' <summary>
    ''' Hide, not Close, ends the dialog but keeps the form and its properties readable. DialogOk
    ''' False tells the caller to ignore Measure1 and Measure2.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            ClearSourceMembers()
            ClearSourceMeasures()
            mvarDialogOk = False
            Hide()
        Catch Ex As Exception
        End Try
    End Sub

    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If (Not My.Resources.CubePlayerLocalization.Culture Is Nothing) Then
                ' "hr-HR" opens the Croatian help. An empty culture name, any other culture, or no
                ' culture at all opens the English help.
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HelpDialogOrganizeSearchMembers, Connectors.MSOlap80.Constants.LanguageEnum.CROATIAN)
                        Exit Sub
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HelpDialogOrganizeSearchMembers, Connectors.MSOlap80.Constants.LanguageEnum.ENGLISH)
                        Exit Sub
                End Select
            End If

            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HelpDialogOrganizeSearchMembers, Connectors.MSOlap80.Constants.LanguageEnum.ENGLISH)

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enter also comes here through OnMeKeyDown, so the same two-measure rule applies to the
    ''' keyboard.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        If (ListViewControl.Items Is Nothing) Then Exit Sub
        If (ListViewControl.Items.Count <= 0) Then Exit Sub

        Dim ArrayCount As Integer = mvarSelectedItemsArrayList.Count
        Dim count As Integer = 0

        Try
            ' Measure1 and Measure2 are assigned from the checked rows before the count check
            ' below, so a rejected click still changes them.
            For Each mPair As ListViewItem In ListViewControl.Items
                If (mPair.Checked = True) Then
                    If (count = 0) Then
                        QM1 = CType(mPair.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        count += 1
                    Else
                        QM2 = CType(mPair.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        count += 1
                    End If
                End If
                If (count = 2) Then
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try


        ' Both branches show the same message and keep the dialog open, so only exactly two
        ' checked measures get past this point.
        If (mvarSelectedItemsArrayList.Count > 2) Then

            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0035_MEASURE_PAIR & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        End If

        If (mvarSelectedItemsArrayList.Count < 2) Then

            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0035_MEASURE_PAIR & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        End If

        ' The caller's Members collection is emptied on OK as well as on Cancel.
        ClearSourceMembers()

        mvarDialogOk = True
        Hide()
    End Sub

    Private Sub OnButtonOk_Back_Up(ByVal sender As Object, ByVal e As System.EventArgs)
        ClearSourceMembers()
        mvarDialogOk = True
        Hide()

    End Sub

#End Region  ' Button Control - Event Handlers

    Private Sub ClearSourceMembers()
        If Not mvarMembers Is Nothing Then
            ' Clearing the object itself empties the caller's collection, not just this form's
            ' reference to it. Setting it to Nothing makes later calls do nothing.
            mvarMembers.Clear()
            mvarMembers = Nothing
            Dim ix1 As Integer = 0
        End If
    End Sub

    Private Sub ClearSourceMeasures()
    End Sub

    ''' <summary>
    ''' Button images come from ImageList16 by ImageIndex constants. Any failure is ignored, so if
    ''' ImageList16 is not ready the buttons show no images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()

        Catch Ex As Exception
        End Try
    End Sub

    Private Sub DialogOrganizeSearchMembers_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires every time the form regains focus, for example after the set editor
        ' closes. Without this flag, rows and the caption count would be added again.
        If mvarPrepare = True Then
            mvarPrepare = False
            InitailiseControlState()
        End If
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape goes through OnButtonCancel, so closing by keyboard also clears the source
        ' members.
        If (e.KeyCode = Keys.Enter) Then
            OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf (e.KeyCode = Keys.Escape) Then
            OnButtonCancel(Nothing, EventArgs.Empty)
        ElseIf (e.KeyCode = Keys.F1) Then
            OnButtonHelp(Nothing, EventArgs.Empty)
        End If
    End Sub

End Class
End Namespace
