Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Namespace Controls.MSOlap80.InteropAdomd
Partial Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "My code"

    Public Sub New(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, _
        Optional ByVal MyFunction As String = "", Optional ByVal MyFunctionName As String = "", Optional ByVal cphierarchy As String = Nothing, Optional ByVal Mmeas As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing, Optional ByVal IsItTimeH As Boolean = False, Optional ByVal IsItmaybeOk As Boolean = False _
        , Optional ByVal DoWeTuples As Boolean = False, Optional ByVal DesignerClipboardLV As ListView = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer. 
        Me.mvarHierarchy = cphierarchy
        Me.DoWeHaveTuple = DoWeTuples
        InitializeComponent()
        Me.mvarFirstPass = True
        Me.IsTimeHierarchy = IsItTimeH
        Me.IsItOK = IsItmaybeOk
        Me.mvarCube = MyCube

        If MyFunctionName = "DESIGNER" Then
            MyFunctionName = ""
            Me.bIsCallFromDesigner = True
        End If

        Me.MojMeasure = Mmeas
        Me.IsFirstRun = True
        InitialiseControls(MyFunction, MyFunctionName)
        txtName.Select()
        Me.KeyPreview = True
        Me.IsFirstRun = False
        Me.mvarFirstPass = False

        If Not DesignerClipboardLV Is Nothing Then
            Me.DesignerClipbordListView = DesignerClipboardLV
        End If

        If Me.DesignerClipbordListView.Items.Count > 0 Then
            Me.ButtonAddFromClipboard.Enabled = True
        Else
            Me.ButtonAddFromClipboard.Enabled = False
        End If
    End Sub

    Public Sub InitColors()

        Try

            Dim style As Boolean = True

            If style = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf style = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Me.PanelTop.BackColor = Color.FromArgb(112, 112, 112)
                Me.PanelTop.BackColor1 = Color.FromArgb(112, 112, 112)
                Me.PanelTop.BackColor2 = Color.FromArgb(112, 112, 112)
                Me.PanelBottom.BackColor = Color.FromArgb(112, 112, 112)
            ElseIf style = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf style = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = Color.White
            ElseIf style = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If

            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try

    End Sub

    Public Sub New(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByRef MyParserFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction, _
                   Optional ByVal IsItTimeH As Boolean = False, Optional ByVal IsOK As Boolean = False, Optional ByVal HUN As String = "", Optional ByVal IsEdit As Boolean = False, Optional ByVal DesignerClipboardLV As ListView = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer. 
        InitializeComponent()
        Me.mvarFirstPass = True
        Me.mvarHierarchy = HUN
        Me.JaEditiram = IsEdit

        If IsEdit Then
            Me.bIsCallFromDesigner = True
        End If


        Me.mvarCube = MyCube
        Me.IsTimeHierarchy = IsItTimeH
        Me.IsItOK = IsOK
        InitialiseControls(MyParserFunction)
        txtName.Select()
        Me.KeyPreview = True
        Me.mvarFirstPass = False

        If Not DesignerClipboardLV Is Nothing Then
            Me.DesignerClipbordListView = DesignerClipboardLV
        End If

        If Me.DesignerClipbordListView.Items.Count > 0 Then
            Me.ButtonAddFromClipboard.Enabled = True
        Else
            Me.ButtonAddFromClipboard.Enabled = False
        End If
    End Sub

    Public Property SetMembers() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Get

            Return Me.FunctionMembers
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members)

            Me.FunctionMembers = value
        End Set
    End Property

    Public ReadOnly Property GetFunctionName(ByVal Func As String) As String
        Get
            If Func = "DDLevel" Then
                Return "DDLevel - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL
            ElseIf Func = "DDMember" Then
                Return "DDMember - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER
            ElseIf Func = "DDSet" Then
                Return "DDSet - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET

            Else
                'return empty string, to prevent compile error
                Return ""
            End If
        End Get

    End Property

#End Region
    Friend WithEvents ComboBoxFunction As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As C1.Win.C1Input.C1NumericEdit

    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents checkHierarchy As System.Windows.Forms.CheckBox
    Friend WithEvents LabelValue As System.Windows.Forms.Label
    Friend WithEvents checkDescending As System.Windows.Forms.CheckBox
    Friend WithEvents checkAscending As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCondition As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCondition As System.Windows.Forms.Label
    Friend WithEvents LabelMeasure As System.Windows.Forms.Label
    Friend WithEvents LabelApply As System.Windows.Forms.Label
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonSelectMeasure As System.Windows.Forms.Button
    Friend WithEvents TextBoxMeasure As System.Windows.Forms.TextBox
    Friend WithEvents ButtonRemoveMembers As System.Windows.Forms.Button
    Friend WithEvents ButtonAddMembers As System.Windows.Forms.Button
    Protected Friend WithEvents GridMembers As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelMembers As System.Windows.Forms.Label


    Friend WithEvents checkOrderByKey As System.Windows.Forms.CheckBox
    Friend WithEvents rb_preserve_none As System.Windows.Forms.RadioButton
    Friend WithEvents rb_preserve_parent As System.Windows.Forms.RadioButton
    Friend WithEvents rb_preserve_all As System.Windows.Forms.RadioButton
    Friend WithEvents rbEndWith As System.Windows.Forms.RadioButton
    Friend WithEvents rbContains As System.Windows.Forms.RadioButton
    Friend WithEvents rbStartsWith As System.Windows.Forms.RadioButton
    Friend WithEvents rbSmallerThen As System.Windows.Forms.RadioButton
    Friend WithEvents rbGreatherThen As System.Windows.Forms.RadioButton
    Friend WithEvents rbEqual As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxTextCondition As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxTextCondition As System.Windows.Forms.CheckBox
    Friend WithEvents rbGreaterOrEqual As System.Windows.Forms.RadioButton
    Friend WithEvents rbSmallerOrEqual As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonAddFromClipboard As System.Windows.Forms.Button
End Class

End Namespace
