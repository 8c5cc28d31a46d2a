' Backs a dialog where the user picks an MDX set function (TopCount, Filter, Order, drill
' functions and others) for a cube. One constructor takes the function text and its context as
' separate arguments; the other takes a parsed ParserFunction. Both fill the controls while
' mvarFirstPass is True, then clear it, focus the name box, enable the clipboard button only when
' the shared list view has items, and apply colours from the active ToolStrip renderer.
' PrepareFunctions builds the function list from the context that the first constructor stores in
' fields.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector

    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Set True only while the first constructor runs InitialiseControls; the ParserFunction
    ''' constructor never changes it.
    ''' </summary>
    Public IsFirstRun As Boolean = False
    ''' <summary>
    ''' When True, PrepareFunctions leaves out Contribution, Generate and NonEmpty. Only the first
    ''' constructor sets it.
    ''' </summary>
    Public DoIHaveTuplesOnAxis As Boolean = False

    Private mvarFunctionHelperString As String = ""
    ''' <summary>
    ''' Starts as an empty list so that Items.Count can be read when the caller passes no list view;
    ''' the clipboard button is then disabled.
    ''' </summary>
    Private DesignerClipbordListView As New ListView

    ''' <summary>
    ''' Context fields are stored before InitializeComponent so they are in place when the controls
    ''' are filled.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube, Optional ByVal MyFunction As String = "", _
                   Optional ByVal MyFunctionName As String = "", Optional ByVal MyHierarchy As String = "", _
                    Optional ByVal AboutGenerate As Boolean = False, Optional ByVal Source As String = "", _
                     Optional ByVal Mmeas As Measure = Nothing, Optional ByVal DoWeHaveTuples As Boolean = False, _
                      Optional ByVal DesignerClipboardLV As ListView = Nothing)

        MyBase.New()
        Me.DoIHaveTuplesOnAxis = DoWeHaveTuples
        Me.DoWeHaveGenerate = AboutGenerate
        Me.SourceIs = Source
        ' An empty or missing hierarchy leaves mvarHierarchy unchanged. PrepareFunctions offers
        ' OrderByABC only when mvarHierarchy is not Nothing.
        If Not String.IsNullOrEmpty(MyHierarchy) Then
            mvarHierarchy = MyHierarchy
        End If

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' mvarFirstPass and IsFirstRun are both True for the whole of InitialiseControls and are
        ' cleared only after it returns.
        Me.IsFirstRun = True

        ' Add any initialization after the InitializeComponent() call.
        '
        mvarFirstPass = True

        Me.MojMeasure = Mmeas
        mvarCube = MyCube
        Me.EtoMojSource = Source
        Me.InitialiseControls(MyFunction, MyFunctionName)
        ' Assigned again after InitialiseControls, so the field ends up holding the caller's value
        ' whatever InitialiseControls did to it.
        Me.EtoMojSource = Source

        Me.IsFirstRun = False
        Me.txtName.Select()
        Me.KeyPreview = True
        mvarFirstPass = False
        ' A caller's list view replaces the default empty one; Nothing keeps the default.
        If Not DesignerClipboardLV Is Nothing Then
            Me.DesignerClipbordListView = DesignerClipboardLV
        End If

        If Me.DesignerClipbordListView.Items.Count > 0 Then
            Me.ButtonAddFromClipboard.Enabled = True
        Else
            Me.ButtonAddFromClipboard.Enabled = False
        End If
        Me.InitColors()

    End Sub

    ''' <summary>
    ''' Here the tuple, generate and source context are not set, so those fields keep their declared
    ''' defaults: for example, DoIHaveTuplesOnAxis stays False.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube, ByRef MyParserFunction As ParserFunction, Optional ByVal DesignerClipboardLV As ListView = Nothing)

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        mvarFirstPass = True

        mvarCube = MyCube
        ' mvarCube must be set before this call, as in the other constructor.
        Me.InitialiseControls(MyParserFunction)

        Me.txtName.Select()
        Me.KeyPreview = True
        mvarFirstPass = False

        If Not DesignerClipboardLV Is Nothing Then
            Me.DesignerClipbordListView = DesignerClipboardLV
        End If
        If Me.DesignerClipbordListView.Items.Count > 0 Then
            Me.ButtonAddFromClipboard.Enabled = True
        Else
            Me.ButtonAddFromClipboard.Enabled = False
        End If
        Me.InitColors()
    End Sub

    ''' <summary>
    ''' Chooses the C1 visual style and panel colours by the exact runtime type of
    ''' ToolStripManager.Renderer. Subclasses of these renderers fall through to Office2010Blue.
    ''' </summary>
    Private Sub InitColors()
        Dim tempColor As System.Drawing.Color
        Dim VisualStyle As Boolean
        Try

            VisualStyle = True


            ' Comparing True with the Is test makes each branch true only when the renderer is
            ' exactly that type.
            If VisualStyle = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf VisualStyle = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                ' The Dark renderer reuses the Black style but greys both panels to RGB
                ' 142,142,142.
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Me.PanelTop.BackColor = Drawing.Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor1 = Drawing.Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor2 = Drawing.Color.FromArgb(142, 142, 142)
                Me.PanelBottom.BackColor = Drawing.Color.FromArgb(142, 142, 142)
            ElseIf VisualStyle = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                ' The Light renderer gets light grey panels (232) with dark grey panel text (52).
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Me.PanelTop.BackColor = Drawing.Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Drawing.Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Drawing.Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Drawing.Color.FromArgb(52, 52, 52)
                Me.PanelBottom.BackColor = Drawing.Color.FromArgb(232, 232, 232)
            ElseIf VisualStyle = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = Drawing.Color.White
            ElseIf VisualStyle = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If
            ' Runs after every branch, so the form background ends up white whichever renderer
            ' matched.
            Me.BackColor = Drawing.Color.White

        Catch ex As Exception
            ' Any failure while reading the renderer still leaves a white background, and the
            ' visual style may keep its previous value.
            Me.BackColor = Drawing.Color.White
        End Try
    End Sub
    ''' <summary>
    ''' An empty string is added in place of each function that is not offered in the current
    ''' context. The argument only matters when mvarHierarchy is Nothing.
    ''' </summary>
    Private Sub PrepareFunctions(Optional ByVal myfunctionname As String = "")
        ComboBoxFunction.Items.Clear()
        ComboBoxFunction.Items.Add("TopCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT)
        ComboBoxFunction.Items.Add("TopPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT)
        ComboBoxFunction.Items.Add("TopSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM)
        ComboBoxFunction.Items.Add("BottomCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT)
        ComboBoxFunction.Items.Add("BottomPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT)
        ComboBoxFunction.Items.Add("BottomSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM)
        ComboBoxFunction.Items.Add("Head - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD)
        ComboBoxFunction.Items.Add("Tail - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL)
        ComboBoxFunction.Items.Add("Order - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER)
        ComboBoxFunction.Items.Add("Filter - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER)
        ComboBoxFunction.Items.Add("Hierarchize - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize)
        If Not Me.mvarHierarchy Is Nothing Then
            ComboBoxFunction.Items.Add("OrderByABC - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC)
        Else
            ComboBoxFunction.Items.Add("")
        End If
        ComboBoxFunction.Items.Add("Remove - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE)
        ' With a hierarchy this block adds one item. Without one it adds three: all three empty
        ' when no function name is given, otherwise the Contribution slot, an empty item and the
        ' Generate slot.
        If Not Me.mvarHierarchy Is Nothing Then
            ComboBoxFunction.Items.Add("")
        Else
            If myfunctionname = "" Then
                ComboBoxFunction.Items.Add("")
                ComboBoxFunction.Items.Add("")
                ComboBoxFunction.Items.Add("")
            Else
                ' Contribution is offered only when the source is not "Column" and there are no
                ' tuples on the axis. For example, source "Row" with no tuples adds it.
                If SourceIs = "Column" Then
                    ComboBoxFunction.Items.Add("")
                Else
                    If Me.DoIHaveTuplesOnAxis Then
                        ComboBoxFunction.Items.Add("")
                    Else
                        ComboBoxFunction.Items.Add("Contribution - " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION)
                    End If
                End If
                ComboBoxFunction.Items.Add("")

                ' Generate is left out when the function already runs inside a Generate or when
                ' tuples are on the axis.
                If Me.DoWeHaveGenerate Then
                    ComboBoxFunction.Items.Add("")
                Else
                    If Me.DoIHaveTuplesOnAxis Then
                        ComboBoxFunction.Items.Add("")
                    Else
                        ComboBoxFunction.Items.Add("Generate - " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE)
                    End If
                End If

            End If
        End If

        ' NonEmpty is offered only for server types other than Analysis, and not for source
        ' "MDXUpit" or when tuples are on the axis. An Analysis server gets an empty item in its
        ' place.
        If Cube.ServerType <> OlapServerType.Analysis Then
            If Me.EtoMojSource = "MDXUpit" Then
                ComboBoxFunction.Items.Add("")
            Else
                If Me.DoIHaveTuplesOnAxis Then
                    ComboBoxFunction.Items.Add("")
                Else
                    ComboBoxFunction.Items.Add("NonEmpty - " & My.Resources.CubePlayerLocalization.Z0025_NONEMPTY)

                End If
            End If
        Else
            ComboBoxFunction.Items.Add("")
        End If

        ' Only the "MDXEditor" source gets the drill-down and drill-up functions, after one empty
        ' item.
        If Me.EtoMojSource = "MDXEditor" Then
            ComboBoxFunction.Items.Add("")
            ComboBoxFunction.Items.Add("DDLevel - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL)
            ComboBoxFunction.Items.Add("DDSet - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET)
            ComboBoxFunction.Items.Add("DDMember - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER)
            ComboBoxFunction.Items.Add("DUMember - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER)
            ComboBoxFunction.Items.Add("DUSet - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET)
        End If


    End Sub
    Dim IsItExtendedDefinition As Boolean = False
    Dim FunctionType As String = ""
    Dim FunctionMembersString As String = ""
    ''' <summary>
    ''' PrepareFunctions reads this source name: "MDXUpit" removes NonEmpty and "MDXEditor" adds the
    ''' drill functions.
    ''' </summary>
    Dim EtoMojSource As String = ""

    Public Param1 As String = ""
    Public Param2 As String = ""
    Public bParam1 As Boolean = False
    Public bParam2 As Boolean = False


End Class
End Namespace
