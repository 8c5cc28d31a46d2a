' Shows a caller's OLAP members, or query parameter substitution items when there is no hierarchy,
' as a checkable list the user can check, reorder and optionally turn into a calculated set;
' results are read back through properties after the form hides. Each of the three constructors
' stores its member source in a different field, and filling waits for the first Activated event,
' where InitailiseControlState picks a fill routine from whichever source is set and whether a
' hierarchy exists. Checking a row adds its Tag to mvarSelectedItemsArrayList, exposed as Members,
' while mvarFirstPass suppresses that bookkeeping during filling and bulk check or uncheck.
' ButtonOk.Click runs two handlers: one may rewrite MDXSearchCommand into a Filter that drops
' unchecked rows, the other collects checked Tags into mvarArrayList for MdxCommand. Both set
' DialogOk and call Hide rather than Close.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Inherits C1RibbonForm so that InitColors can set VisualStyle to match the ToolStrip renderer
    ''' in use.
    ''' </summary>
    Public Class DialogOrganizeSearchMembers
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Module level variables"

        ''' <summary>
        ''' Set by every constructor. The Members and List constructors read DimensionType at once,
        ''' so they need it non-null. The IList constructor accepts Nothing and then fills from
        ''' parameter substitution items.
        ''' </summary>
        Private mvarHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy       'Owner heirachy
        Private mvarSelectedListItem As ListViewItem    'Item currently selected in grid
        Private mvarDialogOk As Boolean                 'True if user selected OK button
        Private mvarMdxCommand As String                'Compiled MDX command
        ''' <summary>
        ''' While True, OnListViewControlItemChecked ignores check changes and UpdateButtonStatus
        ''' counts no checks. Fill routines and check or uncheck all set it True around bulk
        ''' changes, and UpdateButtonStatus and UpdateButtonStatus1 clear it.
        ''' </summary>
        Private mvarFirstPass As Boolean                'Boolean
        Private mvarWithMemberExpression As String      'Caller can specify resulting Set UniqueName
        ''' <summary>
        ''' Filled by OnButtonOk_Back_Up with the Tags of checked rows, in list order. MdxCommand
        ''' builds its comma-separated text from this list.
        ''' </summary>
        Private mvarArrayList As New ArrayList          'List of members that the user selected
        Private mvarMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members           'List of members introduced by the caller
        ''' <summary>
        ''' Cleared on the first Activated event, so the list is filled only once even though the
        ''' form can be activated many times.
        ''' </summary>
        Private mvarPrepare As Boolean                  'Flag used to signal defered initialisation
        ''' <summary>
        ''' Kept in check order, not list order. Tags are appended as rows are checked and removed
        ''' when unchecked, and a Tag already present is not added again. Check all rebuilds it in
        ''' list order.
        ''' </summary>
        Private mvarSelectedItemsArrayList As New ArrayList 'Collection of selected members
        ''' <summary>
        ''' Search query supplied by the caller. OcistiMDX parses it, and OnButtonOk may replace it
        ''' with the filtered set expression when UseMDX is True.
        ''' </summary>
        Private mvarMDXSearchCommand As String = ""
        Private mvarShouldIuseMDX As Boolean = False
        ''' <summary>
        ''' Every constructor sets this to False through EnableUseMDXCheckBox, which also hides and
        ''' unchecks ChkUseMDX until the caller turns it on.
        ''' </summary>
        Private mvarEnableUseMDXCheckBox As Boolean = False
        Private mvarIsItDesigner As Boolean = False
        ''' <summary>
        ''' Member source for the List constructor, read by InitialiseControlState_1, which casts
        ''' each element to Member.
        ''' </summary>
        Private mvarMembersList As List(Of Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) 'MemberList
        ''' <summary>
        ''' Member source for the IList constructor. With a hierarchy, InitialiseControlState_2
        ''' casts its elements to Member; without one, InitialiseControlState_3 casts them to
        ''' QueryParameterSubstitutionItem.
        ''' </summary>
        Private mvarMemberParams As IList ' Lista member-a koje zadam za Selected Members

        ''' <summary>
        ''' Chooses the title in Localization and hides the help button and the create-set tool.
        ''' Every constructor overwrites the True default with its IsRAG argument.
        ''' </summary>
        Private IsitRAG As Boolean = True
        ''' <summary>
        ''' Set True by OcistiMDX when it produces a set expression. OnTSSave reads it to decide
        ''' whether the MDX path is used or offered.
        ''' </summary>
        Private MDXvalja As Boolean = False
        ''' <summary>
        ''' Kept equal to ChkUseMDX by ChkUseMDX_CheckedChanged. OnButtonOk reads it through UseMDX.
        ''' </summary>
        Private mvarUseMDX As Boolean = False

#End Region

#Region "Constructor"

        '
        ' constructor
        '
        Public Sub New( _
            ByRef MyHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, _
            ByRef MyMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members, _
            Optional ByVal IsRAG As Boolean = False)
            ' This call is required by the Windows Form Designer.
            MyBase.New()

            InitializeComponent()
            ' Set after InitializeComponent because the property setter changes ChkUseMDX, which
            ' must already exist.
            EnableUseMDXCheckBox = False

            ' Required for Windows Form Designer support
            KeyPreview = True

            ' Save parameters on class member variables
            mvarHeirarchy = MyHeirarchy
            mvarSelectedListItem = Nothing
            mvarMdxCommand = ""
            mvarFirstPass = True
            mvarWithMemberExpression = ""
            mvarMembers = MyMembers
            mvarPrepare = True
            IsitRAG = IsRAG

            ' Rows of a measure hierarchy keep the caller's order; all other rows are sorted
            ' ascending by caption text. MoveUpDown turns sorting off before it reorders.
            If MyHeirarchy.DimensionType <> DimensionTypeEnum.Measure Then
                ListViewControl.Sorting = SortOrder.Ascending
            End If

            ListViewControl.HeaderStyle = ColumnHeaderStyle.Clickable
            ListViewControl.GridLines = True
            ListViewControl.View = View.Details

            ' Runs after IsitRAG is stored, because Localization picks the title and hides
            ' controls based on that flag.
            Call Localization()
            InitColors()
        End Sub


        ''' <summary>
        ''' A failed resource lookup leaves the designer text on the remaining controls. The RAG
        ''' hiding sits outside the Try, so it still happens if a lookup throws.
        ''' </summary>
        Private Sub Localization()
            Try
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
                TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
                TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
                TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
                TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
                TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL
                ChkUseMDX.Text = My.Resources.CubePlayerLocalization.Z0027_USE_MDX_LABEL

                If IsitRAG Then
                    Me.Text = My.Resources.CubePlayerLocalization.Z0072_RAG_DIALOG
                Else
                    Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT + " " + My.Resources.CubePlayerLocalization.DIALOG_ORGANIZE_MEMBERS_TITLE
                End If
            Catch ex As Exception

            End Try

            If IsitRAG Then
                ButtonHelp.Visible = False
                ButtonHelp.Enabled = False
                ' Only Visible stays False afterwards, because UpdateButtonStatus and
                ' UpdateButtonStatus1 recompute TSCreateSet.Enabled from the checks and the
                ' hierarchy.
                TSCreateSet.Visible = False
                TSCreateSet.Enabled = False


            End If



        End Sub


        ''' <summary>
        ''' Unlike the other two constructors, this one checks MyHeirarchy for Nothing. With
        ''' Nothing, the list is not sorted and InitialiseControlState_2 passes filling on to
        ''' InitialiseControlState_3.
        ''' </summary>
        Public Sub New( _
          ByRef MyHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, _
          ByRef MyMembers As IList, _
          Optional ByVal IsRAG As Boolean = False)
            ' This call is required by the Windows Form Designer.
            MyBase.New()

            InitializeComponent()
            EnableUseMDXCheckBox = False
            ' Required for Windows Form Designer support
            KeyPreview = True

            ' Save parameters on class member variables
            mvarHeirarchy = MyHeirarchy
            mvarSelectedListItem = Nothing
            mvarMdxCommand = ""
            mvarFirstPass = True
            mvarWithMemberExpression = ""
            mvarMemberParams = MyMembers
            mvarPrepare = True
            IsitRAG = IsRAG

            If Not MyHeirarchy Is Nothing Then
                If MyHeirarchy.DimensionType <> DimensionTypeEnum.Measure Then
                    ListViewControl.Sorting = SortOrder.Ascending
                End If
            End If

            Call Localization()
            InitColors()
        End Sub

        ''' <summary>
        ''' Leaves mvarMembers and mvarMemberParams as Nothing, so InitailiseControlState dispatches
        ''' to InitialiseControlState_1.
        ''' </summary>
        Public Sub New( _
         ByRef MyHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, _
         ByRef MyMembers As List(Of Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement), _
         Optional ByVal IsRAG As Boolean = False)
            ' This call is required by the Windows Form Designer.
            MyBase.New()

            InitializeComponent()
            EnableUseMDXCheckBox = False
            ' Required for Windows Form Designer support
            KeyPreview = True

            ' Save parameters on class member variables
            mvarHeirarchy = MyHeirarchy
            mvarSelectedListItem = Nothing
            mvarMdxCommand = ""
            mvarFirstPass = True
            mvarWithMemberExpression = ""
            mvarMembersList = MyMembers
            mvarPrepare = True
            IsitRAG = IsRAG

            If MyHeirarchy.DimensionType <> DimensionTypeEnum.Measure Then
                ListViewControl.Sorting = SortOrder.Ascending
            End If

            Call Localization()
            InitColors()
        End Sub


