' Builds a base ribbon dialog that matches its look to the application's current ToolStrip
' renderer. The constructor checks the renderer's type, picks a ribbon visual style from it, and
' for some renderers loads a banner bitmap from this assembly's embedded resources into the top
' panel. The OK, Cancel and Help buttons are wired to overridable handlers that do nothing here.
' Derived dialogs supply the behaviour and report their outcome through DialogOk.
Imports System.IO
Imports C1.Win.C1Ribbon



Namespace Forms.FormBase
Public Class DialogPopupBaseTab
    Inherits C1RibbonForm


    Public Sub New()
        InitializeComponent()
        Try

            ' Select Case True runs only the first Case whose comparison is true. The renderer's
            ' exact runtime type is compared, so a subclass of a listed renderer falls through to
            ' Case Else.
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    ' The banner comes from a resource embedded in the executing assembly and
                    ' becomes the top panel's background.
                    Dim ThisAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim BannerImageStrm As Stream = ThisAsm.GetManifestResourceStream("Banner_Black.bmp")
                    Dim BannerImage As New Bitmap(BannerImageStrm)
                    If Not BannerImage Is Nothing Then
                        Me.PanelTop.PanelBackgroundImage = BannerImage
                    End If
                    Me.VisualStyle = VisualStyle.Office2007Black
                ' The Dark and Light renderers only set a visual style and keep the designer's top
                ' panel background.
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2010Blue
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Dim ThisAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim BannerImageStrm As Stream = ThisAsm.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim BannerImage As New Bitmap(BannerImageStrm)
                    If Not BannerImage Is Nothing Then
                        Me.PanelTop.PanelBackgroundImage = BannerImage
                    End If
                    Me.VisualStyle = VisualStyle.Office2007Blue
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Dim ThisAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim BannerImageStrm As Stream = ThisAsm.GetManifestResourceStream("Banner_Silver.bmp")
                    Dim BannerImage As New Bitmap(BannerImageStrm)
                    If Not BannerImage Is Nothing Then
                        Me.PanelTop.PanelBackgroundImage = BannerImage
                    End If
                    Me.VisualStyle = VisualStyle.Office2007Silver
                ' Any unlisted renderer gets the same blue banner and style as the base renderer
                ' type.
                Case Else
                    Dim ThisAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim BannerImageStrm As Stream = ThisAsm.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim BannerImage As New Bitmap(BannerImageStrm)
                    If Not BannerImage Is Nothing Then
                        Me.PanelTop.PanelBackgroundImage = BannerImage
                    End If
                    Me.VisualStyle = VisualStyle.Office2007Blue
            End Select

            BackColor = Color.White
        Catch ex As Exception

        End Try
        ' Set again after the Try so the white background still applies if a step inside the Try
        ' throws.
        BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Backing field for DialogOk. It starts False and nothing in this class sets it, so derived
    ''' dialogs assign it in their own button handling.
    ''' </summary>
    Protected mvarDialogOk As Boolean

    ''' <summary>
    ''' These Handles clauses wire the button clicks, and the calls dispatch to any override in a
    ''' derived form.
    ''' </summary>
    Protected Overridable Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

    End Sub

    Protected Overridable Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click

    End Sub

    Protected Overridable Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click

    End Sub

    Public Overridable ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
End Class
End Namespace
