' Builds a dialog for picking query parameters and themes it to match the active tool strip
' renderer. The parameterised constructor adds the MDX command tab only when asked, then stores
' the query parameters and language. Both constructors call InitColors after InitializeComponent,
' so the designer-created panels and tabs exist before their colours are set.
Imports GarroTix
Imports GarroTix.WinForms
Imports System.Drawing
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Orion.Utility
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Orion
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.FormBase
Imports CubesPlayer

Partial Public Class DialogSelectQueryParameters1
    Inherits DialogPopupBaseNoTab
    Implements Connectors.MSOlap80.Constants.ILocalization

    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList

    Private mvarDefaultMdx As String = ""
    Private mvarCurrentMdx As String = ""
    Private dataSource As New DocumentParameters
    Private firstPass As Boolean = True
    Private pureMDX As String = ""
    Private tempMDX As String = ""
    Private IsItRAGexecution As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InitColors()
    End Sub


    Public Sub New(ByVal MyQueryParameters As QueryParameters, _
                   Optional ByVal MySelectedLanguage As LanguageEnum = Nothing, _
                   Optional showMdxTab As Boolean = True)

        MyBase.New()
        ' Stored before InitializeComponent, and read afterwards to decide whether tpMdxCommand
        ' joins tabMain; when False the page is never added.
        Me.showMdxTab = showMdxTab
        InitializeComponent()
        ' Exceptions are passed to E and swallowed, so construction still reaches InitColors.
        Try

            If Me.showMdxTab Then
                tabMain.SuperTabPages.Add(tpMdxCommand)
            End If

            mvarQueryParameters = MyQueryParameters
            ' When the caller omits the language, Nothing gives the enum's zero value.
            SelectedLanguage = MySelectedLanguage
        Catch ex As Exception
            E(ex)
        End Try
        InitColors()
    End Sub

    Private Sub InitColors()
        Try
            ' ok is always True, so each branch simply tests for an exact renderer type; Is on
            ' GetType means subclasses of these renderers fall through to the Else.
            Dim ok As Boolean = True

            If ok = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(Office2007Renderer.Black.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf ok = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(Office2007Renderer.Dark.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)


                PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                tabMain.SuperHeaderType = SuperHeaderTypeEnum.BottomBlueDark

                tabMain.TextInactiveColor = Color.White

            ElseIf ok = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(Office2007Renderer.Light.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver

                PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                tabMain.SuperHeaderType = SuperHeaderTypeEnum.BottomSilver
                tabMain.TextInactiveColor = Color.Black

            ElseIf ok = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(Office2007Renderer.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                BackColor = Color.White
            ElseIf ok = (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(Office2007Renderer.Silver.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver

            Else
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

            End If
            ' Applied after every branch, so the form background ends white whichever style was
            ' chosen.
            BackColor = Color.White
        Catch ex As Exception
            ' If a step above throws, styles already applied stay and only the white background is
            ' ensured.
            BackColor = Color.White
        End Try

    End Sub
End Class
