' Hosts the CubePlayer start page as a dockable, savable document. The constructor builds the
' welcome header and tooltips, and the InitialiseControl methods later set tree icons, create or
' reuse the StartPage for the configured control panel file, and refresh the form icon and header
' text. Each refresh asks IsControlPanelReadOnly, which answers from the StartPage's cached
' IsReadOnlyPanel_str when that holds True or False. Otherwise it checks master-catalog locations
' and the panel file's User list against the current user and account. The answer picks the red or
' green panel icon, and the Express edition adds a suffix to the header. The constructor reads
' FormMain.MainForm without a check, while the initialisers quietly return when it or its
' ImageList16 is Nothing.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports C1.Win.C1Ribbon
Imports System.ComponentModel
Imports GarroTix.Orion.Catalog
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Viewer.Constants
Imports GarroTix.CP3.Expressions
Imports GarroTixInteropAdomdGraphEngine
Imports GarroTixInteropAdomdDataList
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Orion.Core
Imports GarroTix.Controls.ControlBase


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage
	Inherits GarroTix.DockingManager.DockContent
	Implements ISavableDocument

	Private mvarFormatString As String
	Private mvarStartPage As StartPage
	Private mvarSelectedNode As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
	''' <summary>
	''' Tooltip helper tied to the tree container's handle, which is passed as a 32-bit integer in
	''' the constructor.
	''' </summary>
	Private mvarTooltips As GarroTix.Common.Tooltips

	Private mvarCopyStyle As String

    ''' <summary>
    ''' Delegates to the main form's client on every read, so it throws if FormMain.MainForm is
    ''' Nothing; IsControlPanelReadOnly uses its UserName and AccountName to match panel users.
    ''' </summary>
    Public ReadOnly Property SolutionClient() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client
        Get
            Return FormMain.MainForm.SolutionClient
        End Get
    End Property

    ''' <summary>
    ''' Holds "RTHome" until the document's owner stores another value through LastTab.
    ''' </summary>
    Private mvarLastTab As String = "RTHome"

    Public Property LastTab() As String Implements GarroTix.Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

	Public ReadOnly Property StartPage() As StartPage
		Get
			Return Me.mvarStartPage
		End Get
	End Property

#Region "Construction and Destruction"
	Public Sub New()
		Me.InitializeComponent()
		Me.MainPanel.Caller = Me
        Call PrepareHeaderIcons()
		Me.mvarFormatString = ""
		Me.mvarCopyStyle = ""
		Me.mvarSelectedNode = Nothing
		' Reads the user name straight from FormMain.MainForm with no Nothing check, so the main
		' form must exist before this form is constructed.
		Me.PanelTop.PanelText = "Welcome to CubePlayer, " & FormMain.MainForm.SolutionClient.UserName
		Me.mvarTooltips = New GarroTix.Common.Tooltips(Me.MainPanel.SuperTreeContainer.Handle.ToInt32, "", False)
		Try
			' A failure to load the icon resource is swallowed, leaving the form's default icon.
			Me.Icon = My.Resources.KontrolniPanelZeleni
		Catch eja As Exception

		End Try
		' Lets the form receive key presses before its focused child control does.
		Me.KeyPreview = True

		Me.TabPageContextMenuStrip = TabPagePopupMenu
    End Sub

    Private ConName As String = ""
    Private WorName As String = ""
    Private RepName As String = ""

	Friend Sub InitialiseControlState()
		' If FormMain.MainForm or its ImageList16 is missing, the method does nothing and
		' StartPage keeps its previous value, which is Nothing before the first successful call.
		If FormMain.MainForm Is Nothing Then Return
		If FormMain.MainForm.ImageList16 Is Nothing Then Return
		Call PreparePopupMenu()
		Me.MainPanel.AllowDrop = True
		Me.MainPanel.SuperTreeContainer.AllowDrop = True
		' Indices 110, 2 and 118 are positions in the shared ImageList16, which is why the method
		' stops early when that list is absent.
		Me.SNDefaultConnection.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultConnection.ImageIndex = 110
		Me.SNDefaultReport1.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport2.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport3.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport4.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport5.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultWorkspace.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultWorkspace.ImageIndex = 2
		Me.SNDefaultReport1.ImageIndex = 118
		Me.SNDefaultReport2.ImageIndex = 118
		Me.SNDefaultReport3.ImageIndex = 118
		Me.SNDefaultReport4.ImageIndex = 118
		Me.SNDefaultReport5.ImageIndex = 118
		' An empty ControlPanel setting uses the one-argument StartPage constructor; otherwise the
		' configured panel path is passed in. Each run replaces the previous StartPage object.
		If FormMain.MainForm.CPConfiguration.ControlPanel <> "" Then
			Me.mvarStartPage = New StartPage(Me, FormMain.MainForm.CPConfiguration.ControlPanel)
		Else
			Me.mvarStartPage = New StartPage(Me)
		End If

        ' Read-only panels get the red icon and editable ones the green icon; both branches write
        ' the same button and header text.
        If (IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False")) Then

            Me.Icon = My.Resources.KontrolniPanelCrveni

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        Else
            Me.Icon = My.Resources.KontrolniPanelZeleni

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        ' This edition check overwrites the header set just above, so the final text is FullName,
        ' with " - Express Edition" appended only for the Express edition.
        If (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express) Then

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName & " - Express Edition"

        Else

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        Call PrepareHeaderIcons()
        Call ResetLocalization()

	End Sub

	''' <summary>
	''' Runs the same steps as InitialiseControlState, including building a new StartPage that
	''' replaces the current one.
	''' </summary>
	Friend Sub InitialiseControlState_OnSave()
		If FormMain.MainForm Is Nothing Then Return
		If FormMain.MainForm.ImageList16 Is Nothing Then Return
		Call PreparePopupMenu()
		Me.MainPanel.AllowDrop = True
		Me.MainPanel.SuperTreeContainer.AllowDrop = True
		Me.SNDefaultConnection.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultConnection.ImageIndex = 110
		Me.SNDefaultReport1.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport2.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport3.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport4.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultReport5.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultWorkspace.ImageList = FormMain.MainForm.ImageList16
		Me.SNDefaultWorkspace.ImageIndex = 2
		Me.SNDefaultReport1.ImageIndex = 118
		Me.SNDefaultReport2.ImageIndex = 118
		Me.SNDefaultReport3.ImageIndex = 118
		Me.SNDefaultReport4.ImageIndex = 118
		Me.SNDefaultReport5.ImageIndex = 118
		If FormMain.MainForm.CPConfiguration.ControlPanel <> "" Then
			Me.mvarStartPage = New StartPage(Me, FormMain.MainForm.CPConfiguration.ControlPanel)
		Else
			Me.mvarStartPage = New StartPage(Me)
		End If

        If (IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False")) Then

            Me.Icon = My.Resources.KontrolniPanelCrveni

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        Else
            Me.Icon = My.Resources.KontrolniPanelZeleni

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        If (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express) Then

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName & " - Express Edition"

        Else

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        Call PrepareHeaderIcons()
        Call ResetLocalization()

    End Sub

	''' <summary>
	''' Refreshes only the icon and header and reuses the existing StartPage. That object must
	''' already exist: if it is Nothing, the flag assignment after IsControlPanelReadOnly's Try
	''' block throws.
	''' </summary>
	Private Sub InitialiseIco()
		If FormMain.MainForm Is Nothing Then Return
		If FormMain.MainForm.ImageList16 Is Nothing Then Return

        If (IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False")) Then

            Me.Icon = My.Resources.KontrolniPanelCrveni
            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        Else
            Me.Icon = My.Resources.KontrolniPanelZeleni
            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        If (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express) Then

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName & " - Express Edition"

        Else

            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        Call PrepareHeaderIcons()
        Call ResetLocalization()

    End Sub

	''' <summary>
	''' Works like InitialiseIco but skips the edition check, so the header set here never carries
	''' the Express suffix; StartPage must already exist.
	''' </summary>
	Friend Sub InitialiseControl_MojState()
		If FormMain.MainForm Is Nothing Then Return
		If FormMain.MainForm.ImageList16 Is Nothing Then Return

        If (IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False")) Then

            Me.Icon = My.Resources.KontrolniPanelCrveni
            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        Else
            Me.Icon = My.Resources.KontrolniPanelZeleni
            FormMain.MainForm.ToolButtonStartPage.Text = Me.StartPage.Caption
            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.StartPage.FullName

        End If

        Call PrepareHeaderIcons()
        Call ResetLocalization()

    End Sub

#End Region

#Region "Control Panel Access"
    ''' <summary>
    ''' Decides whether the current user may only view the control panel. The path examined always
    ''' comes from CPConfiguration.ControlPanel. A freshly computed answer is written back to
    ''' StartPage.IsReadOnlyPanel_str, so later calls return it without touching the file.
    ''' </summary>
    Private Function IsControlPanelReadOnly(ByVal Filename As String, ByRef ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, ByVal IsReadOnlyS As String) As Boolean
        Dim IsReadOnly As Boolean
        Dim PanelDocument As GarroTix.Orion.Core.CubePlayerXmlDocument
        Dim ReadErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
        Dim PanelFile As String
        Dim RootNode As System.Xml.XmlNode
        Dim UserXml As String = ""
        Dim UserNode As System.Xml.XmlNode
        Dim UsersNode As System.Xml.XmlNode
        Dim UserFound As Boolean = False
        PanelFile = FormMain.MainForm.CPConfiguration.ControlPanel
        IsReadOnly = False
        Dim RootNodes As System.Xml.XmlNodeList
        Dim FileContent As String
        Dim MasterCatalog As String

        Try
            ' A cached value of True or False, in any letter case, short-circuits all file work;
            ' any other value falls through to a fresh check.
            If Me.StartPage.IsReadOnlyPanel_str.ToUpper() = "False".ToUpper() Or Me.StartPage.IsReadOnlyPanel_str.ToUpper() = "True".ToUpper() Then
                If Me.StartPage.IsReadOnlyPanel_str.ToUpper() = "False".ToUpper() Then Return False
                Return True
            End If

            If File.Exists(PanelFile) Then
                ' Outside the Enterprise edition, a panel whose path starts with any master
                ' catalog path, ignoring case, is read-only. For example, catalog D:\Cat and panel
                ' D:\Cat\Sales.xml gives True.
                If Not (FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Enterprise) Then
                    For Each MasterCatalog In FormMain.MainForm.CPConfiguration.MasterCatalogs
                        If PanelFile.ToUpper().StartsWith(MasterCatalog.ToUpper()) Then
                            Me.StartPage.IsReadOnlyPanel_str = "True"
                            Return True
                        End If
                    Next
                End If

                ReadErrorInfo = Nothing
                ' An unreadable or empty file leaves the Try with IsReadOnly still False, so the
                ' panel counts as editable. When the file does not exist this block is skipped,
                ' the Load below throws, and the Catch also yields False.
                FileContent = ReadFile(PanelFile, ReadErrorInfo)
                If ReadErrorInfo Is Nothing AndAlso FileContent <> "" Then
                    UserFound = True
                Else
                    Exit Try
                End If
            End If

            UserFound = False
            UserNode = Nothing
            PanelDocument = New GarroTix.Orion.Core.CubePlayerXmlDocument()
            ' Clearing XmlResolver keeps Load from fetching external resources, such as DTDs, that
            ' the file references.
            PanelDocument.XmlResolver = Nothing
            PanelDocument.Load(PanelFile)
            ' Expects the first Root element to have a first child that holds the User entries;
            ' any missing level exits with False.
            RootNodes = PanelDocument.GetElementsByTagName("Root")
            If RootNodes.Count <= 0 Then Exit Try

            RootNode = RootNodes.Item(0)
            If RootNode.Name <> "Root" Then Exit Try
            If RootNode.ChildNodes Is Nothing Then Exit Try
            If RootNode.ChildNodes.Count <= 0 Then Exit Try

            UsersNode = RootNode.ChildNodes(0)
            If UsersNode.ChildNodes Is Nothing Then Exit Try
            If UsersNode.ChildNodes.Count <= 0 Then Exit Try

            ' A User entry counts only if its first two attributes are name and then account. Each
            ' counted non-matching entry sets read-only, and a match clears it and stops the loop.
            ' With entries alice/A and bob/B and current user bob/B, alice sets True and bob
            ' resets it to False. With no counted entries, the panel stays editable.
            For Each UserNode In UsersNode.ChildNodes
                If UserNode.Name.Equals("User") AndAlso UserNode.Attributes.Count > 0 Then
                    If UserNode.Attributes.Count > 1 AndAlso UserNode.Attributes(0).Name.Equals("name") AndAlso UserNode.Attributes(1).Name.Equals("account") Then
                        UserXml = UserNode.InnerXml
                        ' Name and account are compared without regard to case by upper-casing
                        ' both sides.
                        If UserNode.Attributes(0).Value.ToUpper().Equals(SolutionClient.UserName.ToUpper()) AndAlso UserNode.Attributes(1).Value.ToUpper().Equals(SolutionClient.AccountName.ToUpper()) Then
                            IsReadOnly = False
                            UserFound = True
                            Exit For
                        End If
                        IsReadOnly = True
                        UserFound = True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        ' Exceptions are swallowed, and the flag keeps the value it had reached. That value is
        ' False unless the throw came inside the User loop after a non-matching entry.
        If IsReadOnly Then
            Me.StartPage.IsReadOnlyPanel_str = "True"
        Else
            Me.StartPage.IsReadOnlyPanel_str = "False"
        End If
        Return IsReadOnly
    End Function

    ''' <summary>
    ''' Returns the text read by XMLHelper.ReadFile, with ErrorInfo left as Nothing. If that call
    ''' throws, it returns String.Empty and sets ErrorInfo to a FileError ApplicationError; the
    ''' caller treats empty text as a failure too.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As String
        Dim Info As System.IO.FileInfo
        Dim Stream As FileStream
        Dim Reader As StreamReader
        Dim Content As String = String.Empty
        ErrorInfo = Nothing
        Reader = Nothing
        Stream = Nothing
        Try
            Content = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(Filename, Nothing)
        Catch ex As Exception
            ErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.FileError, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, "GarroTix.CubePlayer.Viewer.StartPage")
        Finally
            If Reader IsNot Nothing Then Reader.Close()
            If Stream IsNot Nothing Then Stream.Close()
        End Try
        Return Content
    End Function
#End Region

#Region "Design View Menu Manipulation"
	''' <summary>
	''' Declared WithEvents so handlers can attach to these menu items through Handles clauses.
	''' </summary>
	Friend WithEvents MenuMoveRight As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuCopyStyle As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuPasteStyle As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuCopy As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuPaste As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOpenWith As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuBrowse As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptions As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsBlue As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsGreen As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsGrey As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsRed As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsViolet As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsWhite As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuOptionsMore As System.Windows.Forms.ToolStripMenuItem
#End Region


End Class


End Namespace
