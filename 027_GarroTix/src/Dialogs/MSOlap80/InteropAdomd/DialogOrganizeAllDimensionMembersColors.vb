Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' The result-table version of DialogOrganizeAllDimensionMembersColorsStatic. It shows the row and
''' column members of a QueryTableResult as check-box trees (as DialogOrganizeAllDimensionMembers
''' does) and on Accept exposes, per hierarchy, the checked members as colour entries in
''' RowArrayListSet / ColArrayListSet, whose member field the settings dialog saves as the member's
''' unique name and the table's colour painters compare with it.
''' Opened with a grid and a column (IntialiseControlStateTuples), it lists the data columns of the
''' grid by their header members instead; MdxCommand then holds the checked column's tuple as
''' "hierarchy||member unique name" entries joined by "||||".
''' </summary>
Public Class DialogOrganizeAllDimensionMembersColors
    Inherits DialogOrganizeAllDimensionMembers

    Private mvarIsItColumns As Boolean
    Private mvarGridControl As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarColumnNumber As Integer = -1
    Private mvarTupleCommand As String = ""
    Private mvarRowArrayList As New ArrayList
    Private mvarColArrayList As New ArrayList
    Private mvarColorsOk As Boolean
    ''' <summary>The hierarchy of the last colour entries taken on Accept, as in the static dialog.</summary>
    Public Huname As String = ""

    Public Sub New(ByRef MyQueryTableResult As QueryTableResult, Optional ByVal bColumns As Boolean = False)
        MyBase.New(MyQueryTableResult)
        mvarIsItColumns = bColumns
        Try
            Me.Text = My.Resources.CubePlayerLocalization.Z0018_DIALOG_SELECT_MEMBER_FOR_COLORS
        Catch ex As Exception
        End Try
    End Sub
    Public Sub New(ByRef MyQueryTableResult As QueryTableResult, ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                   ByVal bColumns As Boolean, ByVal MyColumn As Integer)
        Me.New(MyQueryTableResult, bColumns)
        mvarGridControl = MyGridControl
        mvarColumnNumber = MyColumn
    End Sub

    Public Property RowArrayListSet() As ArrayList
        Get
            Return mvarRowArrayList
        End Get
        Set(ByVal value As ArrayList)
            mvarRowArrayList = value
        End Set
    End Property
    Public Property ColArrayListSet() As ArrayList
        Get
            Return mvarColArrayList
        End Get
        Set(ByVal value As ArrayList)
            mvarColArrayList = value
        End Set
    End Property
    Public Shadows ReadOnly Property MdxCommand() As String
        Get
            If mvarColumnNumber >= 0 Then Return mvarTupleCommand
            Return MyBase.MdxCommand
        End Get
    End Property

    ''' <summary>
    ''' One checkable node per data column of the grid, captioned and tagged with the members of
    ''' its header rows; the column the menu was opened on starts checked.
    ''' </summary>
    Public Sub IntialiseControlStateTuples(ByVal MyColumn As Integer)
        If mvarGridControl Is Nothing OrElse QueryTableResult Is Nothing Then Return
        tvColumnMembers.BeginUpdate()
        tvColumnMembers.Nodes.Clear()
        Dim myRootNode As New TreeNode("Column Members", 0, 0)
        For col As Integer = QueryTableResult.FixedColumnCount To mvarGridControl.Cols.Count - 1
            Dim myTuple As String = ""
            Dim myCaption As String = ""
            For row As Integer = 0 To QueryTableResult.FixedRowCount - 1
                Dim myData As Object = mvarGridControl.GetUserData(row, col)
                Dim myHierarchy As String = ""
                Dim myUniqueName As String = ""
                Dim myMemberCaption As String = ""
                If TypeOf myData Is Microsoft.AnalysisServices.AdomdClient.Member Then
                    Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member = myData
                    myHierarchy = myMember.ParentLevel.ParentHierarchy.UniqueName
                    myUniqueName = myMember.UniqueName
                    myMemberCaption = myMember.Caption
                ElseIf TypeOf myData Is QueryTableParserMember Then
                    Dim myMember As QueryTableParserMember = myData
                    myHierarchy = myMember.Level.Heirarchy.UniqueName
                    myUniqueName = myMember.UniqueName
                    myMemberCaption = myMember.Caption
                Else
                    Continue For
                End If
                If myTuple <> "" Then
                    myTuple &= "||||"
                    myCaption &= ", "
                End If
                myTuple &= myHierarchy & "||" & myUniqueName
                myCaption &= myMemberCaption
            Next
            If myTuple = "" Then Continue For
            Dim myNode As TreeNode = myRootNode.Nodes.Add(myCaption)
            myNode.Tag = myTuple
            myNode.Checked = (col = MyColumn)
        Next
        tvColumnMembers.Nodes.Add(myRootNode)
        tvColumnMembers.ExpandAll()
        tvColumnMembers.EndUpdate()
        tvRowMembers.Enabled = False
        UpdateTupleButton()
    End Sub

    ' In tuple mode one column is chosen: checking a node clears the others, and OK follows
    ' whether one is checked (the base dialog only counts member nodes).
    Private Sub OnTupleAfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvColumnMembers.AfterCheck
        If mvarColumnNumber < 0 OrElse e.Action = TreeViewAction.Unknown Then Return
        If e.Node.Checked AndAlso Not e.Node.Parent Is Nothing Then
            For Each myNode As TreeNode In e.Node.Parent.Nodes
                If Not myNode Is e.Node Then myNode.Checked = False
            Next
        End If
        UpdateTupleButton()
    End Sub
    Private Sub UpdateTupleButton()
        ButtonOk.Enabled = False
        If tvColumnMembers.GetNodeCount(False) <= 0 Then Return
        For Each myNode As TreeNode In tvColumnMembers.Nodes(0).Nodes
            If myNode.Checked Then ButtonOk.Enabled = True
        Next
    End Sub

    ' The colours of one axis are picked (the rows' or the columns', as the settings dialog asks):
    ' OK needs, and takes, a member of that axis's tree, as in the static report's colour dialog.
    ' The base dialog's rule (a column member, for the query it builds) holds for the tuple list.
    Protected Overrides Function GetButtonStatus() As Boolean
        If mvarColumnNumber >= 0 Then Return MyBase.GetButtonStatus()
        Return GetColorEntries(If(mvarIsItColumns, tvColumnMembers, tvRowMembers)).Count > 0
    End Function
    Public Shadows ReadOnly Property DialogOk() As Boolean
        Get
            If mvarColumnNumber >= 0 Then Return MyBase.DialogOk
            Return mvarColorsOk
        End Get
    End Property

    Private Sub OnButtonOkColors(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        If mvarColumnNumber >= 0 Then
            mvarTupleCommand = ""
            If tvColumnMembers.GetNodeCount(False) > 0 Then
                For Each myNode As TreeNode In tvColumnMembers.Nodes(0).Nodes
                    If myNode.Checked AndAlso TypeOf myNode.Tag Is String Then
                        mvarTupleCommand = myNode.Tag
                        Exit For
                    End If
                Next
            End If
            Return
        End If
        mvarRowArrayList = GetColorEntries(tvRowMembers)
        mvarColArrayList = GetColorEntries(tvColumnMembers)
        mvarColorsOk = If(mvarIsItColumns, mvarColArrayList, mvarRowArrayList).Count > 0
        If mvarColorsOk Then Me.Hide()
    End Sub

    ''' <summary>
    ''' One CPStrings per hierarchy node with checked members, each entry laid out as
    ''' "hierarchy||member unique name||caption||fore||back||font".
    ''' </summary>
    Private Function GetColorEntries(ByVal MyTreeView As TreeView) As ArrayList
        Dim myList As New ArrayList
        If MyTreeView.GetNodeCount(False) <= 0 Then Return myList
        For Each myHierarchyNode As TreeNode In MyTreeView.Nodes(0).Nodes
            If Not TypeOf myHierarchyNode.Tag Is Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then Continue For
            Dim myHierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = myHierarchyNode.Tag
            Dim myEntries As New GarroTix.Strings.CPStrings
            For Each myNode As TreeNode In myHierarchyNode.Nodes
                If Not myNode.Checked Then Continue For
                Dim myUniqueName As String = Nothing
                Dim myCaption As String = ""
                If TypeOf myNode.Tag Is QueryTableParserMember Then
                    Dim myMember As QueryTableParserMember = myNode.Tag
                    myUniqueName = myMember.UniqueName
                    myCaption = myMember.Caption
                ElseIf TypeOf myNode.Tag Is Microsoft.AnalysisServices.AdomdClient.Member Then
                    Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member = myNode.Tag
                    myUniqueName = myMember.UniqueName
                    myCaption = myMember.Caption
                End If
                If myUniqueName Is Nothing Then Continue For
                myEntries.Add(String.Format("{0}||{1}||{2}||0||16777215||Tahoma", myHierarchy.UniqueName, myUniqueName, myCaption))
            Next
            If myEntries.Count > 0 Then
                myList.Add(myEntries)
                Huname = myHierarchy.UniqueName
            End If
        Next
        Return myList
    End Function
End Class
End Namespace
