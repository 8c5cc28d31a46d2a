' Fills the dialog's list view with the choices for an MDX query parameter: either the distinct
' values of one member property on a level, or the measures of the cube's measure dimension. Both
' methods take a unique name from mvarQueryParameter and strip an upper-case ".MEMBERS" suffix
' from it. They then resolve dimension, hierarchy and level names through ParameterCommonRoutines,
' falling back to the cube's own string lookups, and walk the cube's dimension, hierarchy and
' level objects to find matching entries. A failed step shows an "Invalid Parameter" message box
' and returns, leaving the list empty because it is cleared first. Both share the form's PanelTop
' and ListViewControl. The measures method also fills the form-level mvarInternalMeasures
' collection, which it creates on first use and appends to without resetting.
Option Strict Off
Option Explicit On 

Imports C1.Win.C1Ribbon
Imports C1.Win.C1FlexGrid

Imports GarroTix.Common.Style
Imports GarroTix.Common.Style.StyleTypes
Imports GarroTix.Common.Events
Imports GarroTix.Common.Constants
Imports GarroTix.Common.ErrorHandling
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.EditorControlBase
Imports GarroTix.Strings
Imports GarroTix.Editors.MSOlap80.MdxEditorControl
Imports GarroTix.Common.Tooltips

Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Lists the distinct values of the parameter's member property. The level comes from
    ''' MdxParameterMemberPropertyLevelName and the property from
    ''' MdxParameterMemberPropertyUniqueName. Each value becomes a list item whose text and Tag are
    ''' the value string.
    ''' </summary>
    Private Sub GetAvailableMemberPropertyValues()

        Dim index As Integer

        Dim mvarDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing
        Dim mvarDimName As String = ""
        Dim mvarDimColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions
        Dim mvarFoundDim As Boolean
        Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        Dim mvarHeirarchyName As String = ""
        Dim mvarIcon16 As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
        Dim mvarmvarListItem As ListViewItem
        Dim mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim mvarLevelName As String = ""
        Dim mvarMembers As GarroTix.Strings.StringCollection
        Dim mvarParamName As String
        Dim mvarTempString As String
        Dim mvarTemp As String

        mvarTemp = ""
        mvarTempString = ""
        mvarFoundDim = False
        ' The list is cleared before any validation, so every early Exit Sub below leaves it empty
        ' under the new heading.
        PanelTop.PanelText = "Available Member Property Values"
        ListViewControl.Items.Clear()

        ' UCase of a literal is just ".MEMBERS", and the string comparison is case-sensitive, so
        ' only an upper-case suffix is stripped. Example: "[Time].[Year].MEMBERS" minus its last 8
        ' characters becomes "[Time].[Year]".
        If Microsoft.VisualBasic.Right(mvarQueryParameter.MdxParameterMemberPropertyLevelName, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            mvarTemp = Microsoft.VisualBasic.Left(mvarQueryParameter.MdxParameterMemberPropertyLevelName, Len(mvarQueryParameter.MdxParameterMemberPropertyLevelName) - Len(".MEMBERS"))
        Else
            mvarTemp = mvarQueryParameter.MdxParameterMemberPropertyLevelName
        End If

        ' The stripped name is used here; the fallback lookups further down use the original
        ' string, suffix included.
        mvarDimName = ParameterCommonRoutines.GetLevelDimensionName(mvarQueryParameter.Parent.Cube, mvarTemp)

        ' Keeps only the first bracketed part. For "[Time].[Year]", InStr finds "].[" at position
        ' 6, and Left(…, 6) yields "[Time]", the closing bracket included.
        index = InStr(1, mvarDimName, "].[")
        If index > 0 Then mvarDimName = Microsoft.VisualBasic.Left(mvarDimName, index)
        If mvarDimName = "" Then
            mvarDimName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
        End If

        If mvarDimName = "" Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The hierarchy name is not truncated like the dimension name. It is later compared whole
        ' against Heirarchy.UniqueName.
        mvarHeirarchyName = ParameterCommonRoutines.GetLevelHierarchyName(mvarQueryParameter.Parent.Cube, mvarTemp)
        If mvarHeirarchyName = "" Then
            mvarHeirarchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
        End If

        If mvarHeirarchyName = "" Then
            mvarTempString = "Could not find the heirarchy name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The stripped parameter string itself serves as the level name. It must exactly equal a
        ' Level.UniqueName further down, otherwise the GetLevelFromString fallback is used.
        mvarLevelName = mvarTemp
        If mvarLevelName = "" Then
            mvarTempString = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Find the dimension - will need the dimension in order to find the heirarchy
        If Not mvarQueryParameter.Parent.Cube Is Nothing Then
            mvarDimColl = mvarQueryParameter.Parent.Cube.Dimensions
            If mvarDimColl Is Nothing Then
                mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf mvarDimColl.Count <= 0 Then
                mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' String.Equals is an ordinal, case-sensitive match, so "[time]" will not find
            ' "[Time]".
            For Each mvarDimension In mvarDimColl
                If mvarDimension.UniqueName.Equals(mvarDimName) Then
                    mvarFoundDim = True
                    Exit For
                End If
            Next
        End If

        If Not mvarFoundDim Then
            ' If not found within the cube, try to get it from the Parameter dimension
            mvarDimension = Nothing
            ' Fallback: asks the cube to resolve the dimension directly from the unstripped level
            ' name when the collection search found no exact match.
            mvarDimension = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
            If Not mvarDimension Is Nothing Then mvarFoundDim = True
        End If

        ' If still not found, get out
        If Not mvarFoundDim Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Guards against the found flag being set while the dimension object is still Nothing,
        ' before its members are dereferenced.
        If mvarDimension Is Nothing Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The same flag is reused for the hierarchy search and again for the level search, so it
        ' is reset before each one.
        mvarFoundDim = False
        ' With true hierarchies, every hierarchy is searched by unique name. Otherwise only the
        ' first hierarchy is compared.
        If mvarDimension.HasTrueHierarchies Then
            For Each mvarHeirarchy In mvarDimension.Heirarchies
                If mvarHeirarchy.UniqueName.Equals(mvarHeirarchyName) Then
                    mvarFoundDim = True
                    Exit For
                End If
            Next
        Else
            If Not mvarDimension.Heirarchies(0) Is Nothing Then
                mvarHeirarchy = mvarDimension.Heirarchies(0)
                If mvarHeirarchy.UniqueName.Equals(mvarHeirarchyName) Then
                    mvarFoundDim = True
                End If
            End If
        End If

        If Not mvarFoundDim Then
            ' If not found within the cube, try to get it from the Parameter heirarchy
            mvarHeirarchy = Nothing
            ' Fallback: resolves the hierarchy from the unstripped level name, just as the
            ' dimension fallback does.
            mvarHeirarchy = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
            If Not mvarHeirarchy Is Nothing Then mvarFoundDim = True
        End If

        If Not mvarFoundDim Then
            mvarTempString = "Could not find the hierarchies for this dimension from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A hierarchy with a missing or empty Levels collection stops here, before the loop below
        ' could search it.
        If mvarHeirarchy.Levels Is Nothing Then
            mvarTempString = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf mvarHeirarchy.Levels.Count <= 0 Then
            mvarTempString = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        mvarFoundDim = False
        For Each mvarLevel In mvarHeirarchy.Levels
            If mvarLevel.UniqueName.Equals(mvarLevelName) Then
                mvarFoundDim = True
                Exit For
            End If
        Next

        If Not mvarFoundDim Then
            ' If not found within the cube, try to get it from the Parameter level
            mvarLevel = Nothing
            ' Fallback: the level comes straight from the unstripped string when no level in the
            ' chosen hierarchy matched by unique name.
            mvarLevel = mvarQueryParameter.Parent.Cube.GetLevelFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
            If Not mvarLevel Is Nothing Then mvarFoundDim = True
        End If

        If Not mvarFoundDim Then
            mvarTempString = "Could not find the level for the heirarchy from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Only the property's short name is needed to ask the level for its values, so it is
        ' extracted from the property's unique name.
        mvarParamName = ParameterCommonRoutines.GetMemberPropertyNameFromUniqueName(mvarQueryParameter.MdxParameterMemberPropertyUniqueName)
        If mvarParamName = "" Then
            mvarTempString = "Could not find the Member Property name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A Nothing or empty result exits without a message, leaving the cleared list under the
        ' new heading.
        mvarMembers = mvarLevel.DistinctLevelPropertyValues(mvarParamName, 0)
        If mvarMembers Is Nothing Then
            Exit Sub
        ElseIf mvarMembers.Count <= 0 Then
            Exit Sub
        End If

        ' BeginUpdate and EndUpdate wrap the loop, so the list view repaints once rather than once
        ' per added item.
        ListViewControl.BeginUpdate()
        ' mvarParamName is reused as the loop variable here; the property name is no longer needed
        ' after the query above.
        For Each mvarParamName In mvarMembers
            mvarmvarListItem = New ListViewItem
            mvarmvarListItem.Text = mvarParamName

            ' Every value gets the same image index, 44. With Option Strict Off the integer can be
            ' assigned to the OlapIcons16 variable.
            mvarIcon16 = 44
            mvarmvarListItem.ImageIndex = mvarIcon16
            ' Tag holds the plain value string here, while the measures method stores a Measure
            ' object. Code reading Tag depends on which method filled the list.
            mvarmvarListItem.Tag = mvarParamName

            ListViewControl.Items.Add(mvarmvarListItem)
        Next
        ListViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Lists the measures reachable from the parameter's default value. The value must resolve to a
    ''' dimension in the cube's Dimensions collection that is the measure dimension. Measures are
    ''' gathered from the measure groups on the levels of its first hierarchy.
    ''' </summary>
    Private Sub GetAvailableMeasureNames()

        Dim index As Integer

        Dim mvarDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing
        Dim mvarDimName As String = ""
        Dim mvarDimColl As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions
        Dim mvarFoundDim As Boolean
        Dim mvarHeirarchyName As String = ""
        Dim mvarIcon16 As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
        Dim mvarmvarListItem As ListViewItem
        Dim mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim mvarLevelName As String = ""
        Dim mvarLevels As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Levels
        Dim mvarMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim mvarMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        Dim mvarMeasureGroups As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroups
        Dim mvarMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures
        Dim mvarTempString As String
        Dim mvarTemp As String

        mvarTemp = ""
        mvarTempString = ""
        mvarFoundDim = False
        PanelTop.PanelText = "Available Measures"
        ListViewControl.Items.Clear()

        ' Same upper-case ".MEMBERS" stripping as above, but applied to MdxParameterDefaultValue,
        ' which is treated as a member expression rather than a level name.
        If Microsoft.VisualBasic.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            mvarTemp = Microsoft.VisualBasic.Left(mvarQueryParameter.MdxParameterDefaultValue, Len(mvarQueryParameter.MdxParameterDefaultValue) - Len(".MEMBERS"))
        Else
            mvarTemp = mvarQueryParameter.MdxParameterDefaultValue
        End If

        ' The Member variants of the name routines are used here, each given the stripped string
        ' and 0.
        mvarDimName = ParameterCommonRoutines.GetMemberDimensionName(mvarQueryParameter.Parent.Cube, mvarTemp, 0)

        index = InStr(1, mvarDimName, "].[")
        If index > 0 Then mvarDimName = Microsoft.VisualBasic.Left(mvarDimName, index)
        If mvarDimName = "" Then
            mvarDimName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If mvarDimName = "" Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        mvarHeirarchyName = ParameterCommonRoutines.GetMemberHierarchyName(mvarQueryParameter.Parent.Cube, mvarTemp, 0)
        If mvarHeirarchyName = "" Then
            mvarHeirarchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If mvarHeirarchyName = "" Then
            mvarTempString = "Could not find the heirarchy name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The level name has no fallback: an empty result from GetMemberLevelName ends the method.
        mvarLevelName = ParameterCommonRoutines.GetMemberLevelName(mvarQueryParameter.Parent.Cube, mvarTemp, 0)
        If mvarLevelName = "" Then
            mvarTempString = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Find the dimension - will need the dimension in order to find the heirarchy
        If Not mvarQueryParameter.Parent.Cube Is Nothing Then
            mvarDimColl = mvarQueryParameter.Parent.Cube.Dimensions
            If mvarDimColl Is Nothing Then
                mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf mvarDimColl.Count <= 0 Then
                mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            For Each mvarDimension In mvarDimColl
                If mvarDimension.UniqueName.Equals(mvarDimName) Then
                    mvarFoundDim = True
                    Exit For
                End If
            Next
        End If

        ' Unlike the property-value method, there is no GetDimensionFromString fallback. The
        ' dimension must match one in the cube's collection exactly.
        If Not mvarFoundDim Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If mvarDimension Is Nothing Then
            mvarTempString = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Measures are only gathered when the resolved dimension reports itself as the measure
        ' dimension; any other dimension is rejected here.
        If Not mvarDimension.IsMeasureDimension Then
            mvarTempString = "Could not find the measure dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, mvarTempString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' First, try to find the Members via the Levels collection
        mvarLevels = mvarDimension.Heirarchies(0).Levels
        ' Only the levels of the first hierarchy (index 0) are walked. Missing or empty level
        ' collections skip straight to filling the list, which then shows only what
        ' mvarInternalMeasures already held.
        If Not mvarLevels Is Nothing Then
            If mvarLevels.Count > 0 Then
                For Each mvarLevel In mvarLevels
                    ' For each level, default measure groups are read first and user measure
                    ' groups second, so the list shows measures in that order. Groups with missing
                    ' or empty Measures are skipped.
                    mvarMeasureGroups = mvarLevel.DefaultMeasureGroups
                    If Not mvarMeasureGroups Is Nothing AndAlso mvarMeasureGroups.Count > 0 Then
                        For Each mvarMeasureGroup In mvarMeasureGroups
                            If Not mvarMeasureGroup.Measures Is Nothing AndAlso mvarMeasureGroup.Measures.Count > 0 Then
                                mvarMeasures = mvarMeasureGroup.Measures
                                For Each mvarMeasure In mvarMeasures
                                    ' The shared collection is created on first use. Entries from
                                    ' earlier calls stay in it, and no check for an already-added
                                    ' measure is made here.
                                    If mvarInternalMeasures Is Nothing Then mvarInternalMeasures = New InternalMeasures
                                    mvarInternalMeasures.Add(mvarMeasure)
                                Next
                            End If
                        Next
                    End If

                    ' Cleared before reassignment, so the Nothing test below reflects only the
                    ' user groups of the current level.
                    mvarMeasureGroups = Nothing
                    mvarMeasureGroups = mvarLevel.UserMeasureGroups

                    If Not mvarMeasureGroups Is Nothing AndAlso mvarMeasureGroups.Count > 0 Then
                        For Each mvarMeasureGroup In mvarMeasureGroups
                            If Not mvarMeasureGroup.Measures Is Nothing AndAlso mvarMeasureGroup.Measures.Count > 0 Then
                                mvarMeasures = mvarMeasureGroup.Measures
                                For Each mvarMeasure In mvarMeasures
                                    If mvarInternalMeasures Is Nothing Then mvarInternalMeasures = New InternalMeasures
                                    mvarInternalMeasures.Add(mvarMeasure)
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        End If

        ' The update bracket runs even when there are no measures, so the list is simply left
        ' empty.
        ListViewControl.BeginUpdate()
        ' Items are built from the whole shared collection, not only the measures added during
        ' this call.
        If Not mvarInternalMeasures Is Nothing AndAlso mvarInternalMeasures.Count > 0 Then
            For Each mvarMeasure In mvarInternalMeasures
                mvarmvarListItem = New ListViewItem
                mvarmvarListItem.Text = mvarMeasure.MemberCaption

                ' A measure with an empty MemberExpression gets the plain member icon; one with an
                ' expression gets the icon variant that shows child members.
                If mvarMeasure.MemberExpression = "" Then
                    mvarIcon16 = OlapIcons16.COLLAPSED_HIERARCHY_MEMBER
                Else
                    mvarIcon16 = OlapIcons16.COLLAPSED_HIERARCHY_MEMBER_WITH_CHILD_MEMBERS
                End If

                mvarmvarListItem.ImageIndex = mvarIcon16
                ' The Measure object itself goes into Tag, so a selection handler can reach its
                ' properties without another lookup.
                mvarmvarListItem.Tag = mvarMeasure

                ListViewControl.Items.Add(mvarmvarListItem)
            Next
        End If
        ListViewControl.EndUpdate()

    End Sub

End Class
