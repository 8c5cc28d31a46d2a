' Styles a ribbon dialog base to match whichever ToolStrip renderer the application has installed,
' then leaves empty button handlers and a result flag for derived dialogs. The constructor picks a
' visual style, back colour and embedded banner bitmap from the renderer type. Subclasses override
' the handlers and set mvarDialogOk, which callers read through DialogOk.
Imports GarroTix.Controls

Namespace Forms.FormBase
Public Class DialogPopupBaseNoTab
    Inherits C1.Win.C1Ribbon.C1RibbonForm
    ''' <summary>
    ''' Initializes a new instance of the class.
    ''' </summary>
    Public Sub New()
        ' Office 2007 Renderer Implementation
        Dim strAssemblyFile As String = "Banner_Blue.bmp"

        InitializeComponent()

        ' Any failure while styling or loading the banner is swallowed, so the dialog still opens
        ' with its designer defaults.
        Try

            If DesignMode Then Exit Sub

            ' Only the first matching case runs; Is compares exact types, so a renderer subclass
            ' matches none and the blue banner is kept.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    strAssemblyFile = "Banner_Black.bmp"
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    ' An empty name means the Dark and Light renderers get no banner image.
                    strAssemblyFile = ""
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    strAssemblyFile = ""
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    strAssemblyFile = "Banner_Silver.bmp"
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                    Me.BackColor = Color.White
            End Select

            If strAssemblyFile <> "" Then
                Dim executingAssembly As Reflection.Assembly
                executingAssembly = Reflection.Assembly.GetExecutingAssembly()
                ' The name must match the manifest resource name in the running assembly.
                Me.PanelTop.PanelBackgroundImage = Image.FromStream(executingAssembly.GetManifestResourceStream(strAssemblyFile))
            End If

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' These do nothing here; derived dialogs override them to react to the buttons.
    ''' </summary>
    Protected Overridable Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
    End Sub
    Protected Overridable Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
    End Sub
    Protected Overridable Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
    End Sub
    ''' <summary>
    ''' Stays False unless a derived class sets it.
    ''' </summary>
    Protected mvarDialogOk As Boolean
    Public Overridable ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
End Class
End Namespace
