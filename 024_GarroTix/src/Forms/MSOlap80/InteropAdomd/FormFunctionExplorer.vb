' A form that lists functions and builds its own toolbar when it is created. The constructor runs
' the designer setup first, then passes the form and the base image list to FunctionExplorer and
' adds four image-only buttons to the tool strip. The QueryClient property hands out
' FunctionExplorer's query client and cannot be set.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace Forms.MSOlap80.InteropAdomd
Public Class FormFunctionExplorer
    Inherits FormDCFunctionExplorer

#Region "Constructor & Destructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitialiseControlState()
    End Sub

#End Region

#Region "Initialisation"

    ''' <summary>
    ''' This reads designer-made controls such as ToolBandControl, so it must run after
    ''' InitializeComponent.
    ''' </summary>
    Private Sub InitialiseControlState()
        ' initialise function explorer
        FunctionExplorer.InitialiseControlState(Me, MyBase.ImageList16)

        ' Style the toolbar buttons
        Me.ToolBandControl.ImageList = MyBase.ImageList16
        ' Images are taken by index (0, 2, 3, 4), so the image list needs at least five images or
        ' Images(4) throws.
        Me.ToolButtonNewGroup = New ToolStripButton(MyBase.ImageList16.Images(0))
        Me.ToolButtonNewFunction = New ToolStripButton(ImageList16.Images(2))
        Me.ToolButtonRefresh = New ToolStripButton(ImageList16.Images(3))
        Me.ToolButtonProperties = New ToolStripButton(ImageList16.Images(4))
        Me.ToolButtonNewGroup.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolButtonNewFunction.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolButtonRefresh.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolButtonProperties.DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.ToolBandControl.Items.Add(Me.ToolButtonNewGroup)
        Me.ToolBandControl.Items.Add(Me.ToolButtonNewFunction)
        ' The order of the Add calls sets the left-to-right order, with this separator between the
        ' two New buttons and the other two.
        Me.ToolBandControl.Items.Add(New ToolStripSeparator())
        Me.ToolBandControl.Items.Add(Me.ToolButtonRefresh)
        Me.ToolBandControl.Items.Add(Me.ToolButtonProperties)

        Me.ToolButtonNewGroup.Text = "New Group"
        Me.ToolButtonNewFunction.Text = "New Function"
        Me.ToolButtonRefresh.Text = "Refresh"
        Me.ToolButtonProperties.Text = "Properties"
        ' These two buttons start disabled, while New Group and Refresh can be used at once.
        Me.ToolButtonNewFunction.Enabled = False
        Me.ToolButtonProperties.Enabled = False
    End Sub

#End Region

    ''' <summary>
    ''' Each read goes straight to FunctionExplorer, so callers get whatever client it holds at that
    ''' moment.
    ''' </summary>
    Public ReadOnly Property QueryClient() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryClient
        Get
            Return FunctionExplorer.QueryClient
        End Get
    End Property

End Class
End Namespace
