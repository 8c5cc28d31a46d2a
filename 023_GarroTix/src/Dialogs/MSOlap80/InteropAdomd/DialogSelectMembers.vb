' Lets the user narrow the members of an OLAP level, or of a member's level, with a search
' condition on one level property, and then run the search. One constructor takes a start level
' and the other a start member, and the rest of the dialog branches on which of the two is set.
' InitializeControls fills the server/cube labels and the property list, then preselects the first
' property. ButtonLoadDistinctValues fills the value combo from the server, and SetStatus gates OK
' on a chosen property and a non-empty value. OnButtonOkClick builds the search conditions,
' replaces Members, records MDXSearchCommand and hides the form so the caller can read both.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Localization = GarroTix.My.Resources.CubePlayerLocalization
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Modal popup on the shared no-tab dialog base. Callers read Members and MDXSearchCommand after it
''' hides, and the base class's mvarDialogOk tells them whether OK or Cancel ended it.
''' </summary>
Public Class DialogSelectMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Set only by the level constructor. When it is not Nothing, the level branches in
    ''' InitializeControls, ListDistinctMemberProperties and OnButtonOkClick are taken.
    ''' </summary>
    Private mvarStartLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
    ''' <summary>
    ''' Set only by the member constructor. The member branches run when this is set, and
    ''' OnButtonOkClick falls to the member search whenever mvarStartLevel is Nothing.
    ''' </summary>
    Private mvarStartMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
    ''' <summary>
    ''' Holds the members built in the constructor until a successful OK replaces it with the search
    ''' result. Cancel leaves whatever is already here.
    ''' </summary>
    Private mvarMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
    ''' <summary>
    ''' ListView row whose Tag is the LevelProperty used for the property condition. Nothing means
    ''' no valid property is chosen, which keeps OK disabled through SetStatus.
    ''' </summary>
    Private mvarSelectedItem As ListViewItem
    Private mvarSearchString As String = ""
    Private mvarSearchNumber As Integer = 0
    ''' <summary>
    ''' Backing field of PropertyIme, the name of the currently selected property that
    ''' ButtonLoadDistinctValues queries.
    ''' </summary>
    Private mvarPropertyName As String = ""
    ''' <summary>
    ''' MDX text of the last search, copied from the search class right after Search returns in
    ''' OnButtonOkClick.
    ''' </summary>
    Private mvarMDXSearch As String = ""

    ''' <summary>
    ''' Entry point for searching within a whole level. The initial Members collection is built from
    ''' the level with no member.
    ''' </summary>
    Public Sub New(ByRef StartLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        InitializeComponent()
        PrepareHeaderIcons()
        mvarStartLevel = StartLevel
        ' Members starts from the level and no member, so a caller that cancels still gets a
        ' collection tied to the start level.
        mvarMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members(StartLevel, Nothing)
        mvarSelectedItem = Nothing
        ' KeyPreview lets the form's KeyDown handler see Enter and Escape before the focused
        ' control consumes them.
        Me.KeyPreview = True
        Me.InitializeControls()
        Me.InitColors()
    End Sub
    ''' <summary>
    ''' Entry point for searching under a given member. The member's Level and the member itself
    ''' seed the initial Members collection.
    ''' </summary>
    Public Sub New(ByRef StartMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        InitializeComponent()
        PrepareHeaderIcons()
        mvarStartMember = StartMember
        ' Unlike the level constructor, this passes the member itself, so the collection is rooted
        ' at StartMember within its level.
        mvarMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members(StartMember.Level, StartMember)
        mvarSelectedItem = Nothing
        Me.KeyPreview = True
        Me.InitializeControls()
        Me.InitColors()
    End Sub

    ''' <summary>
    ''' Chooses the dialog's visual style from the type of the current ToolStripManager renderer, so
    ''' the popup follows the application theme. The dark and light themes also repaint the header
    ''' and footer panels in a flat grey.
    ''' </summary>
    Private Sub InitColors()
        Try

            Dim is_ok = True
            ' Because is_ok is True, each test reduces to "the renderer is exactly this type".
            ' Derived renderer types do not match and fall to the Else branch.
            If is_ok = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf is_ok = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf is_ok = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf is_ok = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                Me.BackColor = Color.White
            ElseIf is_ok = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
            End If
            ' The form background ends up white whichever branch ran, and also if reading the
            ' renderer type throws.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try


    End Sub
    Public Property SearchString() As String
        Get
            Return mvarSearchString
        End Get
        Set(ByVal value As String)
            mvarSearchString = value
        End Set
    End Property

    Public Property SearchNumber() As Integer
        Get
            Return mvarSearchNumber
        End Get
        Set(ByVal value As Integer)
            mvarSearchNumber = value
        End Set
    End Property
#Region " private enums "
    ''' <summary>
    ''' Values must match the item order of the MaxMembers combo, because SelectedIndex is compared
    ''' directly against them. For example, index 3 is Max_1000 and yields a limit of 1000.
    ''' </summary>
    Private Enum MaxMembersEnum
        Max_50 = 0
        Max_100 = 1
        Max_500 = 2
        Max_1000 = 3
        Max_2000 = 4
        Max_3000 = 5
        Max_5000 = 6
        Max_10000 = 7
        Max_20000 = 8
        Max_30000 = 9
        Max_50000 = 10
        Max_100000 = 11
        MaxUnlimited = 12
    End Enum

#End Region


    ''' <summary>
    ''' Loads the header icon from the embedded resource "Select.Members.ico" into ImageListHeader
    ''' and shows it on PanelTop.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        ImageListHeader.Images.Clear()
        ' 32-bit depth keeps the icon's alpha channel when it is added at 32x32.
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ImageListHeader.ImageSize = New Size(32, 32)

        Dim dllAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim iconStream As System.IO.Stream = dllAssembly.GetManifestResourceStream("Select.Members.ico")
        Dim headerIcon As Icon = New Icon(iconStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(headerIcon, ImageListHeader)
        headerIcon.Dispose()

        ' Images(0) is the icon just added, because the list was cleared first. If the resource is
        ' missing, the Icon constructor throws before this line.
        PanelTop.Image = ImageListHeader.Images(0)
    End Sub

    ''' <summary>
    ''' Copies captions for the form, tabs, labels, group boxes, condition options and buttons from
    ''' the resource class. Any failure is swallowed, leaving the designer texts on the controls it
    ''' did not reach.
    ''' </summary>
    Private Sub ResetLocalization()
        Try

            ' A culture is assigned only when none is set, so a culture chosen elsewhere in the
            ' application is kept.
            If Localization.Culture Is Nothing Then Localization.Culture = Globalization.CultureInfo.CreateSpecificCulture("")

            Me.Text = Localization.DIALOG_SELECT_MEMBERS_CAPTION
            PanelTop.PanelText = Localization.DIALOG_SELECT_MEMBERS_TITLE

            tpGeneral.Title = Localization.TAB_GENERAL
            tpMemberProperties.Title = Localization.TAB_MEMBER_PROPERTIES

            LabelServerName.Text = Localization.ELEMENT_SERVER_NAME
            LabelDatabaseName.Text = Localization.ELEMENT_DATABASE_NAME
            LabelCubeName.Text = Localization.ELEMENT_CUBE_NAME
            LabelHierarchyName.Text = Localization.ELEMENT_DIM_HIER_NAME
            LabelLevelName.Text = Localization.ELEMENT_LEVEL_NAME
            LabelMemberName.Text = Localization.ELEMENT_MEMBER_NAME

            GBReturnedMembers.Text = Localization.GROUP_BOX_RETURN_ONLY_MEMBERS
            GBMaxReturnedMembers.Text = Localization.GROUP_BOX_MAX_NO_MEMBERS_RETURNED
            GBReturnMemberProperties.Text = Localization.GROUP_BOX_RETURN_ONLY_MEMBER_PROPERTIES

            LabelValuetoCompare.Text = Localization.ELEMENT_STRING_VALUE_TO_COMPARE
            LabelValuetoCompare1.Text = Localization.ELEMENT_STRING_VALUE_TO_COMPARE

            MemberSearchBegins.Text = Localization.OPTION_BEGIN_WITH
            MemberSearchContains.Text = Localization.OPTION_CONTAIN
            MemberSearchEnds.Text = Localization.OPTION_END_WITH
            MemberSearchEquals.Text = Localization.OPTION_EQUAL_TO
            MemberSearchSmallerThen.Text = Localization.OPTION_SMALLER_THAN
            MemberSearchSmallerOrEqualTo.Text = Localization.OPTION_SMALLER_THAN_EQUAL_TO
            MemberSearchGreaterThen.Text = Localization.OPTION_GREATER_THAN
            MemberSearchGreaterOrEqualTo.Text = Localization.OPTION_GREATER_THAN_EQUAL_TO

            MemberPropertySearchBegins.Text = Localization.OPTION_BEGIN_WITH
            MemberPropertySearchContains.Text = Localization.OPTION_CONTAIN
            MemberPropertySearchEnds.Text = Localization.OPTION_END_WITH
            MemberPropertySearchEquals.Text = Localization.OPTION_EQUAL_TO
            MemberPropertySearchSmallerThen.Text = Localization.OPTION_SMALLER_THAN
            MemberPropertySearchSmallerOrEqualTo.Text = Localization.OPTION_SMALLER_THAN_EQUAL_TO
            MemberPropertySearchGreaterThen.Text = Localization.OPTION_GREATER_THAN
            MemberPropertySearchGreaterOrEqualTo.Text = Localization.OPTION_GREATER_THAN_EQUAL_TO

            LabelMemberProperties.Text = Localization.TAB_MEMBER_PROPERTIES

            Me.ButtonCancel.Text = Localization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = Localization.ELEMENT_HELP
            Me.ButtonOk.Text = Localization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs once from each constructor after the start object is stored. It localizes the UI, shows
    ''' the start object's path in the labels, fills ListViewMemberProperties with LevelProperty
    ''' tags, and preselects the first one.
    ''' </summary>
    Private Sub InitializeControls()
        ResetLocalization()
        TabControlMain.SelectedPageIndex = 0
        ' Index 0 is Max_50, so both distinct-value loading and the search start with a 50-member
        ' limit.
        MaxMembers.SelectedIndex = 0

        If Not mvarStartLevel Is Nothing Then
            Me.lblServerName.Text = mvarStartLevel.Server.DisplayName
            Me.lblDatabaseName.Text = mvarStartLevel.Database.Name
            Me.lblCubeName.Text = mvarStartLevel.Cube.Name
            Me.lblHierarchyName.Text = mvarStartLevel.Heirarchy.Name
            Me.lblLevelName.Text = mvarStartLevel.Name
            Me.lblMemberName.Text = ""
            Dim anItem As ListViewItem
            ' Each row shows the property name with image index 1 and keeps the LevelProperty in
            ' Tag, which the mouse handlers and OnButtonOkClick cast back.
            For i As Integer = 0 To mvarStartLevel.LevelProperties.Count - 1
                anItem = Me.ListViewMemberProperties.Items.Add(mvarStartLevel.LevelProperties(i).Name, 1)
                anItem.Tag = mvarStartLevel.LevelProperties(i)
            Next
            'aggiungo member_key e member_caption
            Dim nlp As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_KEY"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_KEY", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_CAPTION"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_CAPTION", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_NAME"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_NAME", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_UNIQUE_NAME"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_UNIQUE_NAME", 1)
            anItem.Tag = nlp
        End If
        ' For a start member, the listed properties come from the level below the member's parent
        ' level when there is one, otherwise from the member's own level.
        If Not mvarStartMember Is Nothing Then
            Me.lblServerName.Text = mvarStartMember.Server.DisplayName
            Me.lblDatabaseName.Text = mvarStartMember.Database.Name
            Me.lblCubeName.Text = mvarStartMember.Cube.Name
            Me.lblHierarchyName.Text = mvarStartMember.Heirarchy.Name
            Me.lblLevelName.Text = mvarStartMember.Level.Name
            Me.lblMemberName.Text = mvarStartMember.Name
            Dim anItem As ListViewItem
            ' SelectMemberProperties applies the same NextLevel test when loading distinct values,
            ' but it falls back to ParentLevel rather than Level.
            If Not mvarStartMember.ParentLevel.NextLevel Is Nothing Then
                For i As Integer = 0 To mvarStartMember.ParentLevel.NextLevel.LevelProperties.Count - 1
                    anItem = Me.ListViewMemberProperties.Items.Add(mvarStartMember.ParentLevel.NextLevel.LevelProperties(i).Name, 1)
                    anItem.Tag = mvarStartMember.ParentLevel.NextLevel.LevelProperties(i)
                Next
            Else
                For i As Integer = 0 To mvarStartMember.Level.LevelProperties.Count - 1
                    anItem = Me.ListViewMemberProperties.Items.Add(mvarStartMember.Level.LevelProperties(i).Name, 1)
                    anItem.Tag = mvarStartMember.Level.LevelProperties(i)
                Next
            End If

            'aggiungo member_key e member_caption
            Dim nlp As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_KEY"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_KEY", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_CAPTION"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_CAPTION", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_NAME"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_NAME", 1)
            anItem.Tag = nlp
            nlp = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(mvarStartLevel)
            nlp.Name = "MEMBER_UNIQUE_NAME"
            anItem = Me.ListViewMemberProperties.Items.Add("MEMBER_UNIQUE_NAME", 1)
            anItem.Tag = nlp

        End If
        ' The first property is preselected so the dialog opens with a usable condition. With an
        ' empty list the load button is disabled and mvarSelectedItem stays Nothing.
        If Me.ListViewMemberProperties.Items.Count > 0 Then
            Me.ListViewMemberProperties.Items(0).Selected = True
            mvarSelectedItem = ListViewMemberProperties.Items(0)
            PropertyIme = Me.ListViewMemberProperties.Items(0).Text
        Else
            ButtonLoadDistinctValues.Enabled = False
        End If
        'seleziono i valori della prima property
        Try
            ' Uses the manual handler rather than the MouseDown handler because there is no mouse
            ' position: it works from mvarSelectedItem and ignores its event argument, which here
            ' is Nothing.
            ListViewMemberProperties_MouseDown_Manual(Me, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the MemberPropertySearchValue combo with the distinct values of one property so the
    ''' user can pick instead of typing. Any earlier text and items are cleared first.
    ''' </summary>
    Private Sub ListDistinctMemberProperties(ByVal myPropertyName As String)
        MemberPropertySearchValue.Text = ""
        MemberPropertySearchValue.Items.Clear()
        Dim maxCount As Integer
        ' Translates the MaxMembers index into a row limit. For example, index 6 (Max_5000) gives
        ' 5000. An index outside 0 to 12, such as -1, leaves maxCount at 0.
        Select Case MaxMembers.SelectedIndex
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_50
                maxCount = 50
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_100
                maxCount = 100
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_1000
                maxCount = 1000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_10000
                maxCount = 10000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_100000
                maxCount = 100000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_2000
                maxCount = 2000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_20000
                maxCount = 20000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_3000
                maxCount = 3000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_30000
                maxCount = 30000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_5000
                maxCount = 5000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_50000
                maxCount = 50000
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.Max_500
                maxCount = 500
            Case GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembers.MaxMembersEnum.MaxUnlimited
                ' Unlimited is 2147483646, one less than Integer.MaxValue.
                maxCount = 2147483646
        End Select
        Me.Cursor = Cursors.WaitCursor
        Dim distinctPropertyValues As GarroTix.Strings.StringCollection = Nothing

        ' In the level path the limit is not passed: DistinctLevelPropertyValues receives 0 on
        ' both sides of the ServerType test.
        If Not mvarStartLevel Is Nothing Then
            If mvarStartLevel.ServerType Then
                distinctPropertyValues = Me.mvarStartLevel.DistinctLevelPropertyValues(myPropertyName, 0)
            Else
                distinctPropertyValues = Me.mvarStartLevel.DistinctLevelPropertyValues(myPropertyName, 0)
            End If
        End If
        ' In the member path maxCount is passed through the member overload of
        ' SelectMemberProperties, which picks the level to query.
        If Not mvarStartMember Is Nothing Then
            distinctPropertyValues = SelectMemberProperties(mvarStartMember, myPropertyName, maxCount)
        End If
        ' A Nothing result leaves the combo empty, and the wait cursor is reset either way.
        If Not distinctPropertyValues Is Nothing Then
            For i As Integer = 0 To distinctPropertyValues.Count - 1 Step 1
                MemberPropertySearchValue.Items.Add(distinctPropertyValues(i))
            Next i
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Level overload: returns the distinct values of PropertyName on StartLevel, capped by
    ''' MaxMemberCount.
    ''' </summary>
    Private Function SelectMemberProperties(ByVal StartLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByVal PropertyName As String, ByVal MaxMemberCount As Integer) As GarroTix.Strings.StringCollection
        Return StartLevel.DistinctLevelPropertyValues(PropertyName, MaxMemberCount)
    End Function

    ''' <summary>
    ''' Member overload: queries the level below StartMember's parent level when one exists,
    ''' otherwise the parent level itself.
    ''' </summary>
    Private Function SelectMemberProperties(ByVal StartMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByVal PropertyName As String, ByVal MaxMemberCount As Integer) As GarroTix.Strings.StringCollection
        If Not StartMember.ParentLevel.NextLevel Is Nothing Then
            Return StartMember.ParentLevel.NextLevel.DistinctLevelPropertyValues(PropertyName, MaxMemberCount)
        Else
            Return StartMember.ParentLevel.DistinctLevelPropertyValues(PropertyName, MaxMemberCount)
        End If
    End Function

    ''' <summary>
    ''' Enables OK when a property row is selected and the property value text is not empty, and
    ''' disables it otherwise. The member search text does not count, so an empty MemberSearchValue
    ''' still allows OK.
    ''' </summary>
    Private Sub SetStatus()
        Me.ButtonOk.Enabled = mvarSelectedItem IsNot Nothing AndAlso Me.MemberPropertySearchValue.Text <> ""
    End Sub

    ''' <summary>
    ''' Initial collection from the constructor until OK succeeds, then the result of
    ''' LevelSearch.Search or MemberSearch.Search.
    ''' </summary>
    Public ReadOnly Property Members() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Get
            Return mvarMembers
        End Get
    End Property

    ''' <summary>
    ''' Returns the ListView item under a client point only if the point also lies inside that
    ''' item's Bounds rectangle, else Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim anItem As ListViewItem = ListViewMemberProperties.GetItemAt(x, y)
        If Not anItem Is Nothing Then
            Dim anotherPoint As New Point
            anotherPoint.X = x
            anotherPoint.Y = y
            ' GetItemAt can return the row for a point outside the item's own bounds, so the
            ' Bounds check narrows the hit to the item area.
            If anItem.Bounds.Contains(anotherPoint) Then Return anItem
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' One handler covers typing in the member search box and picking a value from the property
    ''' combo, so OK tracks both.
    ''' </summary>
    Private Sub SearchValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MemberSearchValue.TextChanged, MemberPropertySearchValue.SelectedIndexChanged
        SetStatus()
    End Sub

    Private Sub MemberPropertySearchValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MemberPropertySearchValue.TextChanged
        SetStatus()
    End Sub
    ''' <summary>
    ''' Handles a click in the property list. All property-condition options are disabled first,
    ''' then re-enabled only when the click lands on a row tagged with a LevelProperty.
    ''' </summary>
    Private Sub ListViewMemberProperties_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewMemberProperties.MouseDown
        MemberPropertySearchEquals.Enabled = False
        MemberPropertySearchContains.Enabled = False
        MemberPropertySearchBegins.Enabled = False
        MemberPropertySearchEnds.Enabled = False
        MemberPropertySearchValue.Enabled = False
        MemberPropertySearchSmallerThen.Enabled = False
        MemberPropertySearchSmallerOrEqualTo.Enabled = False
        MemberPropertySearchGreaterThen.Enabled = False
        MemberPropertySearchGreaterOrEqualTo.Enabled = False
        ' The selection is cleared before the hit test, so a click on empty space leaves no
        ' property chosen and SetStatus then disables OK.
        mvarSelectedItem = Nothing
        If ListViewMemberProperties.Items Is Nothing Then
            Return
        End If
        If ListViewMemberProperties.Items.Count <= 0 Then
            Return
        End If
        ' Mouse coordinates come from e, which is why InitializeControls calls the manual variant
        ' instead of this one.
        mvarSelectedItem = NodeHitTest(e.X, e.Y)
        If mvarSelectedItem Is Nothing Then Return
        If mvarSelectedItem.Tag Is Nothing Then Return
        ' The exact-type test rejects rows without a LevelProperty tag, and also subclasses of
        ' LevelProperty.
        If Not mvarSelectedItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty) Then Return


        Dim nuova_property As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty = CType(mvarSelectedItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty)
        If nuova_property Is Nothing Then Return
        MemberPropertySearchEquals.Enabled = True
        MemberPropertySearchContains.Enabled = True
        MemberPropertySearchBegins.Enabled = True
        MemberPropertySearchEnds.Enabled = True
        MemberPropertySearchValue.Enabled = True
        MemberPropertySearchSmallerThen.Enabled = True
        MemberPropertySearchSmallerOrEqualTo.Enabled = True
        MemberPropertySearchGreaterThen.Enabled = True
        MemberPropertySearchGreaterOrEqualTo.Enabled = True
        ' Changing the property invalidates the old value and its distinct list, so both are
        ' cleared until the user loads or types a new one.
        MemberPropertySearchValue.Text = ""
        MemberPropertySearchValue.Items.Clear()
        PropertyIme = nuova_property.Name
        ' A property with an empty name cannot be queried, so the load button is disabled for it.
        If String.IsNullOrEmpty(PropertyIme) Then
            ButtonLoadDistinctValues.Enabled = False
        Else
            ButtonLoadDistinctValues.Enabled = True
        End If
        SetStatus()
    End Sub
    ''' <summary>
    ''' Same enabling logic as the MouseDown handler, but it works from the already stored
    ''' mvarSelectedItem instead of a hit test, and it does not clear the selection when the checks
    ''' fail.
    ''' </summary>
    Private Sub ListViewMemberProperties_MouseDown_Manual(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MemberPropertySearchEquals.Enabled = False
        MemberPropertySearchContains.Enabled = False
        MemberPropertySearchBegins.Enabled = False
        MemberPropertySearchEnds.Enabled = False
        MemberPropertySearchValue.Enabled = False
        MemberPropertySearchSmallerThen.Enabled = False
        MemberPropertySearchSmallerOrEqualTo.Enabled = False
        MemberPropertySearchGreaterThen.Enabled = False
        MemberPropertySearchGreaterOrEqualTo.Enabled = False
        ' With no stored selection the condition options stay disabled and PropertyIme keeps its
        ' previous value.
        If mvarSelectedItem Is Nothing Then
            Return
        End If
        If mvarSelectedItem.Tag Is Nothing Then Return
        If Not mvarSelectedItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty) Then Return


        Dim nuova_property As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty = CType(mvarSelectedItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty)
        If nuova_property Is Nothing Then Return
        MemberPropertySearchEquals.Enabled = True
        MemberPropertySearchContains.Enabled = True
        MemberPropertySearchBegins.Enabled = True
        MemberPropertySearchEnds.Enabled = True
        MemberPropertySearchValue.Enabled = True
        MemberPropertySearchSmallerThen.Enabled = True
        MemberPropertySearchSmallerOrEqualTo.Enabled = True
        MemberPropertySearchGreaterThen.Enabled = True
        MemberPropertySearchGreaterOrEqualTo.Enabled = True
        MemberPropertySearchValue.Text = ""
        MemberPropertySearchValue.Items.Clear()
        PropertyIme = nuova_property.Name
        If String.IsNullOrEmpty(PropertyIme) Then
            ButtonLoadDistinctValues.Enabled = False
        Else
            ButtonLoadDistinctValues.Enabled = True
        End If
        SetStatus()
    End Sub
    ''' <summary>
    ''' Name of the chosen property, set from the first row in InitializeControls and from the
    ''' tagged LevelProperty on each valid selection.
    ''' </summary>
    Private Property PropertyIme() As String
        Get
            Return mvarPropertyName
        End Get
        Set(ByVal value As String)
            mvarPropertyName = value
        End Set
    End Property


    ''' <summary>
    ''' Marks the dialog as not accepted and hides it. Members and MDXSearchCommand keep their
    ''' current values.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        MyBase.mvarDialogOk = False
        ' Hide rather than Close keeps the form alive, so the caller can still read its properties
        ' after ShowDialog returns.
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Runs the search. It builds one property condition from the property tab, wraps it in a level
    ''' or member condition built from the general tab and the row limit, executes it, and stores
    ''' the resulting members and MDX before marking the dialog accepted.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        Dim tmp_search_string As String = MemberSearchValue.Text

        ' These guards return before any search with the wait cursor already set and mvarDialogOk
        ' unchanged.
        If mvarSelectedItem Is Nothing Then Return
        If mvarSelectedItem.Tag Is Nothing Then Return
        If Not mvarSelectedItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty) Then Return

        Dim tmp_propertyName As String = (CType(mvarSelectedItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty)).Name
        Dim tmp_searchValueProperty As String = MemberPropertySearchValue.Text
        Dim tmp_maxCount As Integer
        ' Same index-to-limit mapping as ListDistinctMemberProperties. For example, index 9
        ' (Max_30000) gives 30000, and an unmatched index gives 0.
        Select Case MaxMembers.SelectedIndex
            Case MaxMembersEnum.Max_50
                tmp_maxCount = 50
            Case MaxMembersEnum.Max_100
                tmp_maxCount = 100
            Case MaxMembersEnum.Max_1000
                tmp_maxCount = 1000
            Case MaxMembersEnum.Max_10000
                tmp_maxCount = 10000
            Case MaxMembersEnum.Max_100000
                tmp_maxCount = 100000
            Case MaxMembersEnum.Max_2000
                tmp_maxCount = 2000
            Case MaxMembersEnum.Max_20000
                tmp_maxCount = 20000
            Case MaxMembersEnum.Max_3000
                tmp_maxCount = 3000
            Case MaxMembersEnum.Max_30000
                tmp_maxCount = 30000
            Case MaxMembersEnum.Max_5000
                tmp_maxCount = 5000
            Case MaxMembersEnum.Max_50000
                tmp_maxCount = 50000
            Case MaxMembersEnum.Max_500
                tmp_maxCount = 500
            Case MaxMembersEnum.MaxUnlimited
                tmp_maxCount = 2147483646
        End Select
        ' The checks run in sequence, so if several boxes were checked the last one tested wins.
        ' If none is checked, tmptype keeps the enum's default value.
        Dim tmptype As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum
        If MemberSearchEquals.Checked Then tmptype = Server.SearchConditionTypeEnum.Equals
        If MemberSearchContains.Checked Then tmptype = Server.SearchConditionTypeEnum.Contains
        If MemberSearchBegins.Checked Then tmptype = Server.SearchConditionTypeEnum.BeginsWith
        If MemberSearchEnds.Checked Then tmptype = Server.SearchConditionTypeEnum.EndsWith
        If MemberSearchSmallerThen.Checked Then tmptype = Server.SearchConditionTypeEnum.Smaller
        If MemberSearchSmallerOrEqualTo.Checked Then tmptype = Server.SearchConditionTypeEnum.SmallerOrEqual
        If MemberSearchGreaterThen.Checked Then tmptype = Server.SearchConditionTypeEnum.Greater
        If MemberSearchGreaterOrEqualTo.Checked Then tmptype = Server.SearchConditionTypeEnum.GreaterOrEqual
        ' Holds the single property condition that both search branches receive.
        Dim mpsps As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchConditions
        Dim tmptypeProperty As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum
        If MemberPropertySearchEquals.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.Equals
        If MemberPropertySearchContains.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.Contains
        If MemberPropertySearchBegins.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.BeginsWith
        If MemberPropertySearchEnds.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.EndsWith
        If MemberPropertySearchSmallerThen.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.Smaller
        If MemberPropertySearchSmallerOrEqualTo.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.SmallerOrEqual
        If MemberPropertySearchGreaterThen.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.Greater
        If MemberPropertySearchGreaterOrEqualTo.Checked Then tmptypeProperty = Server.SearchConditionTypeEnum.GreaterOrEqual
        ' The property condition carries OperatorAnd, the selected property's name, its comparison
        ' type and the value text from the combo.
        Dim mpsp As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchCondition(Server.SearchOperatorTypeEnum.OperatorAnd, tmp_propertyName, tmptypeProperty, tmp_searchValueProperty)
        mpsps.Add(mpsp)
        ' A level search is chosen whenever a start level exists. Otherwise the member search
        ' relies on mvarStartMember from the member constructor.
        If Not mvarStartLevel Is Nothing Then
            Dim lses As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchConditions
            Dim lsp As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition(mvarStartLevel, Server.SearchOperatorTypeEnum.OperatorNone, tmptype, tmp_search_string, tmp_maxCount, mpsps)
            ' The limit is passed to the constructor and then also assigned to MaxCount, so both
            ' hold tmp_maxCount.
            lsp.MaxCount = tmp_maxCount
            lses.Add(lsp)
            Dim memberPropertySearch As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearch
            Me.Cursor = Cursors.WaitCursor
            ' Search receives the whole condition list and False. Its result replaces mvarMembers,
            ' which the caller reads through Members.
            mvarMembers = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearch.Search(lses, False)
            Me.MDXSearchCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearch.SearchMDXlevelSearch
            Me.Cursor = Cursors.Default
        Else
            Dim lses As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchConditions
            Dim lsp As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition(mvarStartMember, Server.SearchOperatorTypeEnum.OperatorNone, tmptype, tmp_search_string, tmp_maxCount, mpsps)
            lsp.MaxCount = tmp_maxCount
            lses.Add(lsp)
            Dim memberPropertySearch As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearch
            Me.Cursor = Cursors.WaitCursor
            mvarMembers = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearch.Search(lses, False)
            Me.MDXSearchCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearch.SearchMDXmemberSearch
            Me.Cursor = Cursors.Default
        End If

        Me.Cursor = Cursors.Default

        ' The dialog is flagged as accepted only after the search has returned. An exception from
        ' Search leaves the flag unchanged and the form open.
        MyBase.mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' MDX text from the last successful search, empty until OK completes.
    ''' </summary>
    Public Property MDXSearchCommand() As String
        Get
            Return mvarMDXSearch
        End Get
        Set(ByVal value As String)
            mvarMDXSearch = value
        End Set
    End Property
    ''' <summary>
    ''' Enter triggers OK only while SetStatus has it enabled. Escape always runs the cancel path.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Assigns the OK, Help and Cancel images from fixed ImageList16 indexes 167 to 169 plus the
    ''' form icon. Any failure, such as an index out of range, is swallowed and the buttons keep
    ''' their current images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try

            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads distinct values for the property named by PropertyIme into the value combo, then
    ''' refreshes OK because the combo text was cleared.
    ''' </summary>
    Private Sub ButtonLoadDistinctValues_Click(sender As System.Object, e As System.EventArgs) Handles ButtonLoadDistinctValues.Click
        Dim msg As String = ""

        ' A warning is shown when no property name is set. Otherwise the query runs with the
        ' current MaxMembers limit.
        If String.IsNullOrEmpty(PropertyIme) Then
            MessageBox.Show("You have to select member property.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ListDistinctMemberProperties(PropertyIme)
            SetStatus()
        End If

    End Sub
End Class
End Namespace
