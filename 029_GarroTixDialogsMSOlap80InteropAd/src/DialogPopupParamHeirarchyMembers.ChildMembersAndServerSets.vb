' These members of the dialog fill its ListViewControl and set the PanelTop caption from the query
' parameter held in mvarQueryParameter and the cube of that parameter's parent.
' GetAvailableChildMemberNames works through the parameter's MDX default value in a fixed order:
' dimension, then hierarchy, then level, then member. At each step it tries a name lookup first
' and a cube fallback second. It stops with a warning box at the first step that cannot be
' resolved, and otherwise lists the member's children. GetAvailableServerSetNames lists every
' named set in the cube's default named set groups. Each row's Tag carries the OLAP object it
' shows.
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm


    ''' <summary>
    ''' Clears the list and fills it with the child members of the member named by the default
    ''' value. Each lookup narrows the next, so the steps must stay in this order.
    ''' </summary>
    Private Sub GetAvailableChildMemberNames()

        Dim indx As Integer
        Dim dimensionNumber As Integer
        Dim selectedDimension As Dimension
        Dim DimensionUniqueName As String = ""
        Dim AdomdDimensions As Dimensions
        Dim foundit As Boolean
        Dim SelectedHeirarchy As Heirarchy
        Dim heirarchyUniqueName As String = ""
        Dim displayIcon As OlapIcons16
        Dim AdomdMembers As Members
        Dim aViewItem As ListViewItem
        Dim aLevel As Level
        Dim levelUniqueName As String = ""
        Dim aMember As Member

        Dim membersName As String = ""
        Dim ErrorMessage As String

        ErrorMessage = ""
        foundit = False
        dimensionNumber = 0

        PanelTop.PanelText = "Available Child Members"

        ListViewControl.Items.Clear()

        selectedDimension = Nothing
        SelectedHeirarchy = Nothing
        aLevel = Nothing

        ' Removes a trailing upper-case ".MEMBERS" suffix to get the member or level expression.
        ' For example, "[Date].[Year].MEMBERS" becomes "[Date].[Year]". Any other value is used
        ' unchanged.
        If Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            membersName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, Len(mvarQueryParameter.MdxParameterDefaultValue) - Len(".MEMBERS"))
        Else
            membersName = mvarQueryParameter.MdxParameterDefaultValue
        End If

        DimensionUniqueName = ParameterCommonRoutines.GetMemberDimensionName(mvarQueryParameter.Parent.Cube, membersName, 0)

        ' Keeps only the first bracketed part when the name contains "].[". For
        ' "[Date].[Calendar]", InStr returns 6, and Left(…, 6) gives "[Date]".
        dimensionNumber = InStr(1, DimensionUniqueName, "].[")
        If dimensionNumber > 0 Then
            DimensionUniqueName = Microsoft.VisualBasic.Strings.Left(DimensionUniqueName, dimensionNumber)
        End If


        ' When the helper finds nothing, the cube parses the full default value, including any
        ' ".MEMBERS" suffix, as a second attempt.
        If DimensionUniqueName = "" Then
            DimensionUniqueName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If DimensionUniqueName = "" Then
            ErrorMessage = "Could not find the dimension name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            Debug.Print("Target dimensione name : " & DimensionUniqueName)
        End If

        '*Default.MEMBERS will already have the dimension name stripped off the front, 
        '*so just asking for GetMemberHierarchyName will work here
        heirarchyUniqueName = ParameterCommonRoutines.GetMemberHierarchyName(mvarQueryParameter.Parent.Cube, membersName, 0)
        ' Follows the same two-step resolution as the dimension name: the stripped name through
        ' the helper first, then the raw default value through the cube.
        If heirarchyUniqueName = "" Then
            heirarchyUniqueName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If heirarchyUniqueName = "" Then
            ErrorMessage = "Could not find the heirarchy name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            Debug.Print("Target Heirarchy name : " & heirarchyUniqueName)
        End If


        levelUniqueName = ParameterCommonRoutines.GetMemberLevelName(mvarQueryParameter.Parent.Cube, membersName, 0)
        If levelUniqueName = "" Then
            levelUniqueName = mvarQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If levelUniqueName = "" Then
            ErrorMessage = "Could not find the level name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            Debug.Print("Target level name : " & levelUniqueName)
        End If

        ' Looks for a dimension whose unique name matches exactly; Equals here is case-sensitive.
        If Not (mvarQueryParameter.Parent.Cube Is Nothing) Then
            AdomdDimensions = mvarQueryParameter.Parent.Cube.Dimensions
            If AdomdDimensions Is Nothing Then
                ErrorMessage = "Could not find the dimension name from the default value." & vbCrLf
                MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If AdomdDimensions.Count <= 0 Then
                ErrorMessage = "Could not find the dimension name from the default value." & vbCrLf
                MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            For Each selectedDimension In AdomdDimensions
                If selectedDimension.UniqueName.Equals(DimensionUniqueName) Then
                    foundit = True
                    Exit For
                End If
            Next
        End If


        ' When no name matched, the cube resolves the dimension object directly from the default
        ' value.
        If foundit = False Then
            selectedDimension = Nothing
            selectedDimension = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not selectedDimension Is Nothing Then
                foundit = True
            End If

        End If

        If foundit = False Then
            ErrorMessage = "Could not find the dimension name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        If selectedDimension Is Nothing Then
            ErrorMessage = "Could not find the dimension name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If




        foundit = False

        ' Dimensions with true hierarchies are searched by unique name. Otherwise only the first
        ' hierarchy is checked against the expected name.
        If selectedDimension.HasTrueHierarchies Then

            For Each SelectedHeirarchy In selectedDimension.Heirarchies
                If SelectedHeirarchy.UniqueName.Equals(heirarchyUniqueName) Then
                    foundit = True
                    Exit For
                End If
            Next
        Else
            If Not selectedDimension.Heirarchies(0) Is Nothing Then
                SelectedHeirarchy = selectedDimension.Heirarchies(0)
                If SelectedHeirarchy.UniqueName.Equals(heirarchyUniqueName) Then
                    foundit = True
                End If
            End If
        End If

        ' Falls back to resolving the hierarchy straight from the default value. The result is
        ' accepted even if its name differs from heirarchyUniqueName.
        If foundit = False Then
            SelectedHeirarchy = Nothing
            SelectedHeirarchy = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not SelectedHeirarchy Is Nothing Then
                foundit = True
            End If
        End If


        If foundit = False Then
            ErrorMessage = "Could not find the hierarchies for this dimension from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        ' Later steps loop over Levels, so a missing or empty collection ends the routine here.
        If SelectedHeirarchy.Levels Is Nothing Then
            ErrorMessage = "Could not find the level name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If SelectedHeirarchy.Levels.Count <= 0 Then
            ErrorMessage = "Could not find the level name from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        foundit = False
        ' When no level matches, For Each leaves aLevel pointing at the last level it visited.
        ' That is why aLevel is reset before the fallback below.
        For Each aLevel In SelectedHeirarchy.Levels
            If aLevel.UniqueName.Equals(levelUniqueName) Then
                foundit = True
                Exit For
            End If
        Next

        Dim aGloballyDefinedMember As Member = Nothing

        If foundit = False Then
            aLevel = Nothing

            ' The fallback asks the cube for the member by unique name and uses that member's own
            ' level. The member found this way is kept, so the level lookup below is skipped.
            aGloballyDefinedMember = mvarQueryParameter.Parent.Cube.MemberFromUniqueName(membersName)
            If Not aGloballyDefinedMember Is Nothing Then
                aLevel = aGloballyDefinedMember.Level
                foundit = True
            End If
        End If

        If foundit = False Then
            ErrorMessage = "Could not find the level for the heirarchy from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        ' Reached only when the level was matched by name; the member is then looked up within
        ' that level.
        If aGloballyDefinedMember Is Nothing Then
            aGloballyDefinedMember = aLevel.MemberFromUniqueName(membersName, True, Nothing)
        End If

        If aGloballyDefinedMember Is Nothing Then
            ErrorMessage = "Could not find the member from the default value." & vbCrLf
            MessageBox.Show(Me, ErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            Debug.Print("Selected member : " & aGloballyDefinedMember.Caption)
        End If


        AdomdMembers = Nothing

        ' A member with children gets its list from SelectChildMembers. A childless member yields
        ' its empty AdomdChildren, so the list stays empty.
        If aGloballyDefinedMember.AdomdChildren.Count >= 1 Then
            AdomdMembers = SelectChildMembers(aGloballyDefinedMember)
        Else
            AdomdMembers = aGloballyDefinedMember.AdomdChildren
        End If


        ListViewControl.BeginUpdate()

        ' indx acts only as a flag: 0 means there is nothing to show.
        If AdomdMembers Is Nothing OrElse AdomdMembers.Count <= 0 Then
            indx = 0
        Else
            indx = 1
        End If

        If indx <> 0 Then
            For Each aMember In AdomdMembers
                aViewItem = New ListViewItem
                aViewItem.Text = aMember.MemberCaption
                ' Members with an empty MemberExpression get the primary icon, and those with an
                ' expression get the secondary one. The Member object itself is stored in Tag so
                ' it travels with the row.
                If aMember.MemberExpression = "" Then
                    displayIcon = OlapIcons16.PrimaryTemplate
                Else
                    displayIcon = OlapIcons16.SecondaryTemplate
                End If
                aViewItem.ImageIndex = displayIcon
                aViewItem.Tag = aMember
                ListViewControl.Items.Add(aViewItem)
            Next
        End If

        ' Pairs with BeginUpdate above so the list redraws once after all rows are added.
        ListViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds a row for each named set in the cube's default named set groups. The list is not
    ''' cleared here, so rows are added after whatever it already holds.
    ''' </summary>
    Private Sub GetAvailableServerSetNames()

        Dim aNamedSet As NamedSet
        Dim aViewItem As ListViewItem
        Dim aSetGroup As NamedSetGroup
        Dim antGroups As NamedSetGroups
        Dim anSets As NamedSets


        PanelTop.PanelText = "Available Named Sets"

        ' BeginUpdate comes before the cube check, so the early exit below must call EndUpdate
        ' itself to keep the update calls balanced.
        ListViewControl.BeginUpdate()

        Dim displayImage As OlapIcons16 = OlapIcons16.NamedSet


        If mvarQueryParameter.Parent.Cube Is Nothing Then
            ListViewControl.EndUpdate()
            Exit Sub
        End If

        antGroups = mvarQueryParameter.Parent.Cube.DefaultNamedSetGroups
        If antGroups.Count > 0 Then
            For Each aSetGroup In antGroups
                anSets = aSetGroup.NamedSets
                ' Groups with no set collection or an empty one are skipped; each set becomes a
                ' row tagged with its NamedSet object.
                If Not anSets Is Nothing Then
                    If anSets.Count > 0 Then
                        For Each aNamedSet In anSets
                            aViewItem = New ListViewItem
                            aViewItem.Text = aNamedSet.Name
                            aViewItem.ImageIndex = CType(displayImage, Integer)
                            aViewItem.Tag = aNamedSet
                            ListViewControl.Items.Add(aViewItem)
                        Next
                    End If
                End If
            Next
        End If
        ListViewControl.EndUpdate()

    End Sub

End Class