#End Region

        ''' <summary>
        ''' Compares the renderer's exact runtime type against each known renderer class to choose a
        ''' ribbon visual style and, for two of them, a PanelBottom shade. A renderer of any other
        ''' type gets the Windows7 style.
        ''' </summary>
        Public Sub InitColors()
            Try
                Select Case True
                    Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                        Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                    Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                        Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                    Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                        Me.BackColor = Color.White
                    Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Case Else
                        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                End Select
                ' Runs after the Select for every branch, so the form background always ends up
                ' white; only PanelBottom keeps a per-theme colour. The Catch makes the background
                ' white even if the type checks throw.
                Me.BackColor = Color.White

            Catch ex As Exception
                Me.BackColor = Color.White
            End Try

        End Sub


#Region "Properties"

        ''' <summary>
        ''' Passed to DialogCalculatedSetEditor as IsItDesignerCall when OnTSSave opens the set
        ''' editor.
        ''' </summary>
        Property IsItDesigner() As Boolean
            Get
                Return mvarIsItDesigner
            End Get
            Set(ByVal value As Boolean)
                mvarIsItDesigner = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this also sets ChkUseMDX.Checked. If that changes the check,
        ''' ChkUseMDX_CheckedChanged fires and sets UseMDX to the same value, so enabling the box
        ''' also turns UseMDX on.
        ''' </summary>
        Property EnableUseMDXCheckBox() As Boolean
            Get
                Return mvarEnableUseMDXCheckBox
            End Get
            Set(ByVal value As Boolean)
                mvarEnableUseMDXCheckBox = value

                If mvarEnableUseMDXCheckBox Then
                    ChkUseMDX.Checked = True
                    ChkUseMDX.Enabled = True
                    ChkUseMDX.Visible = True
                Else
                    ChkUseMDX.Checked = False
                    ChkUseMDX.Enabled = False
                    ChkUseMDX.Visible = False
                End If
            End Set
        End Property

        Property MDXSearchCommand() As String
            Get
                Return mvarMDXSearchCommand
            End Get
            Set(ByVal value As String)
                mvarMDXSearchCommand = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this after EnableUseMDXCheckBox overrides the checked state that the setter
        ''' forced. UseMDX follows through CheckedChanged whenever the value actually changes.
        ''' </summary>
        Public Property CheckMDXCheckBox() As Boolean
            Get
                Return ChkUseMDX.Checked
            End Get
            Set(ByVal value As Boolean)
                ChkUseMDX.Checked = value
            End Set
        End Property

        Property ShouldIuseMDX() As Boolean
            Get
                Return mvarShouldIuseMDX
            End Get
            Set(ByVal value As Boolean)
                mvarShouldIuseMDX = value
            End Set
        End Property

        '
        ' read list of members and create the resulting ArrayList
        '
