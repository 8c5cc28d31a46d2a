Namespace Controls.MSOlap80.InteropAdomd

Partial Class QueryContextTableProperty

    ''' <summary>
    ''' The style tree's groups: each root node stands for its first style, its children for every
    ''' style of the group (the names ResetLocalization captions); applying a root applies its children.
    ''' </summary>
    Private Shared ReadOnly StyleGroups As String()() = {
        New String() {"TableColumnHeaderStyle", "TableColumnHeaderStyle", "TableExtraColumnHeaderStyle"},
        New String() {"TableRowHeaderStyle", "TableRowHeaderStyle", "TableExtraRowHeaderStyle"},
        New String() {"DataStyle", "DataStyle"},
        New String() {"EmptyArea", "EmptyArea"},
        New String() {"QuerySumsBottomStyle", "QuerySumsBottomStyle", "QuerySumsRightStyle", "QuerySumsRightBottomStyle"},
        New String() {"QueryPercentInSetBottomStyle", "QueryPercentInSetBottomStyle", "QueryPercentInSetRightStyle", "QueryPercentInSetRightBottomStyle"},
        New String() {"QueryPercentInSeriesBottomStyle", "QueryPercentInSeriesBottomStyle", "QueryPercentInSeriesRightStyle", "QueryPercentInSeriesRightBottomStyle"},
        New String() {"QueryAverageBottomStyle", "QueryAverageBottomStyle", "QueryAverageRightStyle", "QueryAverageRightBottomStyle"},
        New String() {"QueryRankBottomStyle", "QueryRankBottomStyle", "QueryRankRightStyle", "QueryRankRightBottomStyle"},
        New String() {"QueryDifferenceBottomStyle", "QueryDifferenceBottomStyle", "QueryDifferenceRightStyle", "QueryDifferenceRightBottomStyle"},
        New String() {"QueryMaxStyle", "QueryMaxStyle"},
        New String() {"QueryMinStyle", "QueryMinStyle"},
        New String() {"QuerySubtotalStyle", "QuerySubtotalStyle"}}

    ''' <summary>
    ''' One-time set-up of the editors: the alignment combo holds the ContentAlignment names that
    ''' OnComboSelectTextAlignSelectedIndexChanged compares against; the other combos are filled
    ''' with their enum names by SelectEnumName on first use.
    ''' </summary>
    Public Sub InitialiseControls()
        mvarFirstPass = True
        If Me.cboTextAlign.Items.Count = 0 Then Me.cboTextAlign.Items.AddRange(System.Enum.GetNames(GetType(ContentAlignment)))
        Me.LabelApplyHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' Takes the grid whose styles are edited: lists its named styles by group in the tree (a
    ''' node's Tag is the grid's own CellStyle, so applying writes to the grid), captions them and
    ''' loads the editors from the first one.
    ''' </summary>
    Public Sub InitialiseControlState(ByRef gridStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle)
        mvarIQueryGridSyle = gridStyle
        Me.gridSyle = gridStyle
        Me.TreeViewControl.BeginUpdate()
        Me.TreeViewControl.Nodes.Clear()
        If gridStyle IsNot Nothing AndAlso gridStyle.GridQueryControl IsNot Nothing Then
            Dim myStyles As C1.Win.C1FlexGrid.CellStyleCollection = gridStyle.GridQueryControl.Styles
            For Each myGroup As String() In StyleGroups
                If myStyles(myGroup(0)) Is Nothing Then Continue For
                Dim myRoot As TreeNode = Me.TreeViewControl.Nodes.Add(myGroup(0))
                myRoot.Tag = myStyles(myGroup(0))
                For i As Integer = 1 To myGroup.Length - 1
                    If myStyles(myGroup(i)) Is Nothing Then Continue For
                    myRoot.Nodes.Add(myGroup(i)).Tag = myStyles(myGroup(i))
                Next
                ' The measures' own styles (PrepareMeasureStyles) stand under the data style, by caption.
                If myGroup(0) = "DataStyle" Then
                    For Each myStyle As C1.Win.C1FlexGrid.CellStyle In myStyles
                        If myStyle.Name.EndsWith("_MeasureStyle") Then myRoot.Nodes.Add(myStyle.Name.Replace("_MeasureStyle", "")).Tag = myStyle
                    Next
                End If
            Next
        End If
        Me.TreeViewControl.ExpandAll()
        Me.TreeViewControl.EndUpdate()
        ResetLocalization()
        If Me.TreeViewControl.Nodes.Count > 0 Then Me.TreeViewControl.SelectedNode = Me.TreeViewControl.Nodes(0)
        InitialiseSelectedItem()
        ToggleToolState()
        Me.LabelApplyHeader.Enabled = Me.TreeViewControl.Nodes.Count > 0
        mvarFirstPass = False
    End Sub

End Class

End Namespace
