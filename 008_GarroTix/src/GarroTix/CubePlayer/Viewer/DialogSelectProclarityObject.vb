' Shows a list of StructureEntry items as a checkable tree in a modal dialog and returns the
' entries the user left checked. The constructor stores the list and styles the form from the
' current ToolStripManager renderer. The Load handler then builds the tree, splitting each entry's
' Caption on "-[splitpoint]-" into a chain of nested nodes. After the dialog closes with OK,
' callers read SelectedObjects, which walks the tree and collects every checked node that carries
' an entry in its Tag.
Imports GarroTix.CP3.Lib.Compatibility.ProclarityFormatConverter
Imports CubesCommon

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogSelectProclarityObject
    Public Sub New(ByVal struktura As List(Of StructureEntry))
        Me.struktura = struktura

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Lets the form's KeyDown handler see Enter and Escape before the focused control does.
        KeyPreview = True

        ButtonOk.Enabled = True

        ' Sets the blue banner first; any failure here is swallowed, leaving the panel's default
        ' background.
        Try
            Dim _myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim _myStream As IO.Stream = _myAssembly.GetManifestResourceStream("Banner_Blue.bmp")
            Dim _bmp As New Bitmap(_myStream)
            If Not _bmp Is Nothing Then PanelTop.PanelBackgroundImage = _bmp
        Catch ex As Exception
        End Try

        Try
            If True Then
                ' Uses an exact type comparison, so a renderer derived from one of these classes
                ' falls through to the blue default.
                If System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                    Dim _myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim _myStream As IO.Stream = _myAssembly.GetManifestResourceStream("Banner_Black.bmp")
                    Dim _bmp As New Bitmap(_myStream)
                    If Not _bmp Is Nothing Then PanelTop.PanelBackgroundImage = _bmp
                ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                    Dim _myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim _myStream As IO.Stream = _myAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim _bmp As New Bitmap(_myStream)
                    If Not _bmp Is Nothing Then PanelTop.PanelBackgroundImage = _bmp
                ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                    Dim _myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim _myStream As IO.Stream = _myAssembly.GetManifestResourceStream("Banner_Silver.bmp")
                    Dim _bmp As New Bitmap(_myStream)
                    If Not _bmp Is Nothing Then PanelTop.PanelBackgroundImage = _bmp
                Else
                    Dim _myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim _myStream As IO.Stream = _myAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim _bmp As New Bitmap(_myStream)
                    If Not _bmp Is Nothing Then PanelTop.PanelBackgroundImage = _bmp
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            Text = "Proclarity bbk"
            ' TextName is still empty here, so the panel shows no text until MSource is assigned.
            PanelTop.PanelText = TextName
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Icon = FormMain.MainForm.Icon
            ' All of these steps share one Try, so an exception on any earlier line also skips
            ' SetEditionRestrictions.
            SetEditionRestrictions()
        Catch ex As Exception
        End Try

        InitColors()
    End Sub


    ''' <summary>
    ''' Maps the active renderer to a VisualStyle; every path, including the exception path, ends
    ''' with a white background.
    ''' </summary>
    Public Sub InitColors()
        Try
            If True Then
                If System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                    VisualStyle = VisualStyle.Office2007Black
                ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                    VisualStyle = VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                    VisualStyle = VisualStyle.Office2007Silver
                Else
                    VisualStyle = VisualStyle.Office2007Blue
                End If
            End If
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub


