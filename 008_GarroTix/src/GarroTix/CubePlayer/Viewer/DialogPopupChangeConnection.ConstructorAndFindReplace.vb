' Sets up a find-and-replace dialog for server, database and cube names, with a search scope of
' checkboxes and panels. The constructor hides the tab strip, shows the first page and puts focus
' in the find-server box. It then fills captions from localized resources and images from the main
' form's shared image list, and applies a visual style through InitColors. Callers read the
' outcome through read-only properties that return the dialog's flag and the trimmed text of the
' six find and replace boxes.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Starts True and stays True for the whole constructor body. The constructor clears it just
    ''' before calling InitColors, so code that checks it can tell construction from later use.
    ''' </summary>
    Private mvarFirstPass As Boolean = True

    Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' With the tab headers hidden, the user cannot click between pages, so only code that sets
        ' SelectedPageIndex can change the visible page; index 0 is the page shown first.
        tabMain.HideTabs = True
        tabMain.SelectedPageIndex = 0
        TextBoxFindServer.Select()

        ' Add any initialization after the InitializeComponent() call.
        Try

            ' Any exception in this Try, such as a missing main form or an image index out of
            ' range, jumps to the empty Catch. Every caption or image after the failing line then
            ' stays at its designer value, but KeyPreview and InitColors below still run.
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE_CONNECTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE_CONNECTION
            GroupBoxFind.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_FIND
            GroupBoxReplace.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REPLACE

            GroupBoxLookIn.Text = My.Resources.CubePlayerLocalization.Z00052_LOOK_IN
            LabelFindServer.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER_NAME
            LabelFindDatabase.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATABASE_NAME
            LabelFindCube.Text = My.Resources.CubePlayerLocalization.ELEMENT_CUBE_NAME

            LabelReplaceServer.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER_NAME
            LabelReplaceDatabase.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATABASE_NAME
            LabelReplaceCube.Text = My.Resources.CubePlayerLocalization.ELEMENT_CUBE_NAME

            CheckBoxWorkspace.Text = My.Resources.CubePlayerLocalization.TAB_PAGE_PROJECT
            CheckBoxDashboard.Text = My.Resources.CubePlayerLocalization.TAB_PAGE_DASH_BOARD
            CheckBoxDynamicDocuments.Text = My.Resources.CubePlayerLocalization.TAB_PAGE_DOCUMENTS
            CheckBoxStaticReports.Text = My.Resources.CubePlayerLocalization.TAB_PAGE_REPORTS
            CheckBoxABCAnalysis.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_NEW_ABC_ANALYSIS
            CheckBoxSelectedFolders.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_FOLDERS
            CheckBoxUserdefined.Text = My.Resources.CubePlayerLocalization.ELEMENT_USER_DEFINED_OBJECTS
            CheckBoxLocalFiles.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCAL_FILES_REPOSITORY_EXPLORER

            SPVWorkspace.PanelText = My.Resources.CubePlayerLocalization.TAB_PAGE_PROJECT
            SPVDashboard.PanelText = My.Resources.CubePlayerLocalization.TAB_PAGE_DASH_BOARD
            SPVDynamicDocuments.PanelText = My.Resources.CubePlayerLocalization.TAB_PAGE_DOCUMENTS
            SPVStaticReports.PanelText = My.Resources.CubePlayerLocalization.TAB_PAGE_REPORTS
            SPVABCAnalysis.PanelText = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_NEW_ABC_ANALYSIS
            SPVSelectedFolders.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_FOLDERS
            SPVLocal.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_LOCAL_FILES_REPOSITORY_EXPLORER

            CheckAllWorkspace.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllDashboards.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllDynamicDocuments.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllLocal.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllSelected.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllStaticReports.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            CheckAllABCAnalysis.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL

            CheckBoxIncludeSubDirectories.Text = My.Resources.CubePlayerLocalization.ELEMENT_INCLUDE_SUB_DIRECTORIES

            ButtonFindConnection.Text = My.Resources.CubePlayerLocalization.ELEMENT_FIND_CONNECTION
            ButtonReplaceConnection.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE_CONNECTION
            ' The scan button reuses the Find caption with " !" appended, so it reads differently
            ' from the Find group box caption set above.
            ButtonScan.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_FIND & " !"
            ButtonSelectFolder.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonBack.Text = My.Resources.CubePlayerLocalization.ELEMENT_BACK
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' These images use fixed positions in the shared image list instead of ImageIndexes
            ' constants, and the find and replace buttons share the same image.
            ButtonFindConnection.Image = FormMain.MainForm.ImageList16.Images(109)
            ButtonReplaceConnection.Image = FormMain.MainForm.ImageList16.Images(109)
            ButtonScan.Image = FormMain.MainForm.ImageList16.Images(31)

            ButtonBack.Image = FormMain.MainForm.ImageList16.Images(60)

            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception

        End Try
        ' Lets the form receive key events before the control that has focus.
        Me.KeyPreview = True

        mvarFirstPass = False
        InitColors()

    End Sub

    ''' <summary>
    ''' Select Case (True) runs the first branch whose expression is True. Each test uses Is on the
    ''' exact renderer type, so a subclass of one of these renderers, or any other renderer, falls
    ''' through to Case Else and gets the Blue style.
    ''' </summary>
    Public Sub InitColors()

        Try

            Select Case (True)
                Case (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                Case (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    ' This assignment is repeated at the end of the Try block, so the Blue branch
                    ' ends with the same background as every other branch.
                    Me.BackColor = Color.White

                Case (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            End Select

            Me.BackColor = Color.White

        Catch ex As Exception

            ' Even when reading the renderer or setting the style throws, the form still gets a
            ' white background, so the colour is the same on every path.
            Me.BackColor = Color.White

        End Try

    End Sub

    ''' <summary>
    ''' Reports the dialog's mvarDialogOk flag as it stands when read.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Each text property trims leading and trailing whitespace, so "  srv01 " is returned as
    ''' "srv01" and a box holding only spaces yields "".
    ''' </summary>
    Public ReadOnly Property FindServer() As String
        Get
            Return TextBoxFindServer.Text.Trim
        End Get
    End Property

    Public ReadOnly Property ReplaceServer() As String
        Get
            Return TextBoxReplaceServer.Text.Trim
        End Get
    End Property
    Public ReadOnly Property FindDatabase() As String
        Get
            Return TextBoxFindDatabase.Text.Trim
        End Get
    End Property

    Public ReadOnly Property ReplaceDatabase() As String
        Get
            Return TextBoxReplaceDatabase.Text.Trim
        End Get
    End Property

    Public ReadOnly Property FindCube() As String
        Get
            Return TextBoxFindCube.Text.Trim
        End Get
    End Property

    Public ReadOnly Property ReplaceCube() As String
        Get
            Return TextBoxReplaceCube.Text.Trim
        End Get
    End Property

End Class
End Namespace
