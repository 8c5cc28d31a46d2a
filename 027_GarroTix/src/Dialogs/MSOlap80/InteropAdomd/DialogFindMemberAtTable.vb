' Provides a find dialog that searches the header cells of a C1FlexGrid pivot table for members
' whose caption matches start, contains and end criteria, and lists the hits so one can be
' selected back in the grid. Either constructor stores the grid plus a QueryTableResult or a
' QueryStaticResult, whose fixed and data row and column counts tell Find which cells are row
' headers and which are column headers. Each criteria text change runs Find, which calls
' FindMembers on every header cell, collects matches keyed by row and column, and fills the list
' view in Rows and Columns groups. Activating a list item reads that row and column back from the
' item's subitems and selects the cell in the grid.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ErrorInfo

Imports System.Collections.Generic
Imports GarroTix.Orion
Imports C1.Win.C1Ribbon
Imports Microsoft.AnalysisServices.AdomdClient

Imports S = Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogFindMemberAtTable
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Grid being searched; its cell user data holds the member objects whose captions are matched,
    ''' and it receives the final Select call.
    ''' </summary>
    Private ggrid As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Exactly one of these two is set, depending on the constructor used; Find reads qtr first and
    ''' falls back to qtrStatic only when qtr is Nothing.
    ''' </summary>
    Private qtr As QueryTableResult
    Private qtrStatic As QueryStaticResult

    ''' <summary>
    ''' Set by the text change handlers to whether each criteria box is non-empty.
    ''' </summary>
    Private CriteriaStartsWith As Boolean = False
    Private CriteriaContains As Boolean = False
    Private CriteriaEndsWith As Boolean = False

    ''' <summary>
    ''' Public so the caller can preset them; a criteria change clears both, together with
    ''' CheckUniqueName, once both are non-empty and the start-with box has changed once.
    ''' </summary>
    Public UniqueNameToFind As String = ""
    Public HUniquenameToFind As String = ""

    Public CheckUniqueName As Boolean = False


    ''' <summary>
    ''' Backing field of the SelectedNode property.
    ''' </summary>
    Private mvarTreeNode As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' Builds the dialog over a live query result; the position is left Manual so the caller places
    ''' the form, and the Find button is hidden because every criteria change already searches.
    ''' </summary>
    Sub New(ByVal aggrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal aqtr As QueryTableResult)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.Manual
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

            ggrid = aggrid
            qtr = aqtr

            LabelContains.Text = "> ... <"
            LabelStarts.Text = ">>> ..."
            LabelEnds.Text = "... <<<"

            ' The case checkbox is hidden since FindMembers picks case sensitivity from the
            ' criteria text itself.
            Me.chkSensitive.Text = ""
            Me.chkSensitive.Visible = False
            Me.chkSensitive.Enabled = False

            Me.InitColors()
            Me.lstResult.View = View.Details

            Me.btnFind.Visible = False
            Me.btnFind.Enabled = False

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same setup as the other constructor, but the result goes into qtrStatic and qtr stays
    ''' Nothing, which is what sends Find into its static branch.
    ''' </summary>
    Public Sub New(ByVal aggrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal aqtr As QueryStaticResult)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.Manual
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

            ggrid = aggrid
            qtrStatic = aqtr

            LabelContains.Text = "> ... <"
            LabelStarts.Text = ">>> ..."
            LabelEnds.Text = "... <<<"

            Me.chkSensitive.Text = ""
            Me.chkSensitive.Visible = False
            Me.chkSensitive.Enabled = False

            Me.InitColors()
            Me.lstResult.View = View.Details

            Me.btnFind.Visible = False
            Me.btnFind.Enabled = False

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

