' Fills the dialog's list view with either the members of one OLAP level or the member properties
' of one level, both resolved from text stored on mvarQueryParameter. Both methods follow the same
' path. First they strip a trailing .MEMBERS from the stored string. Next they resolve the
' dimension, hierarchy and level unique names through ParameterCommonRoutines, falling back to the
' cube's own string parsers. Then they walk the cube's Dimensions, the dimension's Heirarchies and
' the hierarchy's Levels to find the matching objects. Any step that fails shows an Invalid
' Parameter message box and returns with the list left empty, because the list is cleared before
' resolution starts.
Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms.Forms
Imports GarroTix.WinForms.Themes
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Partial Public Class DialogPopupParamHeirarchyMembers
       Inherits C1.Win.C1Ribbon.C1RibbonForm

       ''' <summary>
       ''' Lists every member of the level named by MdxParameterDefaultValue, each row captioned
       ''' with MemberCaption and holding the Member object in Tag.
       ''' </summary>
       Private Sub GetAvailableMemberNames()
           ' All later lookups go through Parent.Cube, so without a parameter, parent or cube the
           ' method returns silently and leaves the list and panel text as they were.
           If mvarQueryParameter Is Nothing Then Exit Sub
           If mvarQueryParameter.Parent Is Nothing Then Exit Sub
           If mvarQueryParameter.Parent.Cube Is Nothing Then Exit Sub

           Dim rpos As Integer
           Dim dimObj As Connectors.MSOlap80.AdomdInterop.Server.Dimension
           Dim dimName As String = ""
           Dim dims As Connectors.MSOlap80.AdomdInterop.Server.Dimensions
           Dim dimOK As Boolean
           Dim hrchyObj As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
           Dim hrchyName As String = ""
           Dim iconIdx As Global.GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
           Dim lvItem As ListViewItem
           Dim lvlObj As Connectors.MSOlap80.AdomdInterop.Server.Level
           Dim lvlName As String = ""
           Dim mbrObj As Connectors.MSOlap80.AdomdInterop.Server.Member
           Dim mbrs As Connectors.MSOlap80.AdomdInterop.Server.Members
           Dim errorString As String = ""
           Dim mbrName As String = ""

           Me.PanelTop.PanelText = "Available Members"

           ' Cleared before any lookup so that an early exit on a bad parameter leaves an empty
           ' list rather than rows from an earlier call.
           Me.ListViewControl.Items.Clear()

           dimObj = Nothing
           hrchyObj = Nothing
           lvlObj = Nothing

           mbrName = ""
           dimOK = False

           ' Len(".MEMBERS") is 8, so a default value such as "[Time].[Year].MEMBERS" loses its
           ' last 8 characters and becomes "[Time].[Year]"; the comparison is against the
           ' upper-case suffix.
           If Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS")) = UCase(".MEMBERS") Then
               mbrName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, Len(mvarQueryParameter.MdxParameterDefaultValue) - Len(".MEMBERS"))
           Else
               mbrName = mvarQueryParameter.MdxParameterDefaultValue
               ' When the suffix is not at the very end (for example another letter case, or more
               ' text after it), IndexOf on the upper-cased copy finds it anywhere. Its zero-based
               ' index equals the number of characters before it, so Left keeps exactly the text
               ' ahead of ".MEMBERS". A match at index 0 is ignored and the whole value is kept.
               rpos = mbrName.ToUpper.IndexOf(".MEMBERS")
               If rpos > 0 Then
                   mbrName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, rpos)
               End If
           End If

           ' The helper works on the trimmed member name. The cube fallbacks below are given the
           ' untrimmed MdxParameterDefaultValue instead.
           dimName = Global.GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines.GetMemberDimensionName(mvarQueryParameter.Parent.Cube, mbrName, 0)

           ' InStr is one-based, so Left(dimName, rpos) keeps everything through the closing
           ' bracket of the first part: "[Time].[Year]" gives rpos 6 and becomes "[Time]". A name
           ' with no "].[" is left whole.
           rpos = InStr(1, dimName, "].[")
           If rpos > 0 Then
               dimName = Microsoft.VisualBasic.Strings.Left(dimName, rpos)
           End If

           If dimName = "" Then
               dimName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
           End If

           ' Each of the three names (dimension, hierarchy, level) must be non-empty after its
           ' fallback, or the method stops with a message before touching the cube's collections.
           If dimName = "" Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           hrchyName = Global.GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines.GetMemberHierarchyName(mvarQueryParameter.Parent.Cube, mbrName, 0)

           If hrchyName = "" Then
               hrchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
           End If

           If hrchyName = "" Then
               errorString = "Could not find the heirarchy name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           lvlName = Global.GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines.GetMemberLevelName(mvarQueryParameter.Parent.Cube, mbrName, 0)

           If lvlName = "" Then
               lvlName = mvarQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
           End If

           If lvlName = "" Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' The null and empty checks on Dimensions, and the linear search by UniqueName, run
           ' only when the cube is present. The search needs an exact, case-sensitive string match
           ' with the trimmed dimName.
           If Not mvarQueryParameter.Parent.Cube Is Nothing Then
               dims = mvarQueryParameter.Parent.Cube.Dimensions

               If dims Is Nothing Then
                   errorString = "Could not find the dimension name from the default value." + vbCrLf
                   MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   Exit Sub
               End If

               If dims.Count <= 0 Then
                   errorString = "Could not find the dimension name from the default value." + vbCrLf
                   MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   Exit Sub
               End If

               ' first find the dimension
               For Each dimObj In dims
                   ' dimOK, not dimObj, records the match. After a full pass with no match the
                   ' loop variable still holds the last dimension visited, which is why it is set
                   ' to Nothing before the fallback lookup.
                   If dimObj.UniqueName.Equals(dimName) Then
                       dimOK = True
                       Exit For
                   End If
               Next
           End If

           ' could not find correct dimension, so see if we can still get it by
           ' allowing a user specified dimension (i.e. not on the cube
           If Not dimOK Then
               dimObj = Nothing
               ' The fallback parses the full default value through the cube and accepts any
               ' non-null dimension it returns, even one not found in Dimensions.
               dimObj = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterDefaultValue)
               If Not dimObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' Reached only with dimOK True, so dimObj is normally set here; this guards the
           ' dereferences of dimObj.HasTrueHierarchies and Heirarchies that follow.
           If dimObj Is Nothing Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' dimOK is reused as the found flag for the hierarchy search and later for the level
           ' search.
           dimOK = False
           ' With true hierarchies every hierarchy is compared by UniqueName. Otherwise only the
           ' first entry is checked, and it must still match hrchyName exactly before it is taken
           ' without the fallback.
           If dimObj.HasTrueHierarchies Then
               For Each hrchyObj In dimObj.Heirarchies
                   If hrchyObj.UniqueName.Equals(hrchyName) Then
                       dimOK = True
                       Exit For
                   End If
               Next
           Else
               If Not dimObj.Heirarchies(0) Is Nothing Then
                   hrchyObj = dimObj.Heirarchies(0)
                   If hrchyObj.UniqueName.Equals(hrchyName) Then
                       dimOK = True
                   End If
               End If
           End If

           If Not dimOK Then
               hrchyObj = Nothing
               ' As with the dimension, the cube's string parser is the last resort, and its
               ' result is not checked against dimObj's hierarchies.
               hrchyObj = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterDefaultValue)
               If Not hrchyObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the hierarchies for this dimension from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' The level search dereferences Levels and iterates it, so a null or empty collection
           ' is rejected first with its own message.
           If hrchyObj.Levels Is Nothing Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If hrchyObj.Levels.Count <= 0 Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           dimOK = False
           ' Same pattern as the dimension search: an exact UniqueName match, otherwise lvlObj is
           ' cleared and the cube parses the full default value.
           For Each lvlObj In hrchyObj.Levels
               If lvlObj.UniqueName.Equals(lvlName) Then
                   dimOK = True
                   Exit For
               End If
           Next
           If Not dimOK Then
               lvlObj = Nothing
               lvlObj = mvarQueryParameter.Parent.Cube.GetLevelFromString(mvarQueryParameter.MdxParameterDefaultValue)
               If Not lvlObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the level for the heirarchy from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' A level whose Cardinality reaches the server's LargeLevelTreshold gets its members
           ' through SelectLevelMembers. Smaller levels use AdomdMembers directly. For example,
           ' with a threshold of 1000, a level of 1000 members takes the first branch and one of
           ' 999 takes the second.
           If lvlObj.Cardinality >= lvlObj.Server.LargeLevelTreshold Then
               mbrs = SelectLevelMembers(lvlObj)
           Else
               mbrs = lvlObj.AdomdMembers
           End If

           'populate list


           Me.ListViewControl.BeginUpdate()
           If (Not mbrs Is Nothing) AndAlso (mbrs.Count > 0) Then
               'populate listview
               For Each mbrObj In mbrs
                   lvItem = New ListViewItem
                   lvItem.Text = mbrObj.MemberCaption
                   ' A member with no MemberExpression gets the plain Member icon; a member with
                   ' any expression text gets the Expression icon.
                   If mbrObj.MemberExpression = "" Then
                       iconIdx = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member
                   Else
                       iconIdx = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Expression
                   End If
                   lvItem.ImageIndex = iconIdx
                   ' The Member object travels with its row, so the chosen item can be read back
                   ' from the list without another cube lookup.
                   lvItem.Tag = mbrObj
                   Me.ListViewControl.Items.Add(lvItem)
               Next
           End If
           Me.ListViewControl.EndUpdate()
       End Sub

       ''' <summary>
       ''' Lists the level properties of the level named by MdxParameterMemberPropertyLevelName,
       ''' each row captioned with the property's Caption and holding the LevelProperty object in
       ''' Tag.
       ''' </summary>
       Private Sub GetAvailableMemberPropertyNames()
           If mvarQueryParameter Is Nothing Then Exit Sub
           If mvarQueryParameter.Parent Is Nothing Then Exit Sub
           If mvarQueryParameter.Parent.Cube Is Nothing Then Exit Sub

           Dim rpos As Integer
           Dim dimObj As Connectors.MSOlap80.AdomdInterop.Server.Dimension
           Dim dimName As String = ""
           Dim dims As Connectors.MSOlap80.AdomdInterop.Server.Dimensions
           Dim dimOK As Boolean
           Dim hrchyObj As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
           Dim hrchyName As String = ""
           Dim iconIdx As Global.GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
           Dim lvItem As ListViewItem
           Dim lvlObj As Connectors.MSOlap80.AdomdInterop.Server.Level
           Dim lvlName As String = ""
           Dim mbrPropObj As Connectors.MSOlap80.AdomdInterop.Server.LevelProperty
           Dim errorString As String = ""
           Dim lvlString As String = ""

           Me.PanelTop.PanelText = "Available Member Property Names"

           Me.ListViewControl.Items.Clear()

           dimObj = Nothing
           hrchyObj = Nothing
           lvlObj = Nothing

           lvlString = ""
           dimOK = False

           ' Only a trailing ".MEMBERS" is stripped here. Unlike the member list above, there is
           ' no search for the suffix elsewhere in the string, so "[Time].[Year].MEMBERS" becomes
           ' "[Time].[Year]" but other forms pass through unchanged.
           If Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterMemberPropertyLevelName, Len(".MEMBERS")) = UCase(".MEMBERS") Then
               lvlString = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterMemberPropertyLevelName, Len(mvarQueryParameter.MdxParameterMemberPropertyLevelName) - Len(".MEMBERS"))
           Else
               lvlString = mvarQueryParameter.MdxParameterMemberPropertyLevelName
           End If

           ' The level-based helpers take the level string with no extra argument, while the
           ' member-based helpers above also take 0. The dimension result is cut at the first
           ' "].[" the same way, so "[Time].[Year]" yields "[Time]".
           dimName = Global.GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines.GetLevelDimensionName(mvarQueryParameter.Parent.Cube, lvlString)

           rpos = InStr(1, dimName, "].[")
           If rpos > 0 Then
               dimName = Microsoft.VisualBasic.Strings.Left(dimName, rpos)
           End If

           If dimName = "" Then
               dimName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
           End If

           If dimName = "" Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           hrchyName = Global.GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines.GetLevelHierarchyName(mvarQueryParameter.Parent.Cube, lvlString)

           If hrchyName = "" Then
               hrchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
           End If

           If hrchyName = "" Then
               errorString = "Could not find the heirarchy name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' The trimmed string itself is used as the level unique name. No helper resolves it, so
           ' only an empty value is rejected here.
           lvlName = lvlString

           If lvlName = "" Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If Not mvarQueryParameter.Parent.Cube Is Nothing Then
               dims = mvarQueryParameter.Parent.Cube.Dimensions

               If dims Is Nothing Then
                   errorString = "Could not find the dimension name from the default value." + vbCrLf
                   MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   Exit Sub
               End If

               If dims.Count <= 0 Then
                   errorString = "Could not find the dimension name from the default value." + vbCrLf
                   MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   Exit Sub
               End If

               ' first find the dimension
               For Each dimObj In dims
                   If dimObj.UniqueName.Equals(dimName) Then
                       dimOK = True
                       Exit For
                   End If
               Next
           End If

           ' could not find correct dimension, so see if we can still get it by
           ' allowing a user specified dimension (i.e. not on the cube
           If Not dimOK Then
               dimObj = Nothing
               ' The cube fallbacks in this method all parse the untrimmed
               ' MdxParameterMemberPropertyLevelName, while the searches compare against the
               ' trimmed names.
               dimObj = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
               If Not dimObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If dimObj Is Nothing Then
               errorString = "Could not find the dimension name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           dimOK = False
           ' Hierarchy selection matches the member list: search all hierarchies when the
           ' dimension has true hierarchies, otherwise test only the first one, then fall back to
           ' the cube parser.
           If dimObj.HasTrueHierarchies Then
               For Each hrchyObj In dimObj.Heirarchies
                   If hrchyObj.UniqueName.Equals(hrchyName) Then
                       dimOK = True
                       Exit For
                   End If
               Next
           Else
               If Not dimObj.Heirarchies(0) Is Nothing Then
                   hrchyObj = dimObj.Heirarchies(0)
                   If hrchyObj.UniqueName.Equals(hrchyName) Then
                       dimOK = True
                   End If
               End If
           End If

           If Not dimOK Then
               hrchyObj = Nothing
               hrchyObj = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
               If Not hrchyObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the hierarchies for this dimension from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If hrchyObj.Levels Is Nothing Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If hrchyObj.Levels.Count <= 0 Then
               errorString = "Could not find the level name from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           dimOK = False
           For Each lvlObj In hrchyObj.Levels
               ' The level must match lvlString exactly, including its brackets and letter case,
               ' or the cube parser is tried on the full property-level string.
               If lvlObj.UniqueName.Equals(lvlName) Then
                   dimOK = True
                   Exit For
               End If
           Next
           If Not dimOK Then
               lvlObj = Nothing
               lvlObj = mvarQueryParameter.Parent.Cube.GetLevelFromString(mvarQueryParameter.MdxParameterMemberPropertyLevelName)
               If Not lvlObj Is Nothing Then
                   dimOK = True
               End If
           End If

           If Not dimOK Then
               errorString = "Could not find the level for the heirarchy from the default value." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           ' A level with a null or empty LevelProperties collection stops with a message, so the
           ' loop below always has at least one property to add.
           If lvlObj.LevelProperties Is Nothing Then
               errorString = "Could not find the level properties for the level." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           If lvlObj.LevelProperties.Count <= 0 Then
               errorString = "Could not find the level properties for the level." + vbCrLf
               MessageBox.Show(Me, errorString, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
               Exit Sub
           End If

           'populate list


           Me.ListViewControl.BeginUpdate()
           For Each mbrPropObj In lvlObj.LevelProperties
               lvItem = New ListViewItem
               lvItem.Text = mbrPropObj.Caption
               ' Every row gets the same LevelProperty icon, since properties have no member or
               ' expression distinction.
               iconIdx = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.LevelProperty
               lvItem.ImageIndex = iconIdx
               lvItem.Tag = mbrPropObj
               Me.ListViewControl.Items.Add(lvItem)
           Next
           Me.ListViewControl.EndUpdate()
       End Sub

   End Class
