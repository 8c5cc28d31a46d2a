' Edits a cube view's type, name and the dimensions and measures it includes, using a checkable
' tree built by a DimensionAllSource control. The CubeView constructor builds the tree, removes
' named set groups, reduces non-measure dimensions to single nodes, and pre-checks entries from
' the view's stored dimension names and measure unique names while mvarDoNotCheck suppresses
' propagation. Check changes then spread to children and ancestors, and a measure's state is
' copied to every other node with the same unique name. Apply validates the name, writes the tree
' state back into the CubeView, persists it with XmlUpdateView and invokes the callback. Closing
' with unsaved changes asks whether to apply first.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports My.Resources.CubePlayerLocalization

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class View

#Region "Variables"
    Private WithEvents mvarDimensionSource As DimensionAllSource
    Private mvarCubeView As CubeView
    Private mvarCallBack As CallBackProcedure
    Private mvarChanged As Boolean
    ''' <summary>
    ''' Re-entrancy guard: while True, AfterCheck skips parent and child propagation, so Checked
    ''' values set in code do not start new cascades.
    ''' </summary>
    Private mvarDoNotCheck As Boolean = False
    ''' <summary>
    ''' Set only around the copy in m_CheckMeasuresNode, so that copy's own AfterCheck does not
    ''' search the tree again.
    ''' </summary>
    Private mvarDoNotSerachMeasure As Boolean = False
    ''' <summary>
    ''' Scratch list refilled by m_GetMeasures during Apply, holding each checked measure once by
    ''' UniqueName.
    ''' </summary>
    Private mvarMeasures As New List(Of Measure)
#End Region

