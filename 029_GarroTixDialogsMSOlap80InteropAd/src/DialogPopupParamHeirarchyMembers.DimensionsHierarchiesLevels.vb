' Fills a list view with the OLAP objects that a query parameter can choose from, picking the kind
' of object by the parameter's item type. InitialiseControlState sets the button images and
' captions, attaches the icon lists, then hands off to one loader for that item type. The
' dimension, hierarchy and level loaders here all read the cube through mvarQueryParameter.Parent.
' Each clears ListViewControl and adds one item per object, with the object itself in the item's
' Tag. The hierarchy and level loaders parse the parameter's default value to find their target
' and fall back to cube lookups by string; on failure they show a message box and add no items.
' The level loader also stores the hierarchy in mvarHierarchy and calls the InitialiseControlState
' overload, so that overload runs only after the level list is filled.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.My.Resources

Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports System.ComponentModel.Design

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' mvarQueryParameter must already be set before this is called, because the Select below reads
    ''' MdxParameterItemType without checking for Nothing.
    ''' </summary>
    Public Sub InitialiseControlState()
        Try
            ' Any exception from these appearance steps, such as an image index outside
            ' ImageList16 or a missing resource, is caught by the empty Catch. The form then keeps
            ' its designer look and the list still loads.
            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)

            Me.ButtonCancel.Text = CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception

        End Try

        ' Both controls share ImageList16Olap because the loaders assign OlapIcons16 values
        ' directly as ImageIndex. The enum's numeric values must therefore match image positions
        ' in this list.
        Me.ListViewControl.SmallImageList = Me.ImageList16Olap
        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        ' Exactly one loader runs for each item type. QueryParamItemTypeUnknown, and any value not
        ' listed, leaves the list as it is.
        Select Case (mvarQueryParameter.MdxParameterItemType)
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeChildMember
                Me.GetAvailableChildMemberNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeDimension
                Me.GetAvailableDimensionNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeFunction
                Me.GetAvailableFunctions()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeHeirarchy
                Me.GetAvailableHierarchyNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeLevel
                Me.GetAvailableLevelNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeLevelMember
                Me.GetAvailableMemberNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeMeasure
                Me.GetAvailableMeasureNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeMemberProperty
                Me.GetAvailableMemberPropertyNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeMemberPropertyValue
                Me.GetAvailableMemberPropertyValues()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeServerSet
                Me.GetAvailableServerSetNames()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.QueryParamItemTypeUnknown
                'Nothing
        End Select

    End Sub

    ''' <summary>
    ''' Lists every dimension of the cube. Unlike the other loaders it exits silently with no
    ''' message. When the parameter, parent or cube is missing, it exits before the Clear, so any
    ''' items already in the list stay.
    ''' </summary>
    Private Sub GetAvailableDimensionNames()
        If (mvarQueryParameter Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent.Cube Is Nothing) Then Exit Sub

        Me.PanelTop.PanelText = "Available Dimensions"

        Me.ListViewControl.Items.Clear()

        Dim objDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions
        objDimensions = mvarQueryParameter.Parent.Cube.Dimensions
        ' An empty or absent collection leaves the list cleared but empty.
        If (objDimensions Is Nothing) Then Exit Sub
        If (objDimensions.Count <= 0) Then Exit Sub

        For Each objDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In objDimensions
            Dim enumTypeOfIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
            ' IsStandardDimension is tested first, so a standard dimension gets a normal or
            ' virtual icon even if it also reports time or measure. A non-standard dimension is
            ' checked for time, then measure, then falls back to normal. For example, a
            ' non-standard, non-time measure dimension gets Dimension_Measure.
            If (objDimension.IsStandardDimension) Then
                If (objDimension.IsVirtual) Then
                    enumTypeOfIcon = OlapIcons16.Dimension_VirtualNormal
                Else
                    enumTypeOfIcon = OlapIcons16.Dimension_Normal
                End If
            Else
                If (objDimension.IsTimeDimension) Then
                    enumTypeOfIcon = OlapIcons16.Dimension_Time
                Else
                    If (objDimension.IsMeasureDimension) Then
                        enumTypeOfIcon = OlapIcons16.Dimension_Measure
                    Else
                        enumTypeOfIcon = OlapIcons16.Dimension_Normal
                    End If
                End If
            End If

            'Add the dimension to the list
            Dim objItem As New ListViewItem()
            ' The enum value doubles as the index into ImageList16Olap.
            objItem.ImageIndex = enumTypeOfIcon
            objItem.Text = objDimension.Name
            ' Keeping the dimension object in Tag lets selection code read it back without looking
            ' up the name again.
            objItem.Tag = objDimension
            Me.ListViewControl.Items.Add(objItem)
        Next
    End Sub

    ''' <summary>
    ''' Finds one dimension from the parameter's default value and lists its hierarchies.
    ''' </summary>
    Private Sub GetAvailableHierarchyNames()
        If (mvarQueryParameter Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent.Cube Is Nothing) Then Exit Sub

        Dim strHeirarchyName As String = ""
        Dim strMessageOutput As String = ""
        Dim blnFound As Boolean = False

        Me.PanelTop.PanelText = "Available Hierarchies"
        Me.ListViewControl.Items.Clear()

        Dim intPosition As Integer = 0

        Dim objDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing

        ' The dimension part is the text before the first "].[". For "[Time].[Year].[1997]" InStr
        ' returns 6, Left keeps "[Time]" minus its last character, which is "[Time", and the
        ' Replace calls below leave "Time".
        intPosition = InStr(1, mvarQueryParameter.MdxParameterDefaultValue, "].[")
        If (intPosition > 0) Then
            strHeirarchyName = Trim(Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, intPosition - 1))
        Else
            ' Without bracketed segments, the text before the first dot is used instead. For
            ' example, "Time.Year" gives position 5 and then "Time".
            intPosition = InStr(1, mvarQueryParameter.MdxParameterDefaultValue, ".")
            If (intPosition > 0) Then
                strHeirarchyName = Trim(Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, intPosition - 1))
            End If
        End If
        ' Brackets are removed because the match below compares against Dimension.Name, which is
        ' unbracketed.
        strHeirarchyName = Replace(strHeirarchyName, "[", "")
        strHeirarchyName = Replace(strHeirarchyName, "]", "")

        ' When parsing finds nothing, for example a default value with no dot at all, the cube's
        ' own parser supplies the name.
        If (strHeirarchyName = "") Then
            strHeirarchyName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If
        If strHeirarchyName = "" Then
            strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
            MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            Dim objDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions
            objDimensions = mvarQueryParameter.Parent.Cube.Dimensions
            If (objDimensions Is Nothing) Then
                strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                If (objDimensions.Count <= 0) Then
                    strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                    MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    ' objDimension is declared outside the loop, so after Exit For it holds the
                    ' matching dimension.
                    For Each objDimension In objDimensions
                        If (objDimension.Name.Equals(strHeirarchyName) = True) Then
                            blnFound = True
                            Exit For
                        End If
                    Next
                    If (blnFound = False) Then
                        ' The reset clears whatever the loop left in objDimension when no name
                        ' matched, so only the fallback lookup's result is used.
                        objDimension = Nothing
                        ' The fallback passes the whole default value to the cube rather than the
                        ' parsed name.
                        objDimension = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterDefaultValue)
                        If Not (objDimension Is Nothing) Then
                            blnFound = True
                        End If
                    End If
                    If (blnFound = False) Then
                        strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                        MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        If (objDimension Is Nothing) Then
                            strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                            MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Else
                            ' With true hierarchies, every hierarchy is listed. Otherwise only the
                            ' first entry is shown. All of them use the same Hierarchy_Normal
                            ' icon.
                            If (objDimension.HasTrueHierarchies = True) Then
                                For Each objHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In objDimension.Heirarchies
                                    Dim enumTypeOfIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                                    enumTypeOfIcon = OlapIcons16.Hierarchy_Normal

                                    'Add the hierarchy to the list
                                    Dim objItem As New ListViewItem()
                                    objItem.ImageIndex = enumTypeOfIcon
                                    objItem.Text = objHeirarchy.Name
                                    objItem.Tag = objHeirarchy
                                    Me.ListViewControl.Items.Add(objItem)
                                Next
                            Else
                                ' A dimension without true hierarchies is represented by its first
                                ' hierarchy alone. If that entry is Nothing, a message is shown
                                ' and the list stays empty.
                                If Not (objDimension.Heirarchies(0) Is Nothing) Then
                                    Dim objHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

                                    objHierarchy = objDimension.Heirarchies(0)
                                    Dim enumTypeOfIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                                    enumTypeOfIcon = OlapIcons16.Hierarchy_Normal

                                    'Add the hierarchy to the list
                                    Dim objItem3 As New ListViewItem()
                                    objItem3.ImageIndex = enumTypeOfIcon
                                    objItem3.Text = objHierarchy.Name
                                    objItem3.Tag = objHierarchy
                                    Me.ListViewControl.Items.Add(objItem3)

                                Else
                                    strMessageOutput = strMessageOutput & "Could not find the hierarchies for this dimension from the default value." & vbCrLf
                                    MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a dimension, then a hierarchy, from the default value and lists that hierarchy's
    ''' levels. Each lookup tries a parsed name first and then a cube lookup by string.
    ''' </summary>
    Private Sub GetAvailableLevelNames()

        If (mvarQueryParameter Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent Is Nothing) Then Exit Sub
        If (mvarQueryParameter.Parent.Cube Is Nothing) Then Exit Sub

        Dim strDimensionName As String = ""
        Dim strHeirarchyName As String = ""
        Dim levelName As String = ""
        Dim strMessageOutput As String = ""
        Dim blnFound As Boolean = False

        Dim enumTypeOfIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16

        Me.ListViewControl.Items.Clear()

        Dim objDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing
        Dim objHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        ' A trailing ".MEMBERS" is stripped so that only the level reference is passed on. For
        ' example, "[Time].[Year].MEMBERS" becomes "[Time].[Year]".
        If (Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS")) = UCase(".MEMBERS")) Then
            levelName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, Len(mvarQueryParameter.MdxParameterDefaultValue) - Len(".MEMBERS"))
        Else
            levelName = mvarQueryParameter.MdxParameterDefaultValue
        End If

        ' The name is cut just after the first "]" of "].[", keeping the closing bracket. For
        ' example, "[Time].[Calendar]" gives position 6 and "[Time]". Brackets are kept because
        ' the match below uses UniqueName, not Name.
        strDimensionName = ParameterCommonRoutines.GetLevelDimensionName(mvarQueryParameter.Parent.Cube, levelName)
        Dim intPosition As Integer = 0
        intPosition = InStr(1, strDimensionName, "].[")
        If (intPosition > 0) Then
            strDimensionName = Microsoft.VisualBasic.Strings.Left(strDimensionName, intPosition)
        End If
        If (strDimensionName = "") Then
            strDimensionName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If
        If strDimensionName = "" Then
            strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
            MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The hierarchy name comes from the level text, with the cube's parser on the full default
        ' value as the fallback. Either way it must be non-empty to go on.
        strHeirarchyName = ParameterCommonRoutines.GetLevelHierarchyName(mvarQueryParameter.Parent.Cube, levelName)
        If (strHeirarchyName = "") Then
            strHeirarchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If
        If strHeirarchyName = "" Then
            strMessageOutput = strMessageOutput & "Could not find the heirarchy name from the default value." & vbCrLf
            MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Not (mvarQueryParameter.Parent.Cube Is Nothing) Then
            Dim objDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions
            objDimensions = mvarQueryParameter.Parent.Cube.Dimensions
            If (objDimensions Is Nothing) Then
                strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If (objDimensions.Count <= 0) Then
                strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
                MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' objDimension is declared outside the loop, so after Exit For it holds the match.
            For Each objDimension In objDimensions
                If (objDimension.UniqueName.Equals(strDimensionName) = True) Then
                    blnFound = True
                    Exit For
                End If
            Next
        End If

        If (blnFound = False) Then
            ' The reset discards whatever the loop left in objDimension when nothing matched, so
            ' only the string lookup decides.
            objDimension = Nothing
            objDimension = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not (objDimension Is Nothing) Then
                blnFound = True
            End If
        End If

        If (blnFound = False) Then
            strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
            System.Windows.Forms.MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If (objDimension Is Nothing) Then
            strMessageOutput = strMessageOutput & "Could not find the dimension name from the default value." & vbCrLf
            System.Windows.Forms.MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' blnFound is reused for the hierarchy search, so it must be cleared after the dimension
        ' search set it.
        blnFound = False

        ' For a dimension with true hierarchies, the hierarchy is chosen by UniqueName. Otherwise
        ' only the first hierarchy is a candidate, and it must still match the resolved name.
        If (objDimension.HasTrueHierarchies = True) Then
            For Each objHeirarchy In objDimension.Heirarchies
                If (objHeirarchy.UniqueName.Equals(strHeirarchyName) = True) Then
                    blnFound = True
                    Exit For
                End If
            Next
        Else
            If Not (objDimension.Heirarchies(0) Is Nothing) Then
                objHeirarchy = objDimension.Heirarchies(0)
                If (objHeirarchy.UniqueName.Equals(strHeirarchyName) = True) Then
                    blnFound = True
                End If
            End If
        End If

        If (blnFound = False) Then
            ' The reset clears any hierarchy left over from the loop or from Heirarchies(0) when
            ' the name did not match.
            objHeirarchy = Nothing
            objHeirarchy = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not (objHeirarchy Is Nothing) Then
                blnFound = True
            End If
        End If

        If (blnFound = False) Then
            strMessageOutput = strMessageOutput & "Could not find the hierarchies for this dimension from the default value." & vbCrLf
            System.Windows.Forms.MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The caption qualifies the hierarchy with its dimension name only when the two unique
        ' names differ. For example, dimension "Time" with hierarchy "Calendar" shows
        ' "Time.Calendar", while a hierarchy named after its dimension shows just its own name.
        If Not (objHeirarchy.DimensionUniqueName = objHeirarchy.UniqueName) Then
            Me.PanelTop.PanelText = objHeirarchy.Dimension.Name & "." & objHeirarchy.Name
        Else
            Me.PanelTop.PanelText = objHeirarchy.Name
        End If

        ' A hierarchy with no levels aborts with a message before anything is added.
        If (objHeirarchy.Levels Is Nothing) Then
            strMessageOutput = strMessageOutput & "Could not find the level name from the default value." & vbCrLf
            System.Windows.Forms.MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If (objHeirarchy.Levels.Count <= 0) Then
            strMessageOutput = strMessageOutput & "Could not find the level name from the default value." & vbCrLf
            System.Windows.Forms.MessageBox.Show(Me, strMessageOutput, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim objLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        For Each objLevel In objHeirarchy.Levels
            ' Depths 0 to 15 map to matching level icons. For example, depth 3 gives Level_3, and
            ' any other depth, such as 16, gives Level_Unknown.
            Select Case (objLevel.Depth)
                Case 0
                    enumTypeOfIcon = OlapIcons16.Level_0
                Case 1
                    enumTypeOfIcon = OlapIcons16.Level_1
                Case 2
                    enumTypeOfIcon = OlapIcons16.Level_2
                Case 3
                    enumTypeOfIcon = OlapIcons16.Level_3
                Case 4
                    enumTypeOfIcon = OlapIcons16.Level_4
                Case 5
                    enumTypeOfIcon = OlapIcons16.Level_5
                Case 6
                    enumTypeOfIcon = OlapIcons16.Level_6
                Case 7
                    enumTypeOfIcon = OlapIcons16.Level_7
                Case 8
                    enumTypeOfIcon = OlapIcons16.Level_8
                Case 9
                    enumTypeOfIcon = OlapIcons16.Level_9
                Case 10
                    enumTypeOfIcon = OlapIcons16.Level_10
                Case 11
                    enumTypeOfIcon = OlapIcons16.Level_11
                Case 12
                    enumTypeOfIcon = OlapIcons16.Level_12
                Case 13
                    enumTypeOfIcon = OlapIcons16.Level_13
                Case 14
                    enumTypeOfIcon = OlapIcons16.Level_14
                Case 15
                    enumTypeOfIcon = OlapIcons16.Level_15
                Case Else
                    enumTypeOfIcon = OlapIcons16.Level_Unknown
            End Select

            'Add the level to the list
            Dim objItem As New ListViewItem()
            objItem.ImageIndex = enumTypeOfIcon
            objItem.Text = objLevel.Name
            ' The Level object in Tag lets selection code read the chosen level back directly.
            objItem.Tag = objLevel
            Me.ListViewControl.Items.Add(objItem)
        Next

        ' This sets the flag on the parameter object itself, so the change persists on
        ' mvarQueryParameter after the dialog is closed. The test that follows reads the flag
        ' back.
        If (mvarQueryParameter.MdxParameterAllowExtendedLevelMember = False) Then
            mvarQueryParameter.MdxParameterAllowExtendedLevelMember = True
        End If
        If (mvarQueryParameter.MdxParameterAllowExtendedLevelMember = True) Then
            ' Tabs are shown and mvarHierarchy is stored before the overload receives the same
            ' hierarchy. This keeps the field and the argument in step for whatever that overload
            ' sets up.
            Me.tabMain.HideTabs = False
            Me.mvarHierarchy = objHeirarchy
            Me.InitialiseControlState(objHeirarchy)
        End If
    End Sub

End Class
