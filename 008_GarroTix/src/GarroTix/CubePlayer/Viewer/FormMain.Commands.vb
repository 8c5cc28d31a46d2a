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
    ''' The query result of the active document; Nothing when it shows none.
    ''' </summary>
    Public ReadOnly Property QueryResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
        Get
            Dim Source As CubePlayerResultsTableSource = Me.ActiveCubePlayerResultsTableSource
            If Source Is Nothing Then Return Nothing
            Return TryCast(Source.QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult)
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
                CType(Doc, FormMDXQuerySource).Execute(Nothing)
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

End Class
End Namespace
