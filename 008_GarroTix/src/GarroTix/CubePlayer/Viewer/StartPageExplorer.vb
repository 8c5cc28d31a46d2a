' Tree control on the start page that finds the level and node under the pointer to show tooltips,
' check and deliver drag-and-drop, and report clicks. Each handler first finds the level whose
' bounds contain the point, then takes the first node inside it. When the tree is not scrolled it
' tests against node DrawBounds; when scrolled it subtracts the scroll offset and tests against
' node Bounds. DragOver picks the accepted data format for each node type and stores it in
' mvarFormatString. DragDrop then reads that format to fetch the data and pass it, with the node,
' to the Caller form's InvokeNodePropertyChanged. Mouse-down records the pressed node and mouse-up
' forwards it to Caller.InvokeNodeMouseUp, so Caller must be set before drops and clicks have any
' effect.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid

Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.Common
Imports GarroTix.CubePlayer.Constants
Imports GarroTix.Connectors.MSOlap80.Interop.Query.Designer
Imports System.Drawing.Imaging
Imports GarroTix.Compatibility
Imports System.DirectoryServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.PropertyDesigners


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class StartPageExplorer
        Inherits SuperTree


        ''' <summary>
        ''' Node pressed by the last mouse-down; it is Nothing after a press on empty space, which
        ''' makes the next mouse-up do nothing.
        ''' </summary>
        Private mvarSelectedNode As SuperNode
        ''' <summary>
        ''' Tooltip attached to the tree container window; MouseMove sets its text and writes an
        ''' empty text whenever no tooltip applies.
        ''' </summary>
        Private mvarTooltips As Tooltips

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            mvarSelectedNode = Nothing

            ' Bound to the container's window handle, so it must be created after
            ' InitializeComponent has built SuperTreeContainerControl; it shows a light-yellow box
            ' with black text.
            mvarTooltips = New Tooltips(Me.SuperTreeContainerControl.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)

            ' The general toolstrip of the base tree is hidden on the start page.
            ToolStripGeneral.Visible = False
        End Sub

        Private mvarLastMousePoint As Point

        ''' <summary>
        ''' Backing field for Caller, the form that receives drop and mouse-up notifications.
        ''' </summary>
        Private mvarCaller As FormStartPage


#Region " Drag&Drop Events "

        ''' <summary>
        ''' Delivers dropped data to the Caller for the node under the drop point, using the format
        ''' that OnSuperTreeContainerDragOver stored in mvarFormatString, then restores the scroll
        ''' position and refreshes the Caller.
        ''' </summary>
        Protected Overrides Sub OnSuperTreeContainerDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

            Dim PreviousScrollPosition As Point = Me.CustomScrollPosition

            If mvarSuperLevels Is Nothing Then Exit Sub
            If mvarSuperLevels.Count <= 0 Then Exit Sub

            Dim MainNodeAlreadyFound As Boolean = False
            ' The position saved above is reset to the origin and is set to the live scroll
            ' position only when the tree is scrolled, so an unscrolled tree is restored to (0,
            ' 0).
            PreviousScrollPosition = New Point(0, 0)

            Dim TargetSuperNode As SuperNode = Nothing
            Dim TargetSuperLevel As SuperLevel
            Dim CurrentSuperNode As SuperNode = Nothing
            Dim CurrentLocation As Point

            ' Unscrolled: the screen point from the drag event is converted to container client
            ' coordinates and tested against each level's Bounds and then each node's DrawBounds;
            ' the first node that contains it wins.
            If CustomScrollPosition.X = 0 AndAlso CustomScrollPosition.Y = 0 Then
                For Each TargetSuperLevel In mvarSuperLevels
                    If TargetSuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                        If Not TargetSuperLevel.SuperNodes Is Nothing AndAlso TargetSuperLevel.SuperNodes.Count > 0 Then
                            For Each CurrentSuperNode In TargetSuperLevel.SuperNodes
                                MainNodeAlreadyFound = False
                                If CurrentSuperNode.DrawBounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                                    TargetSuperNode = CurrentSuperNode
                                    MainNodeAlreadyFound = True
                                End If
                                If MainNodeAlreadyFound = True Then Exit For
                            Next
                        End If
                    End If
                    If MainNodeAlreadyFound = True Then Exit For
                Next
            Else
                ' Scrolled: only levels mvarStartLevel to mvarEndLevel are tested, against node
                ' Bounds, and the scroll offset is subtracted before conversion; with scroll X
                ' 120, a drop at screen X 500 is converted as if it were at screen X 380.
                CurrentLocation = Me.CustomScrollPosition
                Dim IntX As Integer = Me.CustomScrollPosition.X
                ' Remembered so the same scroll offset can be put back after the Caller has
                ' handled the drop.
                PreviousScrollPosition = New Point(IntX, Me.CustomScrollPosition.Y)
                For IndexLevel As Integer = mvarStartLevel To mvarEndLevel
                    TargetSuperLevel = mvarSuperLevels(IndexLevel)
                    If Not TargetSuperLevel Is Nothing Then
                        If TargetSuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y))) Then
                            If Not TargetSuperLevel.SuperNodes Is Nothing AndAlso TargetSuperLevel.SuperNodes.Count > 0 Then
                                For Each CurrentSuperNode In TargetSuperLevel.SuperNodes
                                    MainNodeAlreadyFound = False
                                    If CurrentSuperNode.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y))) Then
                                        TargetSuperNode = CurrentSuperNode
                                        MainNodeAlreadyFound = True
                                    End If
                                    If MainNodeAlreadyFound = True Then Exit For
                                Next
                            End If
                        End If
                    End If
                    If MainNodeAlreadyFound = True Then Exit For
                Next
            End If

            ' No node under the pointer: nothing is forwarded, and neither the scroll position nor
            ' the Caller is touched.
            If TargetSuperNode Is Nothing Then Exit Sub

            If Caller Is Nothing Then Exit Sub

            ' CurrentSuperNode equals TargetSuperNode here, because both loops exit as soon as a
            ' node matches.
            Select Case CurrentSuperNode.SuperNodeType
                Case SuperNodeTypeEnum.None
                    Exit Sub

                ' Site, server, solution and project nodes forward whatever object is stored under
                ' the remembered format; an empty format, as DragOver leaves it for multi-format
                ' data, forwards nothing.
                Case SuperNodeTypeEnum.SiteNode, SuperNodeTypeEnum.ServerNode
                    If mvarFormatString <> "" Then
                        Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, e.Data.GetData(mvarFormatString))
                    End If

                Case SuperNodeTypeEnum.SolutionNode, SuperNodeTypeEnum.ProjectNode
                    If mvarFormatString <> "" Then
                        Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, e.Data.GetData(mvarFormatString))
                    End If

                ' For directory and file nodes the dropped object's runtime type picks the branch;
                ' BlnIgnoreCopyLease is set to True and never changed, so each comparison reduces
                ' to a plain exact-type test.
                Case SuperNodeTypeEnum.DirectoryNode, SuperNodeTypeEnum.FileNode
                    If mvarFormatString <> "" Then
                        If e.Data.GetData(mvarFormatString) IsNot Nothing Then
                            Dim BlnIgnoreCopyLease As Boolean = True
                            If BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)) Then
                                ' A dropped Solution is looked up by its ItemName among the main
                                ' form's temporary dynamic documents; the CPExistingFile in that
                                ' document's Tag is forwarded in place of the Solution itself.
                                Dim DynamicDocumentKey As String = CType(e.Data.GetData(mvarFormatString), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).ItemName
                                ' With no temporary documents the lookup is skipped and the raw
                                ' Solution falls through to the forward at the end of this case.
                                If FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                                    Dim DynamicDocument As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument = FormMain.MainForm.SolutionClient.TempDynamicDocuments(DynamicDocumentKey)
                                    If Not DynamicDocument Is Nothing Then
                                        If DynamicDocument.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DynamicDocumentType.Normal Then
                                            If DynamicDocument.Tag Is Nothing Then Exit Sub
                                            ' A Normal document whose Tag holds any other type is
                                            ' rejected with a warning, and nothing is forwarded.
                                            If Not DynamicDocument.Tag.GetType Is GetType(CPExistingFile) Then
                                                MessageBox.Show("Could not add this object.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                Exit Sub
                                            End If
                                            If DynamicDocument.Tag.GetType Is GetType(CPExistingFile) Then
                                                Dim NewCpFile As CPExistingFile = CType(DynamicDocument.Tag, CPExistingFile)

                                                Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, NewCpFile)
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)) Then
                                ' Dashboards follow the same rules as solutions, except that the
                                ' dropped object carries the Type and Tag itself, so no document
                                ' lookup is needed.
                                Dim NewDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = CType(e.Data.GetData(mvarFormatString), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
                                If NewDashBoard.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.Normal Then
                                    If NewDashBoard.Tag Is Nothing Then Exit Sub
                                    If Not NewDashBoard.Tag.GetType Is GetType(CPExistingFile) Then
                                        MessageBox.Show("Could not add this object.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If
                                    If NewDashBoard.Tag.GetType Is GetType(CPExistingFile) Then
                                        Dim NewCpFile As CPExistingFile = CType(NewDashBoard.Tag, CPExistingFile)

                                        Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, NewCpFile)
                                        Exit Sub
                                    End If
                                End If
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)) Then
                                ' Static reports are handled exactly like dashboards.
                                Dim NewReport As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport = CType(e.Data.GetData(mvarFormatString), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
                                If NewReport.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReportType.Normal Then
                                    If NewReport.Tag Is Nothing Then Exit Sub
                                    If Not NewReport.Tag.GetType Is GetType(CPExistingFile) Then
                                        MessageBox.Show("Could not add this object.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If
                                    If NewReport.Tag.GetType Is GetType(CPExistingFile) Then
                                        Dim NewCpFile As CPExistingFile = CType(NewReport.Tag, CPExistingFile)

                                        Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, NewCpFile)
                                        Exit Sub
                                    End If
                                End If
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(GarroTix.Compatibility.RepositoryFile)) Then
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(LocalRepositoryFile)) Then
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(CPCatalogFile)) Then
                            ElseIf BlnIgnoreCopyLease = (e.Data.GetData(mvarFormatString).GetType Is GetType(GarroTix.ReportingServices.ObjectModel.Report)) Then
                            ElseIf BlnIgnoreCopyLease = (mvarFormatString = "FileNameW") Then
                                ' Shell file drops arrive under the FileNameW format; they are
                                ' forwarded directly, and Exit Select skips the second forward
                                ' below.
                                Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, e.Data.GetData(mvarFormatString))
                                Exit Select
                            Else
                                ' Any other object type is ignored, which also skips the scroll
                                ' restore and the refresh.
                                Exit Sub
                            End If
                        End If
                        ' Reached when the data is Nothing, when a Solution, dashboard or report
                        ' is not of Normal type or its document lookup yields nothing, and for the
                        ' four types with empty branches above; the raw dropped object is
                        ' forwarded.
                        Caller.InvokeNodePropertyChanged(CurrentSuperNode, PropertyEnum.UNDEFINED, e.Data.GetData(mvarFormatString))
                    End If

            End Select

            ' Any exception from restoring the scroll position is ignored, so the Caller refresh
            ' still runs.
            Try
                CustomScrollPosition = New Point(PreviousScrollPosition.X, PreviousScrollPosition.Y)
            Catch ex As Exception
            End Try
            If Not Caller Is Nothing Then Caller.Refresh()
        End Sub

        ''' <summary>
        ''' Sets the drag effect for the node under the pointer and stores the accepted format name
        ''' in mvarFormatString for the drop handler; the hit test is the same as in the drop
        ''' handler.
        ''' </summary>
        Protected Overrides Sub OnSuperTreeContainerDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

            If mvarSuperLevels Is Nothing Then Exit Sub
            If mvarSuperLevels.Count <= 0 Then Exit Sub

            Dim MainNodeAlreadyFound As Boolean = False
            Dim TargetSuperNode As SuperNode = Nothing
            Dim TargetSuperLevel As SuperLevel
            Dim CurrentSuperNode As SuperNode = Nothing
            Dim CurrentLocation As Point

            If Me.CustomScrollPosition.X = 0 AndAlso Me.CustomScrollPosition.Y = 0 Then
                For Each TargetSuperLevel In mvarSuperLevels
                    If TargetSuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                        If Not TargetSuperLevel.SuperNodes Is Nothing AndAlso TargetSuperLevel.SuperNodes.Count > 0 Then
                            For Each CurrentSuperNode In TargetSuperLevel.SuperNodes
                                MainNodeAlreadyFound = False
                                If CurrentSuperNode.DrawBounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                                    TargetSuperNode = CurrentSuperNode
                                    MainNodeAlreadyFound = True
                                End If
                                If MainNodeAlreadyFound = True Then Exit For
                            Next
                        End If
                    End If
                    If MainNodeAlreadyFound = True Then Exit For
                Next
            Else
                CurrentLocation = Me.CustomScrollPosition
                For IndexLevel As Integer = mvarStartLevel To mvarEndLevel
                    TargetSuperLevel = mvarSuperLevels(IndexLevel)
                    If Not TargetSuperLevel Is Nothing Then
                        If TargetSuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y))) Then
                            If Not TargetSuperLevel.SuperNodes Is Nothing AndAlso TargetSuperLevel.SuperNodes.Count > 0 Then
                                For Each CurrentSuperNode In TargetSuperLevel.SuperNodes
                                    MainNodeAlreadyFound = False
                                    If CurrentSuperNode.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y))) Then
                                        TargetSuperNode = CurrentSuperNode
                                        MainNodeAlreadyFound = True
                                    End If
                                    If MainNodeAlreadyFound = True Then Exit For
                                Next
                            End If
                        End If
                    End If
                    If MainNodeAlreadyFound = True Then Exit For
                Next
            End If

            ' Over empty space the effect is left as it was.
            If TargetSuperNode Is Nothing Then Exit Sub


            Select Case CurrentSuperNode.SuperNodeType
                Case SuperNodeTypeEnum.None
                    e.Effect = DragDropEffects.None

                Case SuperNodeTypeEnum.SiteNode, SuperNodeTypeEnum.ServerNode
                    ' Only single-format data is considered here: with more than one format the
                    ' handler exits, leaving mvarFormatString empty and the effect unchanged.
                    Dim strFormats As String() = e.Data.GetFormats
                    Dim strData As String = ""
                    mvarFormatString = ""
                    If Not strFormats Is Nothing Then
                        If strFormats.Length > 1 Then
                            Exit Sub
                        Else
                            ' With one format the loop simply copies it; an object set on a
                            ' DataObject without a format is offered under its type's FullName,
                            ' which is what the cases below compare against.
                            For I As Integer = strFormats.GetLowerBound(0) To strFormats.GetUpperBound(0)
                                strData &= strFormats(I)
                            Next
                        End If
                        ' Stored even when the effect becomes None; Windows Forms raises DragDrop
                        ' only for an effect other than None, so the drop handler sees only
                        ' accepted formats.
                        mvarFormatString = strData
                        Select Case strData
                            ' Site and server nodes accept only server Connection objects.
                            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection).FullName
                                e.Effect = DragDropEffects.Copy
                            Case Else
                                e.Effect = DragDropEffects.None
                        End Select
                    End If

                Case SuperNodeTypeEnum.SolutionNode, SuperNodeTypeEnum.ProjectNode
                    Dim strFormats As String() = e.Data.GetFormats
                    Dim strData As String = ""
                    mvarFormatString = ""
                    If Not strFormats Is Nothing Then
                        If strFormats.Length > 1 Then
                            Exit Sub
                        Else
                            For I As Integer = strFormats.GetLowerBound(0) To strFormats.GetUpperBound(0)
                                strData &= strFormats(I)
                            Next
                        End If
                        mvarFormatString = strData
                        Select Case strData
                            ' Solution and project nodes accept only Project objects.
                            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName
                                e.Effect = DragDropEffects.Copy
                            Case Else
                                e.Effect = DragDropEffects.None
                        End Select
                    End If

                Case SuperNodeTypeEnum.DirectoryNode, SuperNodeTypeEnum.FileNode
                    Dim strFormats As String() = e.Data.GetFormats
                    Dim strData As String = ""
                    mvarFormatString = ""
                    If Not strFormats Is Nothing Then
                        If strFormats.Length > 1 Then
                            ' Multi-format data, such as a file dragged from the shell, is
                            ' accepted as a link only when it offers FileNameW; otherwise
                            ' mvarFormatString stays empty and the effect is unchanged.
                            If e.Data.GetDataPresent("FileNameW") = True Then
                                mvarFormatString = "FileNameW"
                                e.Effect = DragDropEffects.Link
                            End If
                        Else
                            For I As Integer = strFormats.GetLowerBound(0) To strFormats.GetUpperBound(0)
                                strData &= strFormats(I)
                            Next
                            mvarFormatString = strData
                            ' Single-format data is copied when it is one of the seven solution,
                            ' repository or report types that the drop handler checks.
                            Select Case strData
                                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(GarroTix.Compatibility.RepositoryFile).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(LocalRepositoryFile).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(CPCatalogFile).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case GetType(GarroTix.ReportingServices.ObjectModel.Report).FullName
                                    e.Effect = DragDropEffects.Copy
                                Case Else
                                    e.Effect = DragDropEffects.None
                            End Select
                        End If
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Updates the cursor and tooltip text for the node under the mouse; mouse-event
        ''' coordinates are already client coordinates, so unlike the drag handlers no PointToClient
        ''' conversion is made.
        ''' </summary>
        Protected Overrides Sub OnSuperTreeContainerMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' With tooltips turned off on the main form, the text is cleared and the cursor is
            ' left as it is.
            If FormMain.MainForm.ShowToolTip = False Then
                mvarTooltips.ToolTipText = ""
                Exit Sub
            End If

            With Me.SuperTreeContainerControl

                ' The cursor is reset first and becomes a hand only for a site node or a node with
                ' a Tag.
                .Cursor = Cursors.Default

                Dim TargetNode As SuperNode = Nothing
                Dim CurrentSuperNode As SuperNode = Nothing

                If mvarSuperLevels Is Nothing Then Exit Sub

                If mvarSuperLevels.Count <= 0 Then Exit Sub

                Dim MainNodeAlreadyFound As Boolean = False
                Dim CurrentSuperLevel As SuperLevel
                Dim CurrentLocation As Point

                ' The same two-mode hit test as the drag handlers: DrawBounds when unscrolled, and
                ' scroll-adjusted Bounds over the visible level range otherwise.
                If Me.CustomScrollPosition.X = 0 AndAlso Me.CustomScrollPosition.Y = 0 Then
                    For Each CurrentSuperLevel In mvarSuperLevels
                        If CurrentSuperLevel.Bounds.Contains(e.X, e.Y) Then
                            If Not CurrentSuperLevel.SuperNodes Is Nothing AndAlso CurrentSuperLevel.SuperNodes.Count > 0 Then
                                For Each CurrentSuperNode In CurrentSuperLevel.SuperNodes
                                    MainNodeAlreadyFound = False
                                    If CurrentSuperNode.DrawBounds.Contains(e.X, e.Y) Then
                                        TargetNode = CurrentSuperNode
                                        MainNodeAlreadyFound = True
                                    End If
                                    If MainNodeAlreadyFound = True Then Exit For
                                Next
                            End If
                        End If
                        If MainNodeAlreadyFound = True Then Exit For
                    Next
                Else
                    CurrentLocation = Me.CustomScrollPosition
                    For IndexLevel As Integer = mvarStartLevel To mvarEndLevel
                        CurrentSuperLevel = mvarSuperLevels(IndexLevel)
                        If Not CurrentSuperLevel Is Nothing Then
                            If CurrentSuperLevel.Bounds.Contains(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y) Then
                                If Not CurrentSuperLevel.SuperNodes Is Nothing AndAlso CurrentSuperLevel.SuperNodes.Count > 0 Then
                                    For Each CurrentSuperNode In CurrentSuperLevel.SuperNodes
                                        MainNodeAlreadyFound = False
                                        If CurrentSuperNode.Bounds.Contains(e.X - CurrentLocation.X, e.Y - CurrentLocation.Y) Then
                                            TargetNode = CurrentSuperNode
                                            MainNodeAlreadyFound = True
                                        End If
                                        If MainNodeAlreadyFound = True Then Exit For
                                    Next
                                End If
                            End If
                        End If
                        If MainNodeAlreadyFound = True Then Exit For
                    Next
                End If

                ' Over empty space the tooltip is cleared and the cursor stays at the default.
                If TargetNode Is Nothing Then
                    mvarTooltips.ToolTipText = ""
                    Exit Sub
                End If

                Dim strToolTip As String = ""
                Dim blnUnknownObjectTooltip As Boolean = False

                ' Site nodes always show the localized three-line connect hint with a hand cursor,
                ' whether or not they have a Tag.
                If CurrentSuperNode.SuperNodeType = SuperNodeTypeEnum.SiteNode Then
                    .Cursor = Cursors.Hand
                    strToolTip &= My.Resources.CubePlayerLocalization.Z00073_CLICK_TO_CONNECT_0 & vbCrLf
                    strToolTip &= My.Resources.CubePlayerLocalization.Z00073_CLICK_TO_CONNECT_1 & vbCrLf
                    strToolTip &= My.Resources.CubePlayerLocalization.Z00073_CLICK_TO_CONNECT_2 & "."
                    If Not strToolTip = mvarTooltips.ToolTipText Then mvarTooltips.ToolTipText = strToolTip
                    Exit Sub
                End If

                ' Other nodes need a Tag to show anything; an untagged node clears the tooltip and
                ' keeps the default cursor.
                If TargetNode.Tag Is Nothing Then
                    mvarTooltips.ToolTipText = ""
                    Exit Sub
                End If

                .Cursor = Cursors.Hand


                ' Only server nodes with a Connection tag and file nodes with a listed tag type
                ' produce text; every other case leaves strToolTip empty, which clears the tooltip
                ' below while the cursor stays a hand.
                Select Case TargetNode.SuperNodeType
                    Case SuperNodeTypeEnum.None

                    Case SuperNodeTypeEnum.SiteNode

                    Case SuperNodeTypeEnum.ServerNode
                        If TargetNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection) Then
                            strToolTip = CType(TargetNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection).ShortTooltip
                        End If
                    Case SuperNodeTypeEnum.SolutionNode

                    Case SuperNodeTypeEnum.ProjectNode

                    Case SuperNodeTypeEnum.DirectoryNode


                    Case SuperNodeTypeEnum.FileNode
                        ' Select Case True runs the first branch whose test holds; GetType is
                        ' compared by identity, so subclasses of these types do not match.
                        Select Case True
                            Case TargetNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
                                strToolTip = CType(TargetNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).ShortTooltip
                            Case TargetNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)
                                strToolTip = CType(TargetNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).ShortTooltip
                            Case TargetNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
                                strToolTip = CType(TargetNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport).ShortTooltip
                            Case TargetNode.Tag.GetType Is GetType(CPRepositoryFile)
                                strToolTip = CType(TargetNode.Tag, CPRepositoryFile).ShortToolTip
                            Case TargetNode.Tag.GetType Is GetType(CPExistingFile)
                                strToolTip = CType(TargetNode.Tag, CPExistingFile).ShortToolTip
                            Case TargetNode.Tag.GetType Is GetType(LocalRepositoryFile)
                                strToolTip = CType(TargetNode.Tag, LocalRepositoryFile).ShortToolTip
                            Case TargetNode.Tag.GetType Is GetType(CPCatalogFile)
                                strToolTip = CType(TargetNode.Tag, CPCatalogFile).ShortToolTip
                            ' A CPUnknownObject tag gets a localized three-line not-found message
                            ' instead of a tooltip from the object.
                            Case TargetNode.Tag.GetType Is GetType(CPUnknownObject)
                                strToolTip = My.Resources.CubePlayerLocalization.Z00073_OBJECT_NOT_Exist_0 & vbCrLf
                                strToolTip &= My.Resources.CubePlayerLocalization.Z00073_OBJECT_NOT_Exist_1 & vbCrLf
                                strToolTip &= My.Resources.CubePlayerLocalization.Z00073_OBJECT_NOT_Exist_2 & "." & vbCrLf
                                blnUnknownObjectTooltip = True
                        End Select
                End Select
                ' Repeated moves over the same node produce the same text and leave the tooltip
                ' untouched.
                If Not strToolTip = mvarTooltips.ToolTipText Then mvarTooltips.ToolTipText = strToolTip

            End With
        End Sub

        ''' <summary>
        ''' A press selects the node under the mouse (the tree raises SuperNodeMouseDown for it),
        ''' and none on empty space, for the mouse-up below.
        ''' </summary>
        Protected Overrides Sub OnSuperTreeContainerMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            mvarSelectedNode = Nothing
            MyBase.OnSuperTreeContainerMouseDown(sender, e)
        End Sub

        ''' <summary>
        ''' Handles the tree's own SuperNodeMouseDown event, which the base mouse-down raises when a
        ''' node is hit.
        ''' </summary>
        Private Sub OnSuperNodeMouseDown(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs) Handles Me.SuperNodeMouseDown
            mvarSelectedNode = e.SuperNode
        End Sub

        ''' <summary>
        ''' Forwards the release to the Caller for the node chosen at mouse-down, even if the
        ''' pointer has since moved off it; the event args carry that node's DrawBounds and the
        ''' release point.
        ''' </summary>
        Protected Overrides Sub OnSuperTreeContainerMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If mvarSelectedNode Is Nothing Then Exit Sub
            If Caller Is Nothing Then Exit Sub
            Caller.InvokeNodeMouseUp(Me, New SuperNodeMouseEventArgs(e, mvarSelectedNode, mvarSelectedNode.DrawBounds, New Point(e.X, e.Y)))
        End Sub

#End Region

        Private Sub CopyNodePasteNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        End Sub

#Region " Version Incompatibilities "

        Private Sub InvokeMouseDown()
        End Sub
        Private Sub InvokeMouseUp()
        End Sub

#End Region

        ''' <summary>
        ''' Gives the container keyboard focus, recomputes the layout through Recalculate, and
        ''' repaints the control together with its children.
        ''' </summary>
        Friend Sub InitialiseControlState()
            Me.SuperTreeContainer.Focus()

            Recalculate()

            Me.Invalidate(True)
        End Sub

        Friend Sub AdjustScrollPosition()

        End Sub

        ''' <summary>
        ''' Form that receives drops and mouse-ups; while it is Nothing, drops and clicks are
        ''' ignored, though tooltips still work.
        ''' </summary>
        Friend Property Caller() As FormStartPage
            Get
                Return mvarCaller
            End Get
            Set(ByVal value As FormStartPage)
                mvarCaller = value
            End Set
        End Property


    End Class

End Namespace