#Region "Colors"
    ''' <summary>
    ''' Matches the ToolStripManager renderer type to a ribbon visual style; Select Case True takes
    ''' the first case whose type check is true, and unknown renderers get Office2007Blue. The back
    ''' colour ends white on every path, including when reading the renderer throws.
    ''' </summary>
    Public Sub InitColors()
        Try
            ' obtiene el estilo ribbon segun el renderer del toolstripmanager
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Silver
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = VisualStyle.Office2007Blue
            End Select
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#End Region

#Region "Find"

    ''' <summary>
    ''' Each text assignment that changes a box fires its TextChanged handler, which reruns Find;
    ''' the hit list is emptied only after those searches.
    ''' </summary>
    Public Sub Clear()
        Me.txtCriteriaStartWith.Text = String.Empty
        Me.txtCriteriaContains.Text = String.Empty
        Me.txtCriteriaEndsWith.Text = String.Empty
        Me.lstResult.Items.Clear()
    End Sub

    ''' <summary>
    ''' Tests one grid cell against the three criteria and, on a match, adds its caption to gResult
    ''' under the key "row|col". The caption comes from the cell's user data, which may be an
    ''' AdomdClient Member, a QueryTableParserMember or a QueryStaticReportMember; a cell with no
    ''' user data is skipped, and one holding another type keeps an empty caption, which matches
    ''' only when all three criteria are empty. Find visits each cell once per dictionary, so Add
    ''' never meets a duplicate key.
    ''' </summary>
    Private Sub FindMembers(ByRef gResult As Dictionary(Of String, String), _
                                              ByVal r As Integer, _
                                              ByVal c As Integer, _
                                              ByVal cStarts As String, _
                                              ByVal cContains As String, _
                                              ByVal cEnds As String)

        Dim captionMatches As Boolean = False
        Dim thisCompare As Boolean
        Dim nombre As String = ""

        If Me.ggrid.GetUserData(r, c) Is Nothing Then
        Else
            If Me.ggrid.GetUserData(r, c).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                Dim m As Microsoft.AnalysisServices.AdomdClient.Member = CType(Me.ggrid.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Member)
                nombre = m.Caption
            ElseIf Me.ggrid.GetUserData(r, c).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) Then
                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = CType(Me.ggrid.GetUserData(r, c), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                nombre = m.Caption
            ElseIf Me.ggrid.GetUserData(r, c).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then
                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember = CType(Me.ggrid.GetUserData(r, c), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                nombre = m.MemberCaption
            End If

            ' Drops the "· " marker before comparing; Replace removes every occurrence, so "·
            ' Spain" is compared as "Spain".
            If nombre.StartsWith("· ") Then
                nombre = nombre.Replace("· ", "")
            End If

            ' Case sensitivity follows the criteria: if lowering them changes nothing, that is
            ' they hold no upper-case letter, the match ignores case, otherwise it is exact. For
            ' example "sp" finds both "Spain" and "SPAIN", while "Sp" finds "Spain" but not
            ' "SPAIN".
            thisCompare = True
            If cStarts.ToLower + cContains.ToLower + cEnds.ToLower = cStarts + cContains + cEnds Then thisCompare = False

            If thisCompare Then

                ' Empty criteria always pass, since every string starts with, contains and ends
                ' with the empty string, so a single filled box filters on its own.
                If nombre.StartsWith(cStarts) AndAlso nombre.Contains(cContains) AndAlso nombre.EndsWith(cEnds) Then
                    captionMatches = True
                End If
            Else

                If nombre.ToLower.StartsWith(cStarts.ToLower) AndAlso nombre.ToLower.Contains(cContains.ToLower) AndAlso nombre.ToLower.EndsWith(cEnds.ToLower) Then
                    captionMatches = True
                End If
            End If

            ' Row and column go into the key so Find can split them back into the list's Row and
            ' Col subitems.
            If captionMatches Then gResult.Add(r.ToString + "|" + c.ToString, nombre)
            Me.lstResult.View = View.Details

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the hit list from the current criteria. BeginUpdate is paired with EndUpdate in
    ''' Finally so the list is redrawn even when an error is reported through Utility.E, and
    ''' CheckUniqueName is reset after every search.
    ''' </summary>
    Public Sub Find()

        Dim captionStart As String
        Dim captionStartWith As String
        Dim captionContains As String
        Dim captionEndsWith As String

        Try
            captionStart = Me.txtCriteriaStartWith.Text
            captionStartWith = Me.txtCriteriaStartWith.Text
            captionContains = Me.txtCriteriaContains.Text
            captionEndsWith = Me.txtCriteriaEndsWith.Text

            Me.lstResult.BeginUpdate()


            Me.lstResult.View = View.Details

            Me.lstResult.Groups.Clear()
            Me.lstResult.Items.Clear()
            ' Clear also removes the columns, which is why they are added again on each search
            ' instead of piling up.
            Me.lstResult.Clear()

            ' The columns are renamed just below; SelectNode relies on subitems 1 and 2 holding
            ' the row and column, so this order must stay.
            Me.lstResult.Columns.Add("Caption")
            Me.lstResult.Columns.Add("Dimension")
            Me.lstResult.Columns.Add("Hierarchy")
            Me.lstResult.Columns.Add("Path")

            Me.lstResult.HeaderStyle = ColumnHeaderStyle.Clickable

            Me.lstResult.Columns(0).Text = "Member"
            Me.lstResult.Columns(1).Text = "Row"
            Me.lstResult.Columns(2).Text = "Col"
            Me.lstResult.Columns(3).Text = ""

            Me.lstResult.Columns(0).Width = 70

            Dim foundTree As New List(Of TreeNode)
            Dim foundMember As New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

            Dim gResult As New Dictionary(Of String, String)

            Dim gResultColumns As New Dictionary(Of String, String)

            '' Find on normal rows

            If Not qtr Is Nothing Then
                ' Row headers are the fixed columns across the data rows. With FixedRowCount 2,
                ' FixedColumnCount 1, RowCount 3 and ColumnCount 4, this scans column 0 over rows
                ' 2 to 4.
                For iCol As Integer = 0 To Me.qtr.FixedColumnCount - 1
                    For iRow As Integer = Me.qtr.FixedRowCount To Me.qtr.FixedRowCount + Me.qtr.RowCount - 1
                        FindMembers(gResult, iRow, iCol, captionStartWith, captionContains, captionEndsWith)
                    Next
                Next

                '' Find on columns
                For iCol As Integer = Me.qtr.FixedColumnCount To Me.qtr.FixedColumnCount + Me.qtr.ColumnCount - 1
                    ' Column headers are the fixed rows across the data columns; in the same
                    ' example rows 0 and 1 over columns 1 to 4, kept in gResultColumns apart from
                    ' the row hits.
                    For iRow As Integer = 0 To Me.qtr.FixedRowCount - 1
                        FindMembers(gResultColumns, iRow, iCol, captionStartWith, captionContains, captionEndsWith)
                    Next
                Next

            Else
                ' Same two scans over the static result when the dialog was built with a
                ' QueryStaticResult.
                For iCol As Integer = 0 To Me.qtrStatic.FixedColumnCount - 1
                    For iRow As Integer = Me.qtrStatic.FixedRowCount To Me.qtrStatic.FixedRowCount + Me.qtrStatic.RowCount - 1
                        FindMembers(gResult, iRow, iCol, captionStartWith, captionContains, captionEndsWith)
                    Next
                Next

                '' Find on columns
                For iCol As Integer = Me.qtrStatic.FixedColumnCount To Me.qtrStatic.FixedColumnCount + Me.qtrStatic.ColumnCount - 1
                    For iRow As Integer = 0 To Me.qtrStatic.FixedRowCount - 1
                        FindMembers(gResultColumns, iRow, iCol, captionStartWith, captionContains, captionEndsWith)
                    Next
                Next
            End If

            ' copy the members dictionaries to the result list


            Dim slst As New SortedList(Of String, System.Windows.Forms.ListViewGroup)
            Dim hasWorld As Boolean = False

            ' Groups are created and added up front and any that stay empty are removed further
            ' down; the items below go into Rows or Columns.
            Dim ngRows As New System.Windows.Forms.ListViewGroup("Rows")
            Dim ngColumns As New System.Windows.Forms.ListViewGroup("Columns")

            Dim ngL As New System.Windows.Forms.ListViewGroup("L")
            Dim ngMes As New System.Windows.Forms.ListViewGroup("Mes")
            Dim ngKPI As New System.Windows.Forms.ListViewGroup("KPI")

            Dim ngLCM As New System.Windows.Forms.ListViewGroup("LCM")
            Dim ngLCS As New System.Windows.Forms.ListViewGroup("LCS")
            Dim ngNS As New System.Windows.Forms.ListViewGroup("NS")
            Dim ngIQ As New System.Windows.Forms.ListViewGroup("IQ")

            Me.lstResult.Groups.Add(ngRows)
            Me.lstResult.Groups.Add(ngColumns)

            Me.lstResult.Groups.Add(ngL)
            Me.lstResult.Groups.Add(ngMes)
            Me.lstResult.Groups.Add(ngLCM)
            Me.lstResult.Groups.Add(ngKPI)
            Me.lstResult.Groups.Add(ngLCS)
            Me.lstResult.Groups.Add(ngNS)
            Me.lstResult.Groups.Add(ngIQ)

            Dim sMember As String = ""
            ' Each key splits back into row and column, which become subitems 1 and 2; the caption
            ' is both the item text and its Tag.
            For Each d As KeyValuePair(Of String, String) In gResult
                Dim keys() As String = Split(d.Key, "|")
                Dim srow As String = keys(0)
                Dim scol As String = keys(1)

                sMember = d.Value
                Dim sDim As String = d.Value

                Dim ng As ListViewGroup = ngRows

                Dim lvi As New System.Windows.Forms.ListViewItem(sMember, ng)
                lvi.Tag = sMember
                lvi.SubItems.Add(srow)
                lvi.SubItems.Add(scol)

                Me.lstResult.Items.Add(lvi)

            Next

            ' Column-header hits are added the same way, into the Columns group.
            For Each d As KeyValuePair(Of String, String) In gResultColumns
                Dim keys() As String = Split(d.Key, "|")
                Dim srow As String = keys(0)
                Dim scol As String = keys(1)

                sMember = d.Value
                Dim sDim As String = d.Value

                Dim ng As ListViewGroup = ngColumns

                Dim lvi As New System.Windows.Forms.ListViewItem(sMember, ng)
                lvi.Tag = sMember
                lvi.SubItems.Add(srow)
                lvi.SubItems.Add(scol)

                Me.lstResult.Items.Add(lvi)

            Next

            ' Removing empty groups leaves only group headers that have hits under them.
            If ngRows.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngRows)
            If ngColumns.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngColumns)
            If ngL.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngL)
            If ngMes.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngMes)

            If ngLCM.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngLCM)
            If ngKPI.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngKPI)
            If ngLCS.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngLCS)
            If ngNS.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngNS)
            If ngIQ.Items.Count < 1 Then Me.lstResult.Groups.Remove(ngIQ)

            ' Member fits its contents while Row, Col and the blank column size to their headers.
            Me.lstResult.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(1).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
            Me.lstResult.Columns(2).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
            Me.lstResult.Columns(3).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
            foundTree.Clear()

            ' With no hits the list is also stripped of its columns and the header hidden, leaving
            ' a blank list.
            If lstResult.Items.Count < 1 Then
                lstResult.Clear()
                Me.lstResult.HeaderStyle = ColumnHeaderStyle.None
            End If



            Dim seleccionStr As String = ""

            ' Selects the first hit so there is a current item, since SelectNode reads
            ' SelectedItems(0).
            If lstResult.Items.Count > 0 AndAlso lstResult.SelectedItems.Count = 0 Then
                lstResult.Items(0).Selected = True
            End If

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        Finally
            Me.lstResult.EndUpdate()
        End Try

        Me.CheckUniqueName = False

    End Sub

    ''' <summary>
    ''' Selects the child of parentNode whose text equals newName, taking the first match. The
    ''' selected node's colours are reset first, so the tree must already have a selected node; if
    ''' no child matches, the selection stays as it was. Clearing SelectedNode before assigning
    ''' makes the assignment a change even when child is already selected.
    ''' </summary>
    Public Sub SelectNode(ByRef tv As System.Windows.Forms.TreeView, ByVal parentNode As System.Windows.Forms.TreeNode, ByVal newName As String)

        Dim child As System.Windows.Forms.TreeNode = Nothing

        If parentNode.Nodes Is Nothing = False Then
            For Each childN As System.Windows.Forms.TreeNode In parentNode.Nodes
                If childN.Text = newName Then
                    child = childN
                    Exit For
                End If
            Next
        End If

        tv.SelectedNode.BackColor = Color.White
        tv.SelectedNode.ForeColor = Color.Black

        If (child Is Nothing) = False Then

            tv.SelectedNode = Nothing
            tv.SelectedNode = child


        End If

    End Sub

    ''' <summary>
    ''' Resets colours only when a node is selected, then selects parentNode itself: the child found
    ''' by name is replaced by parentNode before selecting, so the name search does not decide which
    ''' node ends selected.
    ''' </summary>
    Private Sub SelectNode2(ByRef tv As System.Windows.Forms.TreeView, ByRef parentNode As System.Windows.Forms.TreeNode, ByVal newName As String)

        Dim child As System.Windows.Forms.TreeNode = Nothing

        If parentNode.Nodes Is Nothing = False Then
            For Each childN As System.Windows.Forms.TreeNode In parentNode.Nodes
                If childN.Text = newName Then
                    child = childN
                    Exit For
                End If
            Next
        End If

        If Not tv.SelectedNode Is Nothing Then
            tv.SelectedNode.BackColor = Color.White
            tv.SelectedNode.ForeColor = Color.Black
        End If

        child = parentNode

        If (child Is Nothing) = False Then

            tv.SelectedNode = Nothing
            tv.SelectedNode = child

            tv.SelectedNode = parentNode

        End If
    End Sub


    Public Property SelectedNode() As System.Windows.Forms.TreeNode
        Get
            SelectedNode = mvarTreeNode
        End Get
        Set(ByVal Value As System.Windows.Forms.TreeNode)
            mvarTreeNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets the first start-with change keep preset unique names; set to False after that first
    ''' change and not set back.
    ''' </summary>
    Dim firstPass As Boolean = True

    ''' <summary>
    ''' Ignores t: reads the row and column from subitems 1 and 2 of the first selected hit and
    ''' selects that cell in ggrid. With no selection or non-numeric text the error goes to
    ''' Utility.E.
    ''' </summary>
    Private Sub SelectNode(ByVal t As TreeNode)
        Try
            Dim ml As Integer = CInt(Me.lstResult.SelectedItems(0).SubItems(1).Text)
            Dim mc As Integer = CInt(Me.lstResult.SelectedItems(0).SubItems(2).Text)
            Me.ggrid.Select(ml, mc)
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Typing clears any preset unique names, then reruns the search; this handler alone clears
    ''' firstPass and refreshes the list afterwards.
    ''' </summary>
    Private Sub txtCriteriaStartsWith_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCriteriaStartWith.TextChanged
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If
        firstPass = False

        If Me.txtCriteriaStartWith.Text <> "" Then
            CriteriaStartsWith = True
        Else
            CriteriaStartsWith = False
        End If
        Me.Find()
        Me.lstResult.Refresh()
    End Sub

    ''' <summary>
    ''' Same as the start-with handler but leaves firstPass alone, so preset names are kept here
    ''' until the start-with box has changed once.
    ''' </summary>
    Private Sub txtCriteriaEndsWith_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCriteriaEndsWith.TextChanged
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If

        If Me.txtCriteriaEndsWith.Text <> "" Then
            CriteriaEndsWith = True
        Else
            CriteriaEndsWith = False
        End If
        Me.Find()
    End Sub

    ''' <summary>
    ''' Same pattern for the contains box.
    ''' </summary>
    Private Sub txtCriteriaContains_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCriteriaContains.TextChanged
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If

        If Me.txtCriteriaContains.Text <> "" Then
            CriteriaContains = True
        Else
            CriteriaContains = False
        End If
        Me.Find()
    End Sub

    ''' <summary>
    ''' The button is hidden and disabled by both constructors, so this runs only if a caller shows
    ''' it again.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Me.Find()
    End Sub

    ''' <summary>
    ''' Whatever the selection checks find, the handler ends by calling the one-argument SelectNode
    ''' with Nothing, which selects the grid cell of the current hit; any exception here is dropped
    ''' without a report.
    ''' </summary>
    Private Sub lstResult_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResult.ItemActivate
        Try
            If Not Me.lstResult.SelectedItems Is Nothing Then
                If Me.lstResult.SelectedItems.Count > 0 Then

                Else
                    Dim val As String = ""
                End If

            Else
                Dim valString As String = ""
            End If

            Dim node As TreeNode = Nothing
            Me.SelectNode(node)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstResult_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResult.MouseDown

    End Sub

#End Region

    ''' <summary>
    ''' Enter searches only when all three boxes are empty, since a non-empty box has already
    ''' triggered Find; with empty criteria every header cell with a caption matches. Escape hides
    ''' the form rather than closing it, so the same instance can be shown again.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim sResult As String = ""
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.txtCriteriaStartWith.Text = "" AndAlso Me.txtCriteriaEndsWith.Text = "" AndAlso Me.txtCriteriaContains.Text = "" Then
                    Me.Find()
                End If
            Case Keys.Escape
                Me.Hide()
        End Select
    End Sub

    Private Sub lstResult_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResult.SelectedIndexChanged


    End Sub
End Class
End Namespace