#End Region

#Region "Methods"

        ''' <summary>
        ''' Dispatch order is mvarMembers first, then mvarMembersList, then mvarMemberParams. Each
        ''' constructor sets only one of them, so the branch follows the constructor used. Every
        ''' fill routine appends the item count to the title, sets each row's image index and Tag,
        ''' and ends in UpdateButtonStatus.
        ''' </summary>
        Private Sub InitailiseControlState()

            If mvarMembers Is Nothing Then
                If Not mvarMembersList Is Nothing Then
                    InitialiseControlState_1()
                Else
                    InitialiseControlState_2()
                End If
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            Dim LVitem As ListViewItem
            mvarFirstPass = True

            Try
                If mvarMembers Is Nothing Then GoTo Cleanup
                ' An empty collection skips filling. The title gets no count, and
                ' UpdateButtonStatus disables OK and every tool.
                If mvarMembers.Count <= 0 Then GoTo Cleanup

                ' Appended to whatever title Localization set; for example, 12 members add "
                ' (12)". mvarPrepare makes sure this happens only once.
                Me.Text = Me.Text & " (" & mvarMembers.Count.ToString & ")"

                ListViewControl.SmallImageList = Me.ImageList16Olap

                ' For a measure hierarchy, each member is looked up in the cube's Measures to
                ' choose an image index. The row gets 31 when Measures is non-empty and the
                ' measure is missing or has a non-empty MemberExpression; otherwise it gets 30.
                ' This path needs Cube, and therefore a non-null hierarchy.
                If Heirarchy.IsMeasureHierarchy Then
                    Dim m As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures
                    m = Cube.Measures

                    For Each Member In mvarMembers
                        LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                        LVitem.ImageIndex = 30
                        If Not m Is Nothing Then
                            If m.Count > 0 Then
                                If Not m.ItemByUniqueName(Member.UniqueName) Is Nothing Then
                                    ' The lookup result is cast to BaseMember. A failed cast
                                    ' throws, and the Catch ends the whole fill, keeping the rows
                                    ' already added.
                                    If (CType(m.ItemByUniqueName(Member.UniqueName), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberExpression <> "") Then
                                        LVitem.ImageIndex = 31
                                    End If
                                Else
                                    LVitem.ImageIndex = 31
                                End If
                            End If
                        End If
                        ' The Tag holds the Member itself. Check tracking, MdxCommand, DoradiMDX
                        ' and OnTSSave all read the member back from the Tag.
                        LVitem.Tag = Member
                    Next
                Else
                    ' Repainting is suspended while rows are added. The branches above and below
                    ' 25 members add the same rows with the same image index.
                    ListViewControl.BeginUpdate()
                    If mvarMembers.Count > 25 Then
                        For Each Member In mvarMembers
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    Else
                        For Each Member In mvarMembers
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    End If
                    ListViewControl.EndUpdate()
                End If
            Catch exc As Exception
            End Try

Cleanup:
            ' Reached both after filling and on the empty path. mvarFirstPass is still True here,
            ' so UpdateButtonStatus counts no checks and OK starts disabled.
            UpdateButtonStatus()
            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Same fill as the Members path, over the List source. A non-Member element fails the
        ''' cast, and the Catch stops filling at that row.
        ''' </summary>
        Private Sub InitialiseControlState_1()
            Me.Cursor = Cursors.WaitCursor
            Dim obj As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement
            Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            Dim LVitem As ListViewItem
            mvarFirstPass = True

            Try

                If mvarMembersList Is Nothing Then GoTo done
                If mvarMembersList.Count <= 0 Then GoTo done

                Me.Text = Me.Text & " (" & mvarMembersList.Count.ToString & ")"

                ListViewControl.SmallImageList = Me.ImageList16Olap

                If Heirarchy.IsMeasureHierarchy Then
                    Dim m As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures
                    m = Cube.Measures

                    For Each obj In mvarMembersList
                        Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                        LVitem.ImageIndex = 30
                        If Not m Is Nothing Then
                            If m.Count > 0 Then
                                If Not m.ItemByUniqueName(Member.UniqueName) Is Nothing Then
                                    If (CType(m.ItemByUniqueName(Member.UniqueName), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberExpression <> "") Then
                                        LVitem.ImageIndex = 31
                                    End If
                                Else
                                    LVitem.ImageIndex = 31
                                End If
                            End If
                        End If
                        LVitem.Tag = Member
                    Next
                Else
                    ListViewControl.BeginUpdate()
                    If mvarMembersList.Count > 25 Then
                        For Each obj In mvarMembersList
                            Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    Else
                        For Each obj In mvarMembersList
                            Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    End If
                    ListViewControl.EndUpdate()
                End If
            Catch exc As Exception
            End Try

done:
            UpdateButtonStatus()
            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' IList path with a hierarchy, filling rows as Members. Without a hierarchy it hands over
        ''' to InitialiseControlState_3, because the measure test here reads Heirarchy.
        ''' </summary>
        Private Sub InitialiseControlState_2()
            If Heirarchy Is Nothing Then
                InitialiseControlState_3()
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            Dim obj As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement
            Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            Dim LVitem As ListViewItem
            mvarFirstPass = True

            Try
                If mvarMemberParams Is Nothing Then GoTo done
                If mvarMemberParams.Count <= 0 Then GoTo done

                Me.Text = Me.Text & " (" & mvarMemberParams.Count.ToString & ")"
                ListViewControl.SmallImageList = Me.ImageList16Olap

                If Heirarchy.IsMeasureHierarchy Then
                    Dim m As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures
                    m = Cube.Measures

                    For Each obj In mvarMemberParams
                        Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                        LVitem.ImageIndex = 30
                        If Not m Is Nothing Then
                            If m.Count > 0 Then
                                If Not m.ItemByUniqueName(Member.UniqueName) Is Nothing Then
                                    If (CType(m.ItemByUniqueName(Member.UniqueName), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberExpression <> "") Then
                                        LVitem.ImageIndex = 31
                                    End If
                                Else
                                    LVitem.ImageIndex = 31
                                End If
                            End If
                        End If
                        LVitem.Tag = Member
                    Next
                Else
                    ListViewControl.BeginUpdate()
                    If mvarMemberParams.Count > 25 Then
                        For Each obj In mvarMemberParams
                            Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    Else
                        For Each obj In mvarMemberParams
                            Member = CType(obj, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            LVitem = ListViewControl.Items.Add(Member.MemberCaption)
                            LVitem.ImageIndex = 33
                            LVitem.Tag = Member
                        Next
                    End If
                    ListViewControl.EndUpdate()
                End If
            Catch exc As Exception
            End Try

done:
            UpdateButtonStatus()
            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Path with no hierarchy: each row shows MdxSubstitutionDisplayName and keeps its
        ''' QueryParameterSubstitutionItem as the Tag. No measure lookup is done, and every row gets
        ''' the same image index.
        ''' </summary>
        Private Sub InitialiseControlState_3()
            Me.Cursor = Cursors.WaitCursor
            Dim QPSitem As Solutions.QueryParameterSubstitutionItem
            Dim LVitem As ListViewItem
            mvarFirstPass = True

            Try
                If mvarMemberParams Is Nothing Then GoTo done
                If mvarMemberParams.Count <= 0 Then GoTo done

                Me.Text = Me.Text & " (" & mvarMemberParams.Count.ToString & ")"
                ListViewControl.SmallImageList = Me.ImageList16Olap

                ListViewControl.BeginUpdate()
                If mvarMemberParams.Count > 25 Then
                    ' The typed loop variable converts each element. An element of any other type
                    ' throws, and the Catch ends filling.
                    For Each obj As Solutions.QueryParameterSubstitutionItem In mvarMemberParams
                        QPSitem = obj
                        LVitem = ListViewControl.Items.Add(QPSitem.MdxSubstitutionDisplayName)
                        LVitem.ImageIndex = 33
                        LVitem.Tag = QPSitem
                    Next
                Else
                    For Each obj As Solutions.QueryParameterSubstitutionItem In mvarMemberParams
                        QPSitem = obj
                        LVitem = ListViewControl.Items.Add(QPSitem.MdxSubstitutionDisplayName)
                        LVitem.ImageIndex = 33
                        LVitem.Tag = QPSitem
                    Next
                End If
                ListViewControl.EndUpdate()
            Catch exc As Exception
            End Try

done:
            UpdateButtonStatus()
            Me.Cursor = Cursors.Default
        End Sub

        '
        ' Enavle or disable selection buttons on toolbars
        '
        Private Sub UpdateButtonStatus()
            ' Disables everything first and then re-enables step by step, so an early exit or an
            ' exception leaves OK and the tools off.
            Try
                TSCreateSet.Enabled = False
                TSCheckAll.Enabled = False
                TSUncheckAll.Enabled = False
                TSMoveDown.Enabled = False
                TSMoveUp.Enabled = False
                ButtonOk.Enabled = False

                If ListViewControl.Items Is Nothing Then Exit Sub
                ' An empty list keeps OK, check all, uncheck all and the move tools disabled.
                If ListViewControl.Items.Count <= 0 Then Exit Sub

                TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
                TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)

                Dim SelectionCount As Integer = 0
                ' Stops at the first checked row, because only "any checked" decides OK and
                ' create-set. The count is skipped on the first pass, so the state right after
                ' filling is always "nothing checked".
                If Not mvarFirstPass Then
                    Dim LVitem As ListViewItem
                    For Each LVitem In ListViewControl.Items
                        If LVitem.Checked Then
                            SelectionCount = SelectionCount + 1
                            Exit For
                        End If
                    Next
                End If
                ' Ends the first pass, so check changes after the initial fill reach
                ' OnListViewControlItemChecked.
                mvarFirstPass = False


                ButtonOk.Enabled = (SelectionCount > 0)
                ' Create-set needs at least one check and a hierarchy that is not a measure
                ' hierarchy. AndAlso stops before IsMeasureHierarchy when Heirarchy is Nothing.
                TSCreateSet.Enabled = (SelectionCount > 0) AndAlso (Not Heirarchy Is Nothing) AndAlso (Not Heirarchy.IsMeasureHierarchy)

                ' Move up is enabled unless the remembered row is first, and move down unless it
                ' is last; with a single row both stay off. For example, the row at index 2 of 3
                ' enables up only.
                If Not mvarSelectedListItem Is Nothing Then
                    If ListViewControl.Items.Count > 1 Then
                        TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                        TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                    End If
                    'Select
                    ListViewControl.SelectedItems.Clear()
                    ' Re-selects the remembered row, because MoveUpDown works on SelectedItems
                    ' rather than on mvarSelectedListItem.
                    mvarSelectedListItem.Selected = True
                End If
            Catch exc As Exception
            End Try
        End Sub

        '
        ' Move one item in the listview 1 position up or down.
        '
        Private Sub MoveUpDown(ByVal MoveUp As Boolean)
            ' Clear the last selected item so that tools are disabled
            ' after reordering the items
            mvarSelectedListItem = Nothing
            'First, turn off auto-sorting since would destroy the sequence.
            ListViewControl.Sorting = SortOrder.None
            Dim tmp As Object
            Dim itemIndex As Integer
            Dim lvItem As ListViewItem
            ' Acts only on a single selection. The guard stops the first row from moving up;
            ' moving the last row down falls through to the append branch below.
            If ListViewControl.SelectedItems.Count = 1 AndAlso Not (MoveUp AndAlso ListViewControl.SelectedItems(0).Index = 0) Then
                'Determine the item to be moved.
                tmp = ListViewControl.SelectedItems(0).Clone()
                itemIndex = ListViewControl.SelectedItems(0).Index
                lvItem = CType(ListViewControl.SelectedItems(0).Clone(), ListViewItem)
                'Delete it form the ListView.
                ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
                'Move to desired position.
                If MoveUp Then
                    ' Precondition: the item index is above 0, which the check above
                    ' enforces. Example: in A,B,C, moving B up removes it to give A,C, then
                    ' inserts at 0 to give B,A,C.
                    ListViewControl.Items.Insert(itemIndex - 1, CType(tmp, ListViewItem))
                Else
                    ' Example: in A,B,C, moving C down removes it (count 2); 2 is less than 3, so
                    ' C is appended and stays last.
                    If ListViewControl.Items.Count < (itemIndex + 1) Then
                        'If it was the last item, append it at the end.
                        ListViewControl.Items.Add(lvItem)
                    Else
                        ' Example: in A,B,C, moving A down removes it to give B,C, then inserts at
                        ' 1 to give B,A,C.
                        ListViewControl.Items.Insert(itemIndex + 1, CType(tmp, ListViewItem))
                    End If
                End If
            End If
            ' Also recomputes OK and create-set from the checks, which a reorder does not change.
            UpdateButtonStatus()
        End Sub

        ''
        '' return selected members as list
        ''
        Public Property Members() As ArrayList
            Get
                ' Never returns Nothing: a caller that assigned Nothing gets a new empty list on
                ' the next read. The returned list is the same object that check tracking updates.
                If mvarSelectedItemsArrayList Is Nothing Then
                    mvarSelectedItemsArrayList = New ArrayList
                End If
                Return mvarSelectedItemsArrayList
            End Get
            Set(ByVal value As ArrayList)
                mvarSelectedItemsArrayList = value
            End Set
        End Property

        ''
        '' parent heirarchy
        ''
        Public ReadOnly Property Heirarchy() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Get
                Return mvarHeirarchy
            End Get
        End Property

        ''
        '' parent cube
        ''
        Public ReadOnly Property Cube() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Get
                ' Reads mvarHeirarchy without a check, so it throws when there is no hierarchy.
                ' The fill routines only call it on the measure path, which already required
                ' Heirarchy.
                Return mvarHeirarchy.Cube
            End Get
        End Property

        ''
        '' Query expression for selected members
        ''
        Public ReadOnly Property MdxCommand() As String
            Get
                ' Built once from mvarArrayList and then cached: after the first non-empty build,
                ' later changes to mvarArrayList are not reflected. Types are matched exactly with
                ' GetType. Example: checked members [A].[x] and [A].[y] give "[A].[x],[A].[y]"; a
                ' parameter item adds its MdxSubstitutionKeyName instead.
                If mvarMdxCommand Is Nothing Then
                    mvarMdxCommand = ""
                End If

                If mvarMdxCommand = "" Then
                    If mvarArrayList Is Nothing Then Return mvarMdxCommand
                    If mvarArrayList.Count <= 0 Then Return mvarMdxCommand

                    Dim item As Object
                    Dim Member As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                    For Each item In mvarArrayList
                        'ako je Member
                        If item.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                            Member = CType(item, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            If mvarMdxCommand <> "" Then
                                mvarMdxCommand &= ","
                            End If
                            mvarMdxCommand &= Member.UniqueName
                        ElseIf item.GetType Is GetType(Solutions.QueryParameterSubstitutionItem) Then
                            'ako je Parameter
                            If mvarMdxCommand <> "" Then
                                mvarMdxCommand &= ","
                            End If
                            mvarMdxCommand &= CType(item, Solutions.QueryParameterSubstitutionItem).MdxSubstitutionKeyName
                        End If
                    Next
                End If
                Return mvarMdxCommand
            End Get
        End Property

        ''
        '' Dialog was closed with an OK or cancel result
        ''
        Public ReadOnly Property DialogOk() As Boolean
            Get
                Return mvarDialogOk
            End Get
        End Property

        ''
        '' Determine reulting Set UniqueName
        ''
        Public Property WithMemberExpression() As String
            Get
                Return mvarWithMemberExpression
            End Get
            Set(ByVal Value As String)
                mvarWithMemberExpression = Value
            End Set
        End Property

        ''
        '' One member has been checked or unchecked
        ''
        Private Sub OnListViewControlItemChecked( _
           ByVal sender As System.Object, _
           ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
            ' Ignored during the first pass and during check or uncheck all, which maintain the
            ' selection list themselves.
            If mvarFirstPass Then
                Exit Sub
            End If

            mvarSelectedListItem = Nothing
            If Not e.Item Is Nothing Then
                ' Remembers the changed row for the move tools. The add and remove below use
                ' Contains, so the same Tag object is never listed twice.
                mvarSelectedListItem = e.Item
            End If

            Try
                If Not mvarSelectedItemsArrayList Is Nothing Then
                    If mvarSelectedItemsArrayList.Count > -1 Then
                        If mvarSelectedListItem.Checked Then
                            If Not mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) Then
                                mvarSelectedItemsArrayList.Add(mvarSelectedListItem.Tag)
                            End If
                        Else
                            If mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) Then
                                mvarSelectedItemsArrayList.Remove(mvarSelectedListItem.Tag)
                            End If
                        End If
                    End If
                End If
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
            Try
                ' The first column takes 95% of the control's width; for example, a 400-pixel
                ' control gives a 380-pixel column. If there is no column, the exception is
                ' swallowed.
                ListViewControl.Columns(0).Width = CType((ListViewControl.Width * 0.95), Integer)
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnListViewControlMouseDown( _
            ByVal sender As Object, _
            ByVal e As MouseEventArgs) Handles ListViewControl.MouseDown

            ' The move tools and the remembered row are reset on every press. A press on empty
            ' space, or on a row without a Tag, leaves OK and the other tools as they were.
            TSMoveUp.Enabled = False
            TSMoveDown.Enabled = False
            mvarSelectedListItem = Nothing

            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub

            mvarSelectedListItem = NodeHitTest(e.X, e.Y)

            If mvarSelectedListItem Is Nothing Then Exit Sub
            If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

            ' Applied only to a row that has a Tag, which is where the member or parameter item is
            ' kept.
            UpdateButtonStatus1()

        End Sub

        ''' <summary>
        ''' Variant of UpdateButtonStatus that treats the clicked row as the selection. OK and
        ''' create-set are enabled whenever a row is clicked, checked or not; OnButtonOk then
        ''' enforces the at-least-one-checked rule.
        ''' </summary>
        Private Sub UpdateButtonStatus1()
            Try
                TSCreateSet.Enabled = False
                TSCheckAll.Enabled = False
                TSUncheckAll.Enabled = False
                TSMoveDown.Enabled = False
                TSMoveUp.Enabled = False
                ButtonOk.Enabled = False

                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub

                TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
                TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)

                Dim SelectionCount As Integer = 0

                If mvarSelectedListItem Is Nothing Then Exit Sub

                SelectionCount = 1
                ' Also ends the first pass, so check changes from this click onward are recorded.
                mvarFirstPass = False

                ButtonOk.Enabled = (SelectionCount > 0)
                TSCreateSet.Enabled = (SelectionCount > 0) AndAlso (Not Heirarchy Is Nothing) AndAlso (Not Heirarchy.IsMeasureHierarchy)

                If Not mvarSelectedListItem Is Nothing Then
                    If ListViewControl.Items.Count > 1 Then
                        TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                        TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                    End If
                    'Select
                    ListViewControl.SelectedItems.Clear()
                    mvarSelectedListItem.Selected = True
                End If
            Catch exc As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Returns the row from GetItemAt only if the point also lies inside that row's Bounds
        ''' rectangle. Any other point, including one over no row, gives Nothing.
        ''' </summary>
        Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
            Dim LVitem As ListViewItem
            LVitem = ListViewControl.GetItemAt(x, y)
            If LVitem Is Nothing = False Then
                Dim p As Point
                p.X = x
                p.Y = y
                Dim r As Rectangle = LVitem.Bounds
                If r.Contains(p) Then
                    Return LVitem
                End If
            End If

            Return Nothing
        End Function

        ''
        '' check all was clicked
        ''
        Private Sub OnTSCheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
            Try
                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub
                ' Raised so the ItemChecked events fired by the loop are ignored. The loop then
                ' adds every Tag itself, rebuilding the selection in list order with no duplicates
                ' because the list was cleared first.
                mvarFirstPass = True

                mvarSelectedItemsArrayList.Clear()

                Dim LVitem As ListViewItem
                For Each LVitem In ListViewControl.Items
                    LVitem.Checked = True
                    mvarSelectedItemsArrayList.Add(LVitem.Tag)
                Next
                mvarFirstPass = False

            Catch exc As Exception
            End Try

            ' Cleared again outside the Try, so an exception in the middle of the loop cannot
            ' leave check events suppressed.
            mvarFirstPass = False
            UpdateButtonStatus()
        End Sub

        '
        ' move selected member down
        '
        Private Sub OnTSMoveDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
            MoveUpDown(False)
        End Sub

        '
        ' move selected member up
        '
        Private Sub OnTSMoveUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
            MoveUpDown(True)
        End Sub

        ''' <summary>
        ''' Turns MDXSearchCommand into a braced set expression. Text that does not start with
        ''' SELECT is wrapped whole. A SELECT query must match an exact CRLF layout: SELECT, {}, ON
        ''' AXIS(0), then the rows axis, then ON AXIS(1) and FROM. Any other layout returns "" and
        ''' leaves MDXvalja as it was.
        ''' </summary>
        Private Function OcistiMDX() As String
            Dim Discriminator1(), Discriminator2(), Discriminator3() As String

            Dim cistiMDX As String = ""
            Dim Novi As String = ""
            Dim pocetakMDX As String = ""
            Dim krajMDX As String = ""

            ' StartsWith is case-sensitive, so a query starting with lowercase "select" is wrapped
            ' whole instead of being parsed.
            If MDXSearchCommand.StartsWith("SELECT") = False Then
                MDXvalja = True
                Novi = "{" & Chr(13) & Chr(10) & MDXSearchCommand & Chr(13) & Chr(10) & "}"
                Return Novi
            End If

            Novi = MDXSearchCommand
            ' Example: "SELECT", "{}", "ON AXIS(0),", "[D].[M].Members", "ON AXIS(1)", "FROM [C]"
            ' on separate CRLF lines gives "[D].[M].Members" plus a CRLF here, which is returned
            ' between "{" and "}" lines.
            Discriminator1 = Split(Novi, "SELECT" & Chr(13) & Chr(10) & "{}" & Chr(13) & Chr(10) & "ON AXIS(0)," & Chr(13) & Chr(10))
            If Discriminator1.Length > 1 Then
                pocetakMDX = Discriminator1(1)
                Discriminator2 = Split(pocetakMDX, "ON AXIS(1)" & Chr(13) & Chr(10) & "FROM")
                If Discriminator2.Length > 1 Then
                    krajMDX = Discriminator2(0)
                    ' Keeps only the text before any DIMENSION PROPERTIES clause; without that
                    ' clause, element 0 is the whole rows-axis text.
                    Discriminator3 = Split(krajMDX, "DIMENSION PROPERTIES")
                    Novi = Discriminator3(0)
                    MDXvalja = True
                    Novi = "{" & Chr(13) & Chr(10) & Novi & Chr(13) & Chr(10) & "}"
                    Return Novi
                End If
            End If
            Return ""

        End Function

        ''' <summary>
        ''' Builds a set expression and opens DialogCalculatedSetEditor with it. With ChkUseMDX
        ''' checked and a usable search query, the filtered query is used. Otherwise the user is
        ''' asked whether to use the query, and on No the checked members are joined in check order.
        ''' The editor's LocalCalculatedSet is read only when it reports DialogOk.
        ''' </summary>
        Private Sub OnTSSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click
            Try
                Dim textManipulation As New Strings.CPStrings()
                Dim ArraySelectedMembers As String = ""
                Dim AllPath As String = ""

                ' Called before the checks below because this call is what sets MDXvalja.
                AllPath = OcistiMDX()
                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub

                If ChkUseMDX.Checked And MDXvalja Then
                    AllPath = DoradiMDX(AllPath)
                    ArraySelectedMembers = AllPath
                Else
                    If MDXvalja AndAlso MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_USE_MDX & "." & Chr(13) & Chr(10) & My.Resources.CubePlayerLocalization.Z0027_USE_MDX_1 & "?" & Chr(13) & Chr(10), "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        AllPath = DoradiMDX(AllPath)
                        ArraySelectedMembers = AllPath
                    Else
                        Dim i As Integer
                        ' Members are joined with ",|" and wrapped in "{|" and "|}"; for example,
                        ' [A].[x] then [A].[y] gives "{|[A].[x],|[A].[y]|}". A parameter item in
                        ' the list fails the Member cast, and the Catch ends the handler.
                        For i = 0 To mvarSelectedItemsArrayList.Count - 1
                            If ArraySelectedMembers <> "" Then
                                ArraySelectedMembers &= ",|"
                            End If
                            ArraySelectedMembers &= CType(mvarSelectedItemsArrayList(i), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                        Next

                        If ArraySelectedMembers = "" Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_AT_LEAST & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        ArraySelectedMembers = "{|" & ArraySelectedMembers & "|}"
                    End If
                End If

                ArraySelectedMembers = QueryContext.CommonRoutines.OptimizeMdxCommand(ArraySelectedMembers)
                Dim ls As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing

                ' The editor receives the hierarchy, the literal "Set" and the expression. Its
                ' image lists are copied before InitialiseControlState is called on it.
                Dim CalSet As New DialogCalculatedSetEditor(Heirarchy, "Set", ArraySelectedMembers)
                CalSet.ImageList16 = Me.ImageList16
                CalSet.ImageList16Olap = Me.ImageList16Olap

                CalSet.InitialiseControlState()

                If Me.IsItDesigner Then
                    CalSet.IsItDesignerCall = True
                Else
                    CalSet.IsItDesignerCall = False
                End If

                CalSet.ShowDialog()

                If Not CalSet Is Nothing Then
                    If CalSet.DialogOk Then
                        ls = CalSet.LocalCalculatedSet
                    End If
                End If
                ' The editor is closed and disposed here whatever its result.
                CalSet.Close()
                CalSet.Dispose()
                CalSet = Nothing

            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnTSUncheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
            Try

                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub
                ' Suppresses ItemChecked while unchecking, so no per-row removals run; the list is
                ' cleared directly instead. UpdateButtonStatus then finds no checks and disables
                ' OK and create-set.
                mvarFirstPass = True

                mvarSelectedItemsArrayList.Clear()

                Dim LVitem As ListViewItem
                For Each LVitem In ListViewControl.Items
                    LVitem.Checked = False
                Next

            Catch exc As Exception
            End Try

            mvarFirstPass = False
            UpdateButtonStatus()
        End Sub


        ''' <summary>
        ''' Empties and drops the Members collection passed to the first constructor, as OK does,
        ''' and then hides with DialogOk False.
        ''' </summary>
        Private Sub OnButtonCancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
            Try
                ClearSourceMembers()
                mvarDialogOk = False
                Me.Hide()
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnButtonHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
            Try
                ' Culture hr-HR gets the Croatian help topic. Every other case, including a
                ' culture that is not set, gets the English topic.
                If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                    Dim tmpStr As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    If tmpStr = "hr-HR" Then
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialogOrganizeSearch, Connectors.MSOlap80.Constants.LanguageEnum.lgHR)
                    ElseIf tmpStr = "" Then
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialogOrganizeSearch, Connectors.MSOlap80.Constants.LanguageEnum.lgEN)
                    Else
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialogOrganizeSearch, Connectors.MSOlap80.Constants.LanguageEnum.lgEN)
                    End If
                Else
                    Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialogOrganizeSearch, Connectors.MSOlap80.Constants.LanguageEnum.lgEN)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Requires at least one entry in mvarSelectedItemsArrayList; otherwise it shows a message
        ''' and keeps the dialog open. With UseMDX on, MDXSearchCommand becomes OcistiMDX's set
        ''' wrapped by DoradiMDX; a query that OcistiMDX cannot use leaves MDXSearchCommand
        ''' unchanged.
        ''' </summary>
        Private Sub OnButtonOk(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
            Dim ArraySelectedMembers As String = ""
            Try
                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub

                Dim i3 As Integer = mvarSelectedItemsArrayList.Count

            Catch exc As Exception
            End Try
            ' Checked outside the Try, so the message still appears if the statements above throw.
            ' An empty list view exits before this point.
            If mvarSelectedItemsArrayList.Count = 0 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_AT_LEAST, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                If UseMDX Then
                    ArraySelectedMembers = OcistiMDX()
                    If ArraySelectedMembers <> "" Then
                        ArraySelectedMembers = DoradiMDX(ArraySelectedMembers)
                        MDXSearchCommand = ArraySelectedMembers
                    End If
                End If
            End If
            ClearSourceMembers()
            mvarDialogOk = True
            Me.Hide()

        End Sub

        ''' <summary>
        ''' Excludes every unchecked row from the given set. The first unchecked row wraps the input
        ''' as "Filter( { set }, NOT ( hier.CurrentMember IS member"; each further row appends "OR
        ''' hier.CurrentMember IS member"; two closing parentheses finish the expression. With every
        ''' row checked, the input comes back unchanged.
        ''' </summary>
        Private Function DoradiMDX(ByVal MDX As String) As String
            Dim s2 As String = MDX

            Dim tmp As Boolean = False
            Dim LVitem As ListViewItem
            For Each LVitem In Me.ListViewControl.Items
                If LVitem.Checked <> True Then
                    If tmp Then
                        ' Example: unchecked [P].[a] and then [P].[b] give Filter({set},
                        ' NOT(h.CurrentMember IS [P].[a] OR h.CurrentMember IS [P].[b])), where h
                        ' is the hierarchy's UniqueName. Rows are read in list order, and each Tag
                        ' must be a Member.
                        s2 &= "OR " & Me.Heirarchy.UniqueName & ".CurrentMember IS "
                        s2 &= CType(LVitem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName & Chr(13) & Chr(10)
                    Else
                        s2 = "Filter" & Chr(13) & Chr(10) & "(" & Chr(13) & Chr(10) & "{" & Chr(13) & Chr(10) & s2 & Chr(13) & Chr(10) & "}," & Chr(13) & Chr(10)
                        s2 &= Chr(13) & Chr(10) & "NOT" & Chr(13) & Chr(10) & "(" & Chr(13) & Chr(10)
                        s2 &= Me.Heirarchy.UniqueName & ".CurrentMember IS "
                        s2 &= CType(LVitem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName & Chr(13) & Chr(10)
                        tmp = True
                    End If
                End If
            Next
            If tmp Then
                s2 &= ")" & Chr(13) & Chr(10) & ")"
            End If
            Return s2
        End Function

        ''' <summary>
        ''' Second handler for ButtonOk.Click. It collects the Tags of checked rows, in list order,
        ''' into mvarArrayList for MdxCommand. With none collected it returns without hiding;
        ''' otherwise it clears the source members, sets DialogOk and hides.
        ''' </summary>
        Private Sub OnButtonOk_Back_Up(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
            Try
                mvarArrayList.Clear()

                If ListViewControl.Items Is Nothing Then Exit Sub
                If ListViewControl.Items.Count <= 0 Then Exit Sub

                Dim LVitem As ListViewItem

                For Each LVitem In ListViewControl.Items
                    If LVitem.Checked Then
                        ' Only a Tag whose type is exactly Member or
                        ' QueryParameterSubstitutionItem is kept; any other checked row is
                        ' skipped.
                        If Not LVitem.Tag Is Nothing AndAlso LVitem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                            mvarArrayList.Add(LVitem.Tag)
                        ElseIf Not LVitem.Tag Is Nothing AndAlso LVitem.Tag.GetType Is GetType(Solutions.QueryParameterSubstitutionItem) Then
                            mvarArrayList.Add(LVitem.Tag)
                        End If
                    End If
                Next
            Catch exc As Exception
            End Try

            If mvarArrayList.Count = 0 Then
                Exit Sub
            End If

            ClearSourceMembers()
            mvarDialogOk = True
            Me.Hide()

        End Sub


        '
        ' clear problems that occur when user re-opens dialogs
        '
        Private Sub ClearSourceMembers()
            ' Empties and releases only the Members collection passed to the first constructor;
            ' the List and IList sources are left as they are.
            If Not mvarMembers Is Nothing Then
                mvarMembers.Clear()
                mvarMembers = Nothing
                Dim count As Integer = 0
            End If
        End Sub

        ''' <summary>
        ''' Expects ImageList16 to hold the help, OK and cancel images. A missing list or image is
        ''' swallowed, and InitColors runs either way.
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
                ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
                ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
                ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
                Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
            Catch exc As Exception
            End Try
            InitColors()
        End Sub

#End Region

#Region "EventHandlers"

        Private Sub DialogOrganizeSearchMembers_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            ' Fills the list on the first activation rather than in the constructor; clearing the
            ' flag makes later activations skip the fill.
            If mvarPrepare Then
                mvarPrepare = False
                InitailiseControlState()
            End If
        End Sub

        Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode = Keys.Enter Then
                ' KeyPreview routes these keys here before the focused control. Enter calls
                ' OnButtonOk whatever ButtonOk.Enabled is, and then OnButtonOk_Back_Up, as a click
                ' would.
                Call OnButtonOk(Nothing, EventArgs.Empty)
                Call OnButtonOk_Back_Up(Nothing, EventArgs.Empty)
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape takes the same path as the cancel button, including clearing the source
                ' members.
                Call OnButtonCancel(Nothing, EventArgs.Empty)
            ElseIf e.KeyCode = Keys.F1 Then
                ' F1 opens help even when RAG mode has hidden ButtonHelp, because OnButtonHelp
                ' does not check visibility.
                Call OnButtonHelp(Nothing, EventArgs.Empty)
            Else
            End If
        End Sub

        ''' <summary>
        ''' OnButtonOk rewrites MDXSearchCommand only when this is True; ChkUseMDX_CheckedChanged
        ''' keeps it equal to the checkbox.
        ''' </summary>
        Public Property UseMDX() As Boolean
            Get
                Return mvarUseMDX
            End Get
            Set(ByVal value As Boolean)
                mvarUseMDX = value
            End Set
        End Property

        Private Sub ChkUseMDX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseMDX.CheckedChanged
            If ChkUseMDX.Checked Then
                UseMDX = True
            Else
                UseMDX = False
            End If
        End Sub

#End Region


    End Class
End Namespace