#Region "Accepessors"
    Public Property CubeView() As CubeView
        Get
            Return mvarCubeView
        End Get
        Set(ByVal Value As CubeView)
            mvarCubeView = Value
        End Set
    End Property

    Public Property CallBack() As CallBackProcedure
        Get
            Return mvarCallBack
        End Get
        Set(ByVal Value As CallBackProcedure)
            mvarCallBack = Value
        End Set
    End Property

    Public Delegate Sub CallBackProcedure(ByVal Form As View)

    ''' <summary>
    ''' The setter calls SetCtls, so the OK button always follows this flag.
    ''' </summary>
    Public Property Changed() As Boolean
        Get
            Return mvarChanged
        End Get
        Set(ByVal Value As Boolean)
            mvarChanged = Value
            SetCtls()
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        InitializeComponent()

        ' Any exception here is swallowed and stops the remaining text and image assignments.
        Try
            Me.Text = Z00133_CUBE_VIEW
            Me.PanelTop.PanelText = Z00133_CUBE_VIEW
            Me.TypeLabel.Text = Z00068_TYPE & ":"
            Me.NameLabel.Text = ELEMENT_NAME & ":"
            ' Items are added in enum order because SelectedIndex is read and written as a
            ' CubeViewTypeEnum value in the constructor and Apply.
            Me.TypeCtl.Items.Add(GetTypeName(CubeView.CubeViewTypeEnum.CubeCubeView))
            Me.TypeCtl.Items.Add(GetTypeName(CubeView.CubeViewTypeEnum.MeasureGroupCubeView))
            Me.TypeCtl.Items.Add(GetTypeName(CubeView.CubeViewTypeEnum.UserDefinedCubeView))
            Me.ButtonCancel.Text = ELEMENT_CANCEL
            Me.ButtonHelp.Text = ELEMENT_HELP
            Me.ButtonOk.Text = ELEMENT_ACCEPT
            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New(ByVal CubeView As CubeView)
        Me.New()

        mvarCubeView = CubeView
        mvarDimensionSource = New DimensionAllSource(mvarCubeView.Cube, DimensionSource.DisplayModeEnum.ObjectModel, DimensionSource.DisplayDepthEnum.MemberTree, True, False, True, False, False, False)
        Me.Controls.Add(mvarDimensionSource)
        mvarDimensionSource.Location = New System.Drawing.Point(8, 116)
        ' Keeps the same left and right margin and leaves 44 pixels below; for a 400x500 client
        ' area the size is 384x340 (500-116-44).
        mvarDimensionSource.Size = New System.Drawing.Size(Me.ClientSize.Width - mvarDimensionSource.Left * 2, Me.ClientSize.Height - mvarDimensionSource.Top - 44)
        mvarDimensionSource.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        mvarDimensionSource.TreeViewControl.CheckBoxes = True
        mvarDimensionSource.TreeViewControl.ImageList = ModuleMain.mainForm.ImageList16Olap
        mvarDimensionSource.ShowHeaders = False
        mvarDimensionSource.BorderStyle = BorderStyle.FixedSingle
        ' The tree content is taken from the cube's first cube view, not from the view being
        ' edited.
        mvarDimensionSource.AddCubeView(mvarCubeView.Cube.CubeViews.Item(0))

        AddHandler mvarDimensionSource.TreeViewControl.AfterCheck, AddressOf m_TreeviewNode_AfteCheck

        TypeCtl.SelectedIndex = CubeView.Type

        NameCtl.Text = CubeView.Name

        Dim AllChecked As Boolean = True

        ' Measures are still copied between nodes during this pass, because only
        ' mvarDoNotSerachMeasure blocks that.
        mvarDoNotCheck = True
        For Each Child As TreeNode In mvarDimensionSource.TreeViewControl.Nodes(0).Nodes
            If TypeOf Child.Tag Is NamedSetGroups Then
                Child.Remove()
            ElseIf TypeOf Child.Tag Is Dimensions Then
                Dim MeasuresParentChecked As Boolean = True
                For Each Dimension As TreeNode In Child.Nodes
                    If DirectCast(Dimension.Tag, Dimension).IsMeasureDimension Then
                        m_SetMeasures(Dimension)
                    Else
                        ' Non-measure dimensions lose their children, so they can only be selected
                        ' as a whole and are stored by Name.
                        Dimension.Nodes.Clear()
                        For Each tmpDimensionID As String In mvarCubeView.Dimenions
                            If DirectCast(Dimension.Tag, Dimension).Name = tmpDimensionID Then
                                Dimension.Checked = True
                            End If
                        Next
                    End If
                    ' A group node ends up checked only when all its dimensions are checked, and
                    ' the root only when all Dimensions groups are.
                    MeasuresParentChecked = MeasuresParentChecked And Dimension.Checked
                Next
                Child.Checked = MeasuresParentChecked
                AllChecked = AllChecked And MeasuresParentChecked
            End If
        Next
        mvarDimensionSource.TreeViewControl.Nodes(0).Checked = AllChecked
        mvarDoNotCheck = False
        ' Reset last, because setting the type, name and checks above raised change events that
        ' set the flag.
        Me.Changed = False
    End Sub
#End Region

    ''' <summary>
    ''' Any value other than the two listed ones maps to "User defined".
    ''' </summary>
    Public Shared Function GetTypeName(ByVal Type As CubeView.CubeViewTypeEnum) As String
        Select Case Type
            Case CubeView.CubeViewTypeEnum.CubeCubeView
                Return "Cube"
            Case CubeView.CubeViewTypeEnum.MeasureGroupCubeView
                Return "Measure Group"
            Case Else
                Return "User defined"
        End Select
    End Function

    ''' <summary>
    ''' The type combo is always disabled, and OK is enabled only while there are unapplied changes.
    ''' </summary>
    Public Sub SetCtls()
        TypeCtl.Enabled = False
        ButtonOk.Enabled = mvarChanged
    End Sub

    ''' <summary>
    ''' Throws with a localized message on a duplicate name (checked first) or an empty name, before
    ''' anything is written; callers show the message.
    ''' </summary>
    Public Sub Apply()
        For Each Item As CubeView In mvarCubeView.Cube.CubeViews
            If Item.Name = Me.NameCtl.Text And Item IsNot mvarCubeView Then
                Throw New Exception(Z00133_CUBE_VIEW_NAME_EXISTS)
            End If
        Next

        If Me.NameCtl.Text = "" Then
            Throw New Exception(Z00133_CUBE_VIEW_INCORRECT_NAME)
        End If

        ' A newly created view is added to the cube's collection before its fields are filled.
        If Not mvarCubeView.Cube.CubeViews.Contains(mvarCubeView) Then mvarCubeView.Cube.CubeViews.Add(mvarCubeView)

        mvarCubeView.Type = Me.TypeCtl.SelectedIndex
        mvarCubeView.Name = Me.NameCtl.Text

        ' Both stored lists are rebuilt from the tree rather than merged with their old contents.
        mvarCubeView.Dimenions.Clear()
        mvarCubeView.Measures.Clear()
        mvarMeasures.Clear()

        For Each Child As TreeNode In mvarDimensionSource.TreeViewControl.Nodes(0).Nodes
            If TypeOf Child.Tag Is Dimensions Then
                For Each Dimension As TreeNode In Child.Nodes
                    If DirectCast(Dimension.Tag, Dimension).IsMeasureDimension Then
                        m_GetMeasures(Dimension)
                    Else
                        If Dimension.Checked Then
                            mvarCubeView.Dimenions.Add(DirectCast(Dimension.Tag, Dimension).Name)
                        End If
                    End If
                Next
            End If
        Next
        For Each tmpMeasure As Measure In mvarMeasures
            mvarCubeView.Measures.Add(tmpMeasure.UniqueName)
        Next

        ' If persisting throws, the callback is skipped and Changed stays True, so the close
        ' prompt appears again.
        mvarCubeView.Cube.CubeViews.XmlUpdateView(mvarCubeView)

        If mvarCallBack IsNot Nothing Then mvarCallBack.Invoke(Me)
        Me.Changed = False
    End Sub

    ''' <summary>
    ''' Yes applies and cancels the close if Apply fails, No discards the changes, and Cancel keeps
    ''' the form open; the base handler runs in every case.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If mvarChanged Then
            Dim Res As DialogResult = MessageBox.Show(Z00133_SAVE_CHANGES_QUESTION, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If Res = Windows.Forms.DialogResult.Yes Then
                Try
                    Apply()

                Catch ex As Exception
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                End Try
            ElseIf (Res = Windows.Forms.DialogResult.No) Then
                Me.mvarChanged = False

            Else
                e.Cancel = True
            End If
        End If
        MyBase.OnFormClosing(e)
    End Sub

#Region "Controls"
    ''' <summary>
    ''' Handles both the type selection and the name text, so either edit marks the form as changed.
    ''' </summary>
    Private Sub TypeCtl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeCtl.SelectedIndexChanged, NameCtl.TextChanged
        Changed = True
    End Sub

    ''' <summary>
    ''' The form closes only after Apply succeeds; OnFormClosing then sees no changes and does not
    ''' prompt.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Apply()
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Handles every check change, including those made in code; the measure copy runs before the
    ''' mvarDoNotCheck test.
    ''' </summary>
    Private Sub m_TreeviewNode_AfteCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If Not mvarDoNotSerachMeasure Then
            If TypeOf (e.Node.Tag) Is Measure Then m_CheckMeasuresNode(e.Node, mvarDimensionSource.TreeViewControl.Nodes(0))
        End If
        If Not mvarDoNotCheck Then
            mvarDoNotCheck = True
            If e.Node.Checked Then
                ' Only user checks walk upward: each ancestor becomes checked when all its
                ' children are, and the walk stops at the first level that has an unchecked child.
                If e.Action = TreeViewAction.ByMouse Or e.Action = TreeViewAction.ByKeyboard Then
                    Dim CurrentNode As TreeNode = e.Node.Parent
                    Do While CurrentNode IsNot Nothing
                        Dim AllChecked As Boolean = True
                        For Each Item As TreeNode In CurrentNode.Nodes
                            If Not Item.Checked Then
                                AllChecked = False
                                Exit For
                            End If
                        Next
                        CurrentNode.Checked = AllChecked
                        If Not AllChecked Then Exit Do
                        CurrentNode = CurrentNode.Parent
                    Loop
                End If
            Else

                ' Unchecking clears every ancestor up to the root, whatever caused the change.
                Dim CurrentNode As TreeNode = e.Node

                Do While Not CurrentNode.Parent Is Nothing
                    CurrentNode.Parent.Checked = False
                    CurrentNode = CurrentNode.Parent
                Loop
            End If

            ' The guard is released before m_CheckChildren, so each child's own AfterCheck passes
            ' the state further down and the whole subtree follows.
            mvarDoNotCheck = False
            m_CheckChildren(e.Node)
        End If

        ' Also fires during construction; the constructor clears the flag afterward.
        Changed = True

    End Sub

    ''' <summary>
    ''' Depth-first search from Node that gives every other measure node with the same UniqueName
    ''' the check state of MeasureNode; it looks into non-measure nodes only.
    ''' </summary>
    Private Sub m_CheckMeasuresNode(ByVal MeasureNode As TreeNode, ByVal Node As TreeNode)
        For Each View As TreeNode In Node.Nodes
            If Not View Is MeasureNode Then
                If TypeOf View.Tag Is Measure Then
                    If DirectCast(View.Tag, Measure).UniqueName = DirectCast(MeasureNode.Tag, Measure).UniqueName Then
                        Me.mvarDoNotSerachMeasure = True
                        ' This node's AfterCheck still runs the normal parent and child
                        ' propagation if the guard is off.
                        View.Checked = MeasureNode.Checked
                        Me.mvarDoNotSerachMeasure = False
                    End If
                Else
                    m_CheckMeasuresNode(MeasureNode, View)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recursively checks measure nodes whose UniqueName is in the view's stored list, then checks
    ''' a folder node only if all its children are checked; a folder with no children counts as
    ''' checked.
    ''' </summary>
    Private Sub m_SetMeasures(ByVal Node As TreeNode)
        Dim AllChecked As Boolean = True
        For Each Measure As TreeNode In Node.Nodes
            If TypeOf Measure.Tag Is Measure Then
                For Each TmpItem As String In mvarCubeView.Measures
                    If DirectCast(Measure.Tag, Measure).UniqueName = TmpItem Then
                        Measure.Checked = True
                    End If
                Next
            Else
                m_SetMeasures(Measure)
            End If
            AllChecked = AllChecked And Measure.Checked
        Next
        Node.Checked = AllChecked
    End Sub

    ''' <summary>
    ''' Collects checked measure nodes from every level below Node and ignores the check state of
    ''' folder nodes; a measure shown under several folders is added once.
    ''' </summary>
    Private Sub m_GetMeasures(ByVal Node As TreeNode)
        For Each Measure As TreeNode In Node.Nodes
            If TypeOf Measure.Tag Is Measure Then

                Dim Parent As Measure = DirectCast(Measure.Tag, Measure)
                If Measure.Checked Then
                    Dim Added As Boolean = False
                    For Each Item As Measure In mvarMeasures
                        If Item.UniqueName = Parent.UniqueName Then
                            Added = True
                            Exit For
                        End If
                    Next
                    If Not Added Then mvarMeasures.Add(DirectCast(Measure.Tag, Measure))
                End If
            Else
                m_GetMeasures(Measure)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets only the direct children; deeper levels follow through their own AfterCheck events.
    ''' </summary>
    Private Sub m_CheckChildren(ByVal Node As TreeNode)
        For Each Item As TreeNode In Node.Nodes
            Item.Checked = Node.Checked
        Next
    End Sub

End Class
End Namespace
