' Fills a dialog's list of function names and its tree of members or measures for an OLAP
' hierarchy. GetAvailableFunctions picks a family of related function names from the query
' parameter's current value and lists them with method icons. InitialiseControlState looks only at
' the hierarchy's first level. A measure level becomes measure-group folders filled with measures
' by AddMeasureGroups and AddMeasures. Any other level becomes root member nodes, and when the
' level is large the user chooses those members in a selection dialog. mvarFirstPass is true while
' measure groups are being added and false once they are done.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Initialise control"

    ''' <summary>
    ''' List available functions
    ''' </summary>
    Private Sub GetAvailableFunctions()

        Dim strArray() As String = Nothing
        Dim intId As Integer

        Dim eIcon As OlapIcons16
        Dim myItem As ListViewItem

        Me.PanelTop.PanelText = "Available Functions"

        ' Both sides go through UCase, so matching ignores case. For example, "topcount" falls in
        ' the TopCount family and lists all six Top/Bottom names. A value that is in no family
        ' leaves strArray as Nothing.
        Select Case UCase(mvarQueryParameter.MdxParameterCurrentValue)

            Case UCase("IsAncestor"), UCase("IsSibling"), UCase("Cousin"), UCase("Siblings")

                ReDim strArray(3)
                strArray(0) = "IsAncestor"
                strArray(1) = "IsSibling"
                strArray(2) = "Cousin"
                strArray(3) = "Siblings"

            Case UCase("FirstChild"), UCase("FirstSibling"), UCase("LastChild"), UCase("LastSibling"), UCase("NextMember"), UCase("PrevMember"), UCase("Parent")

                ReDim strArray(6)
                strArray(0) = "FirstChild"
                strArray(1) = "FirstSibling"
                strArray(2) = "LastChild"
                strArray(3) = "LastSibling"
                strArray(4) = "NextMember"
                strArray(5) = "PrevMember"
                strArray(6) = "Parent"

            Case UCase("ClosingPeriod"), UCase("OpeningPeriod")

                ReDim strArray(1)
                strArray(0) = "ClosingPeriod"
                strArray(1) = "OpeningPeriod"

            Case UCase("Lead"), UCase("Lag")

                ReDim strArray(1)
                strArray(0) = "Lead"
                strArray(1) = "Lag"

            Case UCase("Aggregate"), UCase("Avg"), UCase("Max"), UCase("Median"), UCase("Min"), UCase("StdDev"), _
                  UCase("StdDevP"), UCase("StDev"), UCase("StDevP"), UCase("Sum"), UCase("Var"), _
                  UCase("Variance"), UCase("VarianceP"), UCase("VarP")

                ReDim strArray(13)
                strArray(0) = "Aggregate"
                strArray(1) = "Avg"
                strArray(2) = "Max"
                strArray(3) = "Median"
                strArray(4) = "Min"
                strArray(5) = "StdDev"
                strArray(6) = "StdDevP"
                strArray(7) = "StDev"
                strArray(8) = "StDevP"
                strArray(9) = "Sum"
                strArray(10) = "Var"
                strArray(11) = "Variance"
                strArray(12) = "VarianceP"
                strArray(13) = "VarP"

            Case UCase("Correlation"), UCase("Covariance"), UCase("CovarianceN"), UCase("LinRegIntercept"), UCase("LinRegR2"), UCase("LinRegSlope"), UCase("LinRegVariance")

                ReDim strArray(6)
                strArray(0) = "Correlation"
                strArray(1) = "Covariance"
                strArray(2) = "CovarianceN"
                strArray(3) = "LinRegIntercept"
                strArray(4) = "LinRegR2"
                strArray(5) = "LinRegSlope"
                strArray(6) = "LinRegVariance"


            Case UCase("BottomCount"), UCase("BottomPercent"), UCase("BottomSum"), UCase("TopCount"), UCase("TopPercent"), UCase("TopSum")

                ReDim strArray(5)
                strArray(0) = "BottomCount"
                strArray(1) = "BottomPercent"
                strArray(2) = "BottomSum"
                strArray(3) = "TopCount"
                strArray(4) = "TopPercent"
                strArray(5) = "TopSum"

            Case UCase("AddCalculatedMembers"), UCase("Distinct"), UCase("Hierarchize"), UCase("StripCalculatedMembers")

                ReDim strArray(3)
                strArray(0) = "AddCalculatedMembers"
                strArray(1) = "Distinct"
                strArray(2) = "Hierarchize"
                strArray(3) = "StripCalculatedMembers"

            Case UCase("Ytd"), UCase("Mtd"), UCase("Qtd"), UCase("Wtd")

                ReDim strArray(3)
                strArray(0) = "Ytd"
                strArray(1) = "Mtd"
                strArray(2) = "Qtd"
                strArray(3) = "Wtd"

            Case UCase("Head"), UCase("Tail")

                ReDim strArray(1)
                strArray(0) = "Head"
                strArray(1) = "Tail"

        End Select

        ' When no family matched, the list gets no items, although the panel text has already been
        ' set.
        If strArray Is Nothing Then
            Exit Sub
        End If


        eIcon = OlapIcons16.Method

        ' The loop bounds come from the array itself, so each family's ReDim size drives it. For
        ' example, ReDim strArray(6) gives seven items, 0 to 6. Text and Tag both hold the
        ' function name.
        For intId = strArray.GetLowerBound(0) To strArray.GetUpperBound(0)

            myItem = New ListViewItem
            myItem.ImageIndex = CInt(eIcon)
            myItem.Text = strArray(intId)
            myItem.Tag = strArray(intId)
            Me.ListViewControl.Items.Add(myItem)

        Next

    End Sub


    ''' <summary>
    ''' Shows the member selection dialog modally for a level. It returns the chosen members only
    ''' when DialogOk is set, and Nothing otherwise. The dialog is closed and disposed before
    ''' returning in both cases.
    ''' </summary>
    Private Function SelectLevelMembers(ByRef StartLevel As Level) As Members

        Dim dialogLevelMembers As DialogSelectMembersWarning
        Dim myMembers As Members = Nothing

        dialogLevelMembers = New DialogSelectMembersWarning(StartLevel, "")
        dialogLevelMembers.ShowDialog(Me)

        If dialogLevelMembers.DialogOk Then
            myMembers = dialogLevelMembers.Members
        End If

        dialogLevelMembers.Close()
        dialogLevelMembers.Dispose()
        dialogLevelMembers = Nothing

        Return myMembers

    End Function


    ''' <summary>
    ''' Works the same way as SelectLevelMembers, but the selection dialog starts from a member
    ''' instead of a level.
    ''' </summary>
    Private Function SelectChildMembers(ByRef StartMember As Member) As Members

        Dim dialogChildMembers As DialogSelectMembersWarning
        Dim myMembers As Members = Nothing

        dialogChildMembers = New DialogSelectMembersWarning(StartMember, "")
        dialogChildMembers.ShowDialog(Me)

        If dialogChildMembers.DialogOk Then
            myMembers = dialogChildMembers.Members
        End If

        dialogChildMembers.Close()
        dialogChildMembers.Dispose()
        dialogChildMembers = Nothing

        Return myMembers

    End Function


    ''' <summary>
    ''' Initialise control state
    ''' </summary>
    Private Sub InitialiseControlState(ByRef MyHeirarchy As Heirarchy)

        Dim myDummy As TreeNode
        Dim myLevel As Level
        Dim myMember As Member
        Dim myNode As TreeNode
        Dim myMembers As Members

        ' If the hierarchy, its Levels collection or its first level is missing or empty, the
        ' method exits and leaves the tree untouched.
        If MyHeirarchy Is Nothing Then
            Exit Sub
        End If

        If MyHeirarchy.Levels Is Nothing Then
            Exit Sub
        ElseIf MyHeirarchy.Levels.Count <= 0 Then
            Exit Sub
        End If

        ' Only the first level (index 0) seeds the tree. Deeper levels are not read here.
        myLevel = MyHeirarchy.Levels.Item(0)

        If myLevel Is Nothing Then
            Exit Sub
        End If

        If myLevel.IsMeasureLevel Then

            Me.AddMeasureGroups(myLevel)

        Else

            ' A level whose cardinality is at or above the server's LargeLevelTreshold is not
            ' loaded in full; the user picks members instead. For example, with a threshold of
            ' 1000, a cardinality of 1000 opens the dialog, while 999 loads every AdomdMembers
            ' entry.
            If myLevel.Cardinality >= myLevel.Server.LargeLevelTreshold Then
                myMembers = SelectLevelMembers(myLevel)
            Else
                myMembers = myLevel.AdomdMembers
            End If

            ' BeginUpdate and EndUpdate bracket the adds so the tree does not repaint per node. An
            ' empty or cancelled selection still reaches EndUpdate and adds nothing.
            Me.TreeViewControl.BeginUpdate()

            If myMembers Is Nothing OrElse myMembers.Count <= 0 Then
            Else

                For Each myMember In myMembers

                    ' An empty MemberExpression gets the plain member icon. A non-empty expression
                    ' gets the calculated-member icon. In both cases Tag keeps the Member object.
                    If myMember.MemberExpression = "" Then
                        myNode = New TreeNode(myMember.MemberCaption, CInt(OlapIcons16.Member), CInt(OlapIcons16.Member))
                    Else
                        myNode = New TreeNode(myMember.MemberCaption, CInt(OlapIcons16.CalcMember), CInt(OlapIcons16.CalcMember))
                    End If

                    myNode.Tag = myMember
                    Me.TreeViewControl.Nodes.Add(myNode)

                    ' A placeholder child captioned DUMMY_NODE_CAPTION gives the node an expand
                    ' glyph without loading its real children. Members with no children get no
                    ' placeholder.
                    If myMember.MemberChildrenCardinality > 0 Then
                        myDummy = New TreeNode(DUMMY_NODE_CAPTION)
                        myNode.Nodes.Add(myDummy)
                    End If

                Next

            End If

            Me.TreeViewControl.EndUpdate()

        End If

    End Sub


    ''' <summary>
    ''' Add measure groups
    ''' </summary>
    Private Sub AddMeasureGroups(ByRef MyLevel As Level)

        Dim myGroup As CPMeasureGroup
        Dim myGroups As CPMeasureGroups
        Dim myNode As TreeNode

        ' The flag stays true for the whole time default and user groups, and their measures, are
        ' being added. It is reset to false only at the end.
        Me.mvarFirstPass = True

        ' Default measure groups are added before user measure groups, so they appear first among
        ' the root nodes. A Nothing or empty collection is skipped.
        myGroups = MyLevel.DefaultMeasureGroups
        If Not myGroups Is Nothing AndAlso myGroups.Count > 0 Then

            For Each myGroup In myGroups

                myNode = New TreeNode(myGroup.Name, CInt(OlapIcons16.Folder), CInt(OlapIcons16.Folder))
                myNode.Tag = myGroup
                Me.TreeViewControl.Nodes.Add(myNode)
                ' Each group node is filled with its measures right away. Member nodes, by
                ' contrast, get only a placeholder child.
                Me.AddMeasures(myNode)

            Next

        End If

        myGroups = MyLevel.UserMeasureGroups
        If Not myGroups Is Nothing AndAlso myGroups.Count > 0 Then

            For Each myGroup In myGroups

                myNode = New TreeNode(myGroup.Name, CInt(OlapIcons16.Folder), CInt(OlapIcons16.Folder))
                myNode.Tag = myGroup
                Me.TreeViewControl.Nodes.Add(myNode)
                Me.AddMeasures(myNode)

            Next

        End If


        Me.mvarFirstPass = False

    End Sub


    ''' <summary>
    ''' Add list of measures
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As TreeNode)

        Dim myMeasures As Measures
        Dim myMeasure As Measure
        Dim myMeasureGroup As CPMeasureGroup
        Dim myNode As TreeNode

        ' Only a node whose Tag's runtime type is exactly CPMeasureGroup is filled. The GetType
        ' comparison rejects derived types, and any other node is ignored.
        If ParentNode Is Nothing Then
            Exit Sub
        ElseIf ParentNode.Tag Is Nothing Then
            Exit Sub
        ElseIf ParentNode.Tag.GetType IsNot GetType(CPMeasureGroup) Then
            Exit Sub
        End If

        myMeasureGroup = ParentNode.Tag

        If myMeasureGroup.Measures IsNot Nothing AndAlso myMeasureGroup.Measures.Count > 0 Then

            myMeasures = myMeasureGroup.Measures
            For Each myMeasure In myMeasures

                ' Measures use the same icon rule as members: an empty expression gets the Measure
                ' icon, otherwise the MeasureCalc icon. Tag keeps the Measure object.
                If myMeasure.MemberExpression = "" Then
                    myNode = New TreeNode(myMeasure.MemberCaption, CInt(OlapIcons16.Measure), CInt(OlapIcons16.Measure))
                Else
                    myNode = New TreeNode(myMeasure.MemberCaption, CInt(OlapIcons16.MeasureCalc), CInt(OlapIcons16.MeasureCalc))
                End If

                myNode.Tag = myMeasure
                ParentNode.Nodes.Add(myNode)

            Next

        End If

    End Sub

#End Region

End Class
