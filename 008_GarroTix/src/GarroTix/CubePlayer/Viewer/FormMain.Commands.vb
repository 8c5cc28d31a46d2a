Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

#Region "Active result"

    ''' <summary>
    ''' The table source of the active document, as ActiveCubePlayerResultsTableSource gives it.
    ''' </summary>
    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
        Get
            Return Me.ActiveCubePlayerResultsTableSource
        End Get
    End Property

    ''' <summary>
    ''' The query result of the active document's table; Nothing when it shows none.
    ''' </summary>
    Public ReadOnly Property QueryResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Dim Source As CubePlayerResultsTableSource = Me.ActiveCubePlayerResultsTableSource
            If Source Is Nothing Then Return Nothing
            Return Source.QueryTableResult
        End Get
    End Property

#End Region

#Region "Table functions"

    Private Sub OnMenuColumnFunctionClicked(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        OnMenuFunctionClicked(MySender, "Column")
    End Sub

    Private Sub OnMenuRowFunctionClicked(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        OnMenuFunctionClicked(MySender, "Row")
    End Sub

    ''' <summary>
    ''' The button's Tag is the hierarchy the function applies to (or the cube, for the whole
    ''' axis). The function is chosen in the function selector and run on the table source.
    ''' </summary>
    Private Sub OnMenuFunctionClicked(ByVal MySender As Object, ByVal MyAxis As String)
        Dim Button As RibbonButton = TryCast(MySender, RibbonButton)
        If Button Is Nothing Then Exit Sub
        Dim Source As CubePlayerResultsTableSource = Me.CubePlayerResultsTableSource
        If Source Is Nothing OrElse Me.QueryResult Is Nothing Then Exit Sub

        Dim MyHierarchy As Heirarchy = TryCast(Button.Tag, Heirarchy)
        Dim MyCube As Cube = Me.QueryResult.SelectedCube
        Dim Selector As New FormOlapFunctionSelector(MyCube, "", "", If(MyHierarchy Is Nothing, "", MyHierarchy.UniqueName), False, MyAxis)
        Selector.ImageList16 = Me.ImageList16
        Selector.ImageList16Olap = Me.ImageList16Olap
        Selector.SetButtonIcons()
        Selector.ShowDialog(Me)

        If Selector.DialogOk = True Then
            Dim MyFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction = Selector.ParserFunction
            If MyAxis = "Column" Then
                If MyHierarchy Is Nothing Then Source.OnExecuteColumnFunction(MyFunction) Else Source.OnExecuteColumnFunction(MyFunction, MyHierarchy)
            Else
                If MyHierarchy Is Nothing Then Source.OnExecuteRowFunction(MyFunction) Else Source.OnExecuteRowFunction(MyFunction, MyHierarchy)
            End If
        End If

        Selector.Close()
        Selector.Dispose()
        FocusEnsure()
    End Sub

#End Region

#Region "Graph"

    ''' <summary>
    ''' Resets the chart properties of the active document's 2D graph.
    ''' </summary>
    Friend Sub OnMenuGraph2DReset(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DReset.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
        Dim Doc As Object = Me.DockingManager.ActiveDocument.DockHandler.Form
        If Doc.Tag Is Nothing Then Exit Sub

        Dim GraphSource As Object = Nothing
        Select Case True
            Case TypeOf Doc Is FormQueryDashboardSource, TypeOf Doc Is FormQueryDesignerSource, TypeOf Doc Is FormQueryResultsSource, _
                 TypeOf Doc Is FormQueryStaticReportSingleSource, TypeOf Doc Is FormQueryStaticReportMultiSource
                GraphSource = Doc.CubePlayerResultsGraph2DSource
        End Select

        If TypeOf GraphSource Is CubePlayerGraph2DSource OrElse TypeOf GraphSource Is CubePlayerStaticReportGraph2DSource Then
            GraphSource.ResetGraphProperties()
        End If
    End Sub

#End Region

#Region "Messages"

    Friend Sub ErrorInvalidItemName()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_INVALLID_NAME & vbNewLine & My.Resources.CubePlayerLocalization.Z00063_INVALLID_NAME_1, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Sub ErrorCanNotRegisterObject()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_REGISTRATION_FAILED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Sub ErrorInvalidLocation()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_INVALID_LOCATION, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' As EditionRestrictionMessasge, for a feature of a later version.
    ''' </summary>
    Friend Sub VersionRestrictionMessasge(ByVal MyVersion As String)
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00060_LICENCE_RESTRICTION & " (" & MyVersion & ")", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "Skins and localization"

    ''' <summary>
    ''' The top panel of the main control panel (the start page).
    ''' </summary>
    Friend ReadOnly Property MainControlPanelTop() As GarroTix.Controls.ControlBase.SuperPanelView
        Get
            Return Me.DCStartPage.PanelTop
        End Get
    End Property

    Private Sub OnMenuSkinsBlack(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSkinsBlack.Click
        ApplySkin(VisualStyle.Office2007Black)
    End Sub

    Private Sub OnMenuSkinsBlue(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSkinsBlue.Click
        ApplySkin(VisualStyle.Office2007Blue)
    End Sub

    Private Sub OnMenuSkinsSilver(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSkinsSilver.Click
        ApplySkin(VisualStyle.Office2007Silver)
    End Sub

    ''' <summary>
    ''' The style is shown, kept in the configuration and passed on to the open designers.
    ''' </summary>
    Private Sub ApplySkin(ByVal MyStyle As VisualStyle)
        Me.VisualStyle = MyStyle
        If Me.CPConfiguration IsNot Nothing Then Me.CPConfiguration.VisualStyle = MyStyle
        InitialiseSkinOnDockContents()
    End Sub

    ''' <summary>
    ''' Resources are read in the selected culture, and every open document is localized again.
    ''' </summary>
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        If Me.mvarCulture IsNot Nothing Then
            My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = Me.mvarCulture
        End If
        For Each Content As GarroTix.DockingManager.IDockContent In Me.DockingManager.Documents
            If TypeOf Content Is GarroTix.Connectors.MSOlap80.Constants.ILocalization Then
                CType(Content, GarroTix.Connectors.MSOlap80.Constants.ILocalization).ResetLocalization()
            End If
        Next
    End Sub

#End Region

#Region "Execute and rename"

    ''' <summary>
    ''' Runs the active document, where IsRunEnabled allows it.
    ''' </summary>
    Friend Sub ExecuteCurrentObject()
        If Not IsRunEnabled() Then Exit Sub
        Dim Doc As Object = Me.DockingManager.ActiveDocument.DockHandler.Form
        Select Case True
            Case TypeOf Doc Is FormQueryDesignerSource
                CType(Doc, FormQueryDesignerSource).ExecuteManually()
            Case TypeOf Doc Is FormMDXQuerySource
                ' As F5 in the MDX source: its result tabs, or a CREATE GLOBAL CUBE's local cube.
                PreviewResult()
            Case TypeOf Doc Is FormReportViewer
                CType(Doc, FormReportViewer).Execute()
        End Select
    End Sub

    ''' <summary>
    ''' F4 in the MDX source runs its query in a window of its own.
    ''' </summary>
    Private Sub ExecutePopUp()
        If Not IsActiveDocumentType(GetType(FormMDXQuerySource)) Then Exit Sub
        DirectCast(Me.DockingManager.ActiveDocument, FormMDXQuerySource).Execute(Nothing)
    End Sub

    Private Sub ExecuteSelectedMdxFragment(ByVal MyOnlyCaptions As Boolean)
        If Not IsActiveDocumentType(GetType(FormMDXQuerySource)) Then Exit Sub
        DirectCast(Me.DockingManager.ActiveDocument, FormMDXQuerySource).ExecuteSelectedMdxFragment(MyOnlyCaptions)
    End Sub

    Private Sub ExecuteExternalHelp()
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpContents(Me.Handle, SelectedLanguage)
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renames the item the active document shows, through the RenameItem of its kind.
    ''' </summary>
    Private Sub RenameCurrentObject()
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
        Dim MyTag As Object = Me.DockingManager.ActiveDocument.DockHandler.Form.Tag
        Select Case True
            Case TypeOf MyTag Is QueryDesigner
                RenameItem(CType(MyTag, QueryDesigner))
            Case TypeOf MyTag Is QueryEditor
                RenameItem(CType(MyTag, QueryEditor))
            Case TypeOf MyTag Is QueryHistory
                RenameItem(CType(MyTag, QueryHistory))
            Case TypeOf MyTag Is QueryStaticReport
                RenameItem(CType(MyTag, QueryStaticReport))
            Case TypeOf MyTag Is GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
                RenameItem(CType(MyTag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))
        End Select
    End Sub

#End Region

#Region "Import, print and table commands"

    Private Sub OnMenuFileImportDynamicDocumentLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDynamicDocumentLocal.Click
        ImportDynDoc(True)
    End Sub

    Private Sub OnMenuFileImportDynamicDocumentMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDynamicDocumentMaster.Click
        ImportDynDoc(False)
    End Sub

    Private Sub OnMenuFileImportStaticReportLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportStaticReportLocal.Click
        ImportStaticReport(True)
    End Sub

    Private Sub OnMenuFileImportStaticReportMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportStaticReportMaster.Click
        ImportStaticReport(False)
    End Sub

    Private Sub OnMenuFileImportDesignerLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDesignerLocal.Click
        ImportDesigner(True)
    End Sub

    Private Sub OnMenuFileImportDesignerMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDesignerMaster.Click
        ImportDesigner(False)
    End Sub

    Private Sub OnMenuFileImportABCLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportABCLocal.Click
        ImportABC(True)
    End Sub

    Private Sub OnMenuFileImportABCMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportABCMaster.Click
        ImportABC(False)
    End Sub

    Private Sub OnMenuFileImportDashBoardLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDashBoardLocal.Click
        ImportDashBoard(False)
    End Sub

    Private Sub OnMenuFileImportDashBoardMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileImportDashBoardMaster.Click
        ImportDashBoard(True)
    End Sub

    ''' <summary>
    ''' As ImportDesigner, for a dashboard file of the local or the master catalog: an unset
    ''' catalog first offers to configure it, and the file picked is added to the dashboards.
    ''' </summary>
    Private Sub ImportDashBoard(ByVal MyMaster As Boolean)
        If Me.CPConfiguration Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(If(MyMaster, Me.CPConfiguration.MasterCatalogFolder, Me.CPConfiguration.CatalogFolder)) Then
            If MessageBox.Show(If(MyMaster, My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED), "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            If MyMaster Then OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty) Else OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
        End If
        Dim MyFolder As String = If(MyMaster, Me.CPConfiguration.MasterCataLogDashboard, Me.CPConfiguration.CataLogDashboard)
        If String.IsNullOrEmpty(MyFolder) Then Exit Sub
        If Not IO.Directory.Exists(MyFolder) Then
            If MyMaster Then ErrorMastercatalogNotAvailable()
            Exit Sub
        End If

        Dim dialog As New OpenFileDialog
        dialog.Filter = "CubePlayer Dashboard (.dashboard-cfg)|*.dashboard-cfg"
        dialog.Multiselect = False
        dialog.InitialDirectory = MyFolder
        If dialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

        DCWorkspaceExplorer.DashBoardGeneratorControl.AddExistingDashBoard(New IO.FileInfo(dialog.FileName))
    End Sub

    ''' <summary>
    ''' Runs the active document's own handler of that name, as the other table commands forward
    ''' theirs; a document without one is left as it is.
    ''' </summary>
    Private Function ForwardToActiveDocument(ByVal MyMethod As String, ByVal ParamArray MyArguments() As Object) As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then Return False
        Dim Doc As Object = Me.DockingManager.ActiveDocument.DockHandler.Form
        If Doc.Tag Is Nothing Then Return False
        If Doc.GetType.GetMember(MyMethod).Length = 0 Then Return False
        CallByName(Doc, MyMethod, CallType.Method, MyArguments)
        Return True
    End Function

    Private Sub OnMenuFilePrint(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFilePrint.Click
        ForwardToActiveDocument("OnPrint", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuFilePrintSetup(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFilePrintSetup.Click
        ForwardToActiveDocument("OnPrintSetup", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuTableDisplaySimple(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableDisplaySimple.Click
        ForwardToActiveDocument("OnTableDisplaySimple", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuTableDisplayPartial(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableDisplayPartial.Click
        ForwardToActiveDocument("OnTableDisplayPartial", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuTableDisplayFull(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableDisplayFull.Click
        ForwardToActiveDocument("OnTableDisplayFull", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuTableAddCubeDimensions(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableAddCubeDimensions.Click
        ForwardToActiveDocument("OnAddCubeDimensions", Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnMenuTableFilter(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableFilter.Click
        ForwardToActiveDocument("OnTableFilter", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The static single-source report names its handler OnTableShowNormalSubtotal.
    ''' </summary>
    Private Sub OnMenuTableResultsDisplayNormalSubTotal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplayNormalSubTotal.Click
        If Not ForwardToActiveDocument("OnTableShowAsNormalSubtotal", Nothing, EventArgs.Empty) Then
            ForwardToActiveDocument("OnTableShowNormalSubtotal", Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Static reports open the range analysis of their table here, as the distribution analysis
    ''' opens for them; other documents run their own handler.
    ''' </summary>
    Private Sub OnRBAnalysisRange(ByVal sender As Object, ByVal e As EventArgs) Handles RBAnalysisRange.Click
        ShowAnalysisOfActiveTable(Function(t) New Global.CubePlayer.BIAnalysis.Viewer.RangeAnalysis.FormRangeAnalysisViewStatic(t), "OnTableShowAsRangeAnalysis")
    End Sub

    ''' <summary>
    ''' The ABC analysis of the active document's table, opened as the range analysis opens.
    ''' </summary>
    Private Sub OnRBAnalysisABC(ByVal sender As Object, ByVal e As EventArgs) Handles RBAnalysisABC.Click
        ShowAnalysisOfActiveTable(Function(t) New Global.CubePlayer.BIAnalysis.Viewer.ABCAnalysis.StaticFormABCAnalysisView(t), "OnTableShowAsABC")
    End Sub

    ''' <summary>
    ''' A static report's analysis view of its table, shown here; other documents run their own
    ''' handler of that name.
    ''' </summary>
    Private Sub ShowAnalysisOfActiveTable(ByVal MakeStaticView As Func(Of CubePlayerStaticReportTableSource, Form), ByVal MyHandler As String)
        Dim Doc As Object = If(Me.DockingManager.ActiveDocument Is Nothing, Nothing, Me.DockingManager.ActiveDocument.DockHandler.Form)
        If TypeOf Doc Is FormQueryStaticReportSingleSource OrElse TypeOf Doc Is FormQueryStaticReportMultiSource Then
            If Doc.Tag Is Nothing OrElse Doc.CubePlayerResultsTableSource Is Nothing Then Exit Sub
            MakeStaticView(CType(Doc.CubePlayerResultsTableSource, CubePlayerStaticReportTableSource)).Show(Me)
        Else
            ForwardToActiveDocument(MyHandler)
        End If
    End Sub

    ''' <summary>
    ''' Lists the active graph's pair measures in the selected-measure menu.
    ''' </summary>
    Private Sub OnMenuGraph2DPairMeasures(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DPairMeasures.Click
        SetGraph2DMeasures_PairMeasures()
    End Sub

#End Region

End Class
End Namespace