#Region " Members "
    Private struktura As List(Of StructureEntry)
    Public Source As String = ""
    Private TextName As String = ""
    ''' <summary>
    ''' Assigning stores the path and shows its last backslash-separated part without ".bbk". For
    ''' example, "C:\data\sales.bbk" gives TextName "sales.bbk" and the panel shows "sales". Writing
    ''' the public Source field directly skips this panel update.
    ''' </summary>
    Public Property MSource() As String
        Get
            Return Source
        End Get
        Set(ByVal value As String)
            Source = value
            Dim pathParts() As String = Split(Source, "\")
            ' Split always returns at least one element, even for an empty string, so this branch
            ' always runs.
            If pathParts.Length > 0 Then
                TextName = pathParts(pathParts.Length - 1)
                PanelTop.PanelText = TextName.Replace(".bbk", "")
            End If
        End Set
    End Property
#End Region


#Region " Edition "
    Private Sub SetEditionRestrictions()


        With Me
            If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Orion_Cube_Presntation Then
                Exit Sub
            End If
            If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Orion_Report_Presentation Then
            End If
        End With
    End Sub
#End Region

    Private Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub


    ''' <summary>
    ''' Enter acts like OK only while ButtonOk is enabled; Escape always cancels.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    Private Sub DialogSelectProclarityObject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitTree()
    End Sub


#Region " InitTree... "
    ''' <summary>
    ''' The "Proclarity" root must stay at index 0, because CreateNode and SelectedObjects both
    ''' start from Nodes(0). Any entry whose Type is not "folder" is treated as a page.
    ''' </summary>
    Private Sub InitTree()
        TreeView1.Nodes.Clear()
        TreeView1.BeginUpdate()
        TreeView1.CheckBoxes = True
        TreeView1.ImageList = FormMain.MainForm.ImageList16
        Try
            Dim _root As New TreeNode("Proclarity")
            _root.Name = "Proclarity"
            TreeView1.Nodes.Add(_root)
            For Each entry In struktura
                If entry.Type = "folder" Then
                    CreateFolder(entry)
                Else
                    CreatePage(entry)
                End If
            Next
        Catch ex As Exception
            ' Errors are reported and whatever was already built stays in the tree; EndUpdate sits
            ' outside the Try so redrawing always resumes.
            GarroTix.Orion.Utility.E(ex)
        End Try
        TreeView1.EndUpdate()
    End Sub
    ''' <summary>
    ''' Walks down from the root, one level per Caption segment, reusing a child whose key matches
    ''' and creating it otherwise. For example, "Sales-[splitpoint]-Q1" yields "f_Sales" under the
    ''' root and "f_Q1" under that node. The key holds only the segment, so keys are unique per
    ''' level. The image is set only when a node is created. A caption with no segments leaves _Node
    ''' as Nothing, which is then returned.
    ''' </summary>
    Private Function CreateNode(ByVal prefix As String, ByVal path As String, ByVal nodetype As String) As TreeNode
        Dim _Node As TreeNode
        Dim _fullpath As String
        Dim _workNode As TreeNode = TreeView1.Nodes(0)
        For Each item In path.Split(New String() {"-[splitpoint]-"}, StringSplitOptions.RemoveEmptyEntries)
            _fullpath = prefix & "_" & item
            If Not _workNode.Nodes.ContainsKey(_fullpath) Then
                If nodetype = "folder" Then
                    _Node = New TreeNode(item, 0, 0)
                Else
                    _Node = New TreeNode(item, 107, 107)
                End If
                _Node.Name = _fullpath
                _workNode.Nodes.Add(_Node)
            Else
                _Node = _workNode.Nodes(_fullpath)
            End If
            _workNode = _Node
        Next
        Return _Node
    End Function
    Private Sub CreateFolder(ByVal s As StructureEntry)
        Dim _Node As TreeNode = CreateNode("f", s.Caption, "folder")
    End Sub
    Private Sub CreatePage(ByVal s As StructureEntry)
        ' Both callers use prefix "f", so a page whose path matches an existing folder gets that
        ' folder node back and tags it.
        Dim _Node As TreeNode = CreateNode("f", s.Caption, "page")
        If _Node Is Nothing Then Exit Sub
        ' Tag must be set before Checked, because setting Checked raises BeforeCheck, which
        ' cancels for nodes without a Tag.
        _Node.Tag = s
        _Node.Checked = True
        ' Expands every ancestor, so every page starts out visible.
        _Node.EnsureVisible()
    End Sub
#End Region

    Private Sub TreeView1_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeCheck
        ' Folders and the intermediate nodes built from page paths have no Tag, so they can never
        ' be checked, by the user or by code.
        If e.Node.Tag Is Nothing Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' The root itself is never examined; its children are visited in tree order, so entries come
    ''' back depth-first, top to bottom.
    ''' </summary>
    Public ReadOnly Property SelectedObjects() As List(Of StructureEntry)
        Get
            Dim _Result As New List(Of StructureEntry)
            For Each x As TreeNode In TreeView1.Nodes(0).Nodes
                _Result.AddRange(GetChecked(x))
            Next
            Return _Result
        End Get
    End Property
    ''' <summary>
    ''' A checked, tagged node is added before its descendants. An unchecked parent does not hide
    ''' checked children below it.
    ''' </summary>
    Private Function GetChecked(ByVal n As TreeNode) As List(Of StructureEntry)
        Dim _Result As New List(Of StructureEntry)
        If n.Checked AndAlso Not n.Tag Is Nothing Then
            _Result.Add(n.Tag)
        End If
        If n.Nodes.Count > 0 Then
            For Each x As TreeNode In n.Nodes
                _Result.AddRange(GetChecked(x))
            Next
        End If
        Return _Result
    End Function

End Class
End Namespace
