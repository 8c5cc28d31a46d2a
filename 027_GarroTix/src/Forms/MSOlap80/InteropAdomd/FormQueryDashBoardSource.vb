' Windows Forms partial class that lays out a query dashboard as groups of drop-target panels and
' can turn the panel under focus into a new query editor window. InitailiseControlState sets the
' group direction and calls AddPanelViewers. That creates one viewer per dashboard group and calls
' AddPanels on each, which creates one SmartPanel per dashboard panel, wires its drag handlers and
' calls AddPanelSource. mvarCurrentPanelSource links the keyboard paths to the panel being worked
' on: CreateNewWindowByControlKey writes a skeleton query file through CreateQueryFile, pastes the
' panel into it and opens it, while OnControlKey flips that panel's new-window flag. The drop and
' parameter methods are overridable hooks with empty bodies here.
Imports System.Xml
Imports GarroTix.Forms.MSOlap80

Imports GarroTix.Common.Errors

Namespace Forms.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormQueryDashBoardSource
    Inherits FormQueryMultiResultsSource

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Errors from disposing the designer components are swallowed, so one failing component
        ' cannot stop the form from being released.
        Try
            If disposing Then
                ' components stays Nothing when the designer added no components that need
                ' disposal.
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

        Finally
            ' Runs in Finally so base disposal happens even if disposing the components threw.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de Windows Forms.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanelGroup
        '
        Me.MainPanelGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        '
        'FormQueryDashBoardSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 448)
        Me.Name = "FormQueryDashBoardSource"
        Me.Text = "FormQueryDashBoardSource1"
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#Region "Variables"
    ''' <summary>
    ''' The dashboard model the form lays out. The protected constructor leaves it Nothing, and
    ''' InitailiseControlState and AddPanelViewers read it without checking, so a derived class
    ''' using that constructor must assign it before the control state is initialised.
    ''' </summary>
    Protected mvarQueryDashBoard As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard
    Protected mvarCurrentPanel As Controls.SmartPanel.SmartPanel
    ''' <summary>
    ''' Data source of the panel currently being acted on. CreateNewWindowByControlKey and
    ''' OnControlKey read it and do nothing with it while it is Nothing.
    ''' </summary>
    Protected mvarCurrentPanelSource As Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
#End Region

#Region "*->Context Menus"


    Private mvarLastTab As String = "RTTable"

#End Region


    ''' <summary>
    ''' This Code has been added  for view combo 
    ''' This code has been add for Filtering
    ''' 'Copy and Paste behavior for Query Views
    ''' </summary>
    ''' <remarks>Add In GarroTix Version October 2010</remarks>
    Dim UseAsFilterGroup As String = ""
    Dim UseAsFilterPanel As String = ""
#Region "Constants (Context, DataObjectInfo)"
    Protected mvarCopyMdx As String = String.Empty
#End Region
#Region "Error Handling"
    ''' <summary>
    ''' Parameterless constructor for the designer and derived forms; it starts with no dashboard
    ''' and no current panel source.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        'Create an Empty Dashboard 
        mvarQueryDashBoard = Nothing
        mvarCurrentPanelSource = Nothing
    End Sub
    ''' <summary>
    ''' Keeps the caller's dashboard so InitailiseControlState can build the viewers and panels from
    ''' its groups.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoard As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        mvarQueryDashBoard = MyQueryDashBoard
        mvarCurrentPanelSource = Nothing

    End Sub
#End Region

#Region "Level 1 SmartPanel--Creating Source Panel Logic"

    ''' <summary>
    ''' Here we intercept the Dropping of DataItems such as dimensions,measures,tuples,axisreminder,whereclause,cells,queries
    ''' extract the information, mdx,cube...,type e.t.c , pass it to the necessary panel
    ''' </summary>
    ''' <param name="MySolution"></param>
    ''' <param name="MyMdx"></param>
    ''' <remarks>Addded in Garrotix Version Aug 2010</remarks>
    Protected Overridable Sub CreateNewWindowByControlKey(ByRef MySolution As Connectors.MSOlap80.AdomdInterop.Solutions.Solution, ByRef MyMdx As String, Optional ByVal MyIncludeExceptions As Boolean = False)
        Dim MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
        Dim itemFolder As String = String.Empty
        Dim itemFile As String = ""
        Dim itemName As String = ""
        ' The form's Tag must be set and a solution given; otherwise no window is created.
        If Me.Tag Is Nothing Then
            Return
        End If
        If MySolution Is Nothing Then
            Return
        End If
        If Not mvarCurrentPanelSource Is Nothing Then
            If Not mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then
                ' The name is taken only when CheckItemName accepts it; otherwise it stays empty
                ' and the method returns at the name check below.
                If CheckItemName(mvarCurrentPanelSource.QueryDashBoardPanel.ItemName) Then
                    itemName = mvarCurrentPanelSource.QueryDashBoardPanel.ItemName
                End If
            End If
        End If
        ' Editor files live in an Editors folder under the solution folder, e.g. project location
        ' "Proj" and solution "Sol" give Proj\Sol\Editors.
        itemFolder = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        If CheckFolderExists(itemFolder) Then
            ' The returned path is the file CreateQueryFile will write; an empty result, or a
            ' missing folder, means nothing is created.
            itemFile = CheckFileExists(itemFolder, itemName, False)
        End If
        If itemFile = "" Then
            Return
        End If
        If itemName = "" Then
            Return
        End If

        ' Reset before the call because CreateQueryFile passes it ByRef to the solution's
        ' RegisterEditorQuery.
        MyErrorInfo = Nothing
        Dim itemQueryEditor As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor = CreateQueryFile(MySolution, itemFile, itemName, MyErrorInfo, MyMdx)
        If Not itemQueryEditor Is Nothing Then
            If Not Me.mvarCurrentPanelSource Is Nothing Then
                If Not Me.mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then
                    ' Copies the current dashboard panel into the new editor, passing
                    ' MyIncludeExceptions through.
                    itemQueryEditor.Paste(Me.mvarCurrentPanelSource.QueryDashBoardPanel, MyIncludeExceptions)
                End If
            End If
            ' A failure while setting the graph flag is ignored so the new window still opens.
            Try
                itemQueryEditor.Show2DGraph = Me.IsGraphPanelPresent()
            Catch exp As Exception

            End Try
            ' Reached only when a registered editor came back; a Nothing result from
            ' CreateQueryFile opens nothing.
            CreateNewWindow(itemQueryEditor)
        End If
    End Sub

    ''' <summary>
    ''' Builds a minimal QueryEditor XML file for the selected cube, saves it to MyFilename, reloads
    ''' it as a QueryEditor and registers it with the solution. Any exception or failed check yields
    ''' Nothing.
    ''' </summary>
    Protected Overridable Overloads Function CreateQueryFile(ByRef MySolution As Connectors.MSOlap80.AdomdInterop.Solutions.Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, ByRef MyMdx As String) As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        Try
            'Create a dummy file then add to collection of objects for Solution newly craeated
            'THose files will be overwritten as soon as its first save is done automatically
            If CubePlayerResultsTableSource Is Nothing Then
                Return Nothing
            End If
            ' MyMdx is ByRef, so the caller's Nothing also becomes an empty string.
            If MyMdx Is Nothing Then
                MyMdx = ""
            End If

            Dim userXmlDocument As Garrotix.Orion.Core.CubePlayerXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument

            Dim docDeclarationXML As XmlDeclaration = userXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            Dim queryElement As XmlElement = userXmlDocument.CreateElement("QueryEditor")
            queryElement.SetAttribute("name", MyItemName)
            queryElement.SetAttribute("description", "")

            ' The root is appended first and the declaration is then inserted before it, which
            ' leaves the declaration as the document's first node.
            userXmlDocument.AppendChild(queryElement)
            userXmlDocument.InsertBefore(docDeclarationXML, queryElement)

            'Server
            Dim ServerElement As XmlElement = userXmlDocument.CreateElement("Server")
            ' Server, database and cube names come from the cube selected in the results table;
            ' the data source text comes from the solution.
            ServerElement.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.DisplayName)
            queryElement.AppendChild(ServerElement)
            'Data Source
            Dim DataSourceElement As XmlElement = userXmlDocument.CreateElement("datasourceinfo")
            DataSourceElement.SetAttribute("name", MySolution.DataSourceInfo)
            queryElement.AppendChild(DataSourceElement)
            'INITIAL_CATALOG
            Dim CatalogElement As XmlElement = userXmlDocument.CreateElement("Database")
            CatalogElement.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name)
            queryElement.AppendChild(CatalogElement)
            'CUBE
            Dim CubeElement As XmlElement = userXmlDocument.CreateElement("Cube")
            CubeElement.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name)
            queryElement.AppendChild(CubeElement)

            'QueryCommand
            Dim QueryCommandsElement As XmlElement = userXmlDocument.CreateElement("QueryCommand")
            queryElement.AppendChild(QueryCommandsElement)
            Dim cdataSection As XmlCDataSection
            ' An empty MDX falls back to the results table's source MDX. For example, a caller
            ' passing Nothing gets "" at the earlier check and the new editor then reuses the
            ' current query.
            If MyMdx = "" Then
                cdataSection = userXmlDocument.CreateCDataSection(CubePlayerResultsTableSource.QueryTableResult.SourceMdx)
            Else
                cdataSection = userXmlDocument.CreateCDataSection(MyMdx)
            End If
            QueryCommandsElement.AppendChild(cdataSection)

            'Query internalQueries
            Dim internalQueriesElement As XmlElement = userXmlDocument.CreateElement("QueryInternalQueries")
            queryElement.AppendChild(internalQueriesElement)
            ' Parameters
            Dim parametersElement As XmlElement = userXmlDocument.CreateElement("QueryParameters")
            queryElement.AppendChild(parametersElement)
            'Layouts
            Dim layoutsElement As XmlElement = userXmlDocument.CreateElement("QueryLayouts")
            queryElement.AppendChild(layoutsElement)
            'Properties
            Dim propertiesElement As XmlElement = userXmlDocument.CreateElement("QueryProperties")
            queryElement.AppendChild(propertiesElement)

            ' The second argument False overwrites any existing file at this path rather than
            ' appending to it.
            Using vwWriter As New System.IO.StreamWriter(MyFilename, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                userXmlDocument.Save(vwWriter)
            End Using
            ' The editor is loaded back from the file just written, and IsValidDocument decides
            ' whether it is kept.
            Dim itemQueryEditor As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor(MySolution, MyFilename)
            If itemQueryEditor.IsValidDocument Then
                ' Only a document that the solution accepts is returned; a failed registration
                ' returns Nothing, and MyErrorInfo carries whatever the solution set.
                If MySolution.RegisterEditorQuery(itemQueryEditor, MyErrorInfo) Then
                    Return itemQueryEditor
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch exp As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' We Intercept the CTRLMENUKEY KEY ok the key based on the current windows's clild SmartPanel(mvarCurrentPanelSource )
    ''' , extract the informtion,mdx, cube.....e.t.c and pass it to the Necessary Panel 
    ''' </summary>
    ''' <param name="MyIsNewWindow"></param>
    ''' <remarks>Addded in Garrotix Version Aug 2010</remarks>
    Public Overridable Sub OnControlKey(ByVal MyIsNewWindow As Boolean)

        ' No group of panels means there is nothing to act on.
        If MainPanelGroup Is Nothing Then
            Return
        End If
        If MainPanelGroup.SmartPanelGroups Is Nothing Then
            Return
        End If
        If MainPanelGroup.SmartPanelGroups.Count <= 0 Then
            Return
        End If
        If Not mvarCurrentPanelSource Is Nothing Then
            If Not mvarCurrentPanelSource.CubePlayerResultsTableSource Is Nothing Then
                ' Each call flips the current panel's new-window flag, and SetCaption_Ctrl then
                ' refreshes its caption to match.
                If (mvarCurrentPanelSource.CubePlayerResultsTableSource.IsNewWindow) Then
                    mvarCurrentPanelSource.CubePlayerResultsTableSource.IsNewWindow = False
                Else

                    mvarCurrentPanelSource.CubePlayerResultsTableSource.IsNewWindow = True
                End If
                mvarCurrentPanelSource.SetCaption_Ctrl()
            End If
        End If
    End Sub
    Protected Overrides Sub InitailiseControlState()
        ' The group container runs across the dashboard direction while each viewer, set in
        ' AddPanelViewers, runs along it. A Horizontal dashboard therefore stacks groups
        ' vertically with panels side by side in each. Other direction values leave the
        ' container's direction unchanged.
        Select Case mvarQueryDashBoard.Direction
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
                MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Vertical
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Horizontal
        End Select
        AddPanelViewers()
        ' Arranging is needed only when there are at least two groups to share the space.
        If Not MainPanelGroup.SmartPanelGroups Is Nothing AndAlso MainPanelGroup.SmartPanelGroups.Count > 1 Then
            MainPanelGroup.ArrangePanelGroups()
        End If
    End Sub

    Protected Overrides Sub AddPanelViewers()
        Dim LagAmout As Integer = 0
        Dim LagDifrence As Integer = 0
        Dim TempLag As Integer = 0
        If mvarQueryDashBoard.QueryDashBoardGroups Is Nothing Then Return
        Dim GroupCount As Integer = mvarQueryDashBoard.QueryDashBoardGroups.Count
        If GroupCount <= 0 Then Return
        ' Sums the stored group lags, read as percentages of the available space.
        For i As Integer = 0 To GroupCount - 1
            TempLag = TempLag + mvarQueryDashBoard.QueryDashBoardGroups.Item(i).Lag
        Next
        Try
            ' A total short of 100 by only 1 or 2 is given to the last group. For example,
            ' 33+33+32=98 gives a difference of 2, and the last group becomes 34, making 100. A
            ' total of 90, or of 100 or more, is left alone.
            If TempLag < 100 Then
                LagDifrence = 100 - TempLag
                If LagDifrence < 3 Then
                    mvarQueryDashBoard.QueryDashBoardGroups.Item(GroupCount - 1).Lag += LagDifrence
                End If
            End If

        Catch exp As Exception

        End Try
        For Each item As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup In mvarQueryDashBoard.QueryDashBoardGroups
            Dim panelViewer As Controls.SmartPanel.SmartPanelViewer = New Controls.SmartPanel.SmartPanelViewer
            panelViewer.Name = item.ItemName
            panelViewer.SplitterBackColor = System.Drawing.SystemColors.InactiveCaptionText
            ' Only lags from 1 to 100 are applied; other values keep the viewer's own default.
            If item.Lag > 0 AndAlso item.Lag <= 100 Then
                panelViewer.Lag = item.Lag
            End If
            Select Case mvarQueryDashBoard.Direction
                Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
                    panelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
                Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                    panelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
            End Select
            ' Tag must be assigned before AddPanels, which exits at once when the viewer's Tag is
            ' not a QueryDashBoardGroup.
            MainPanelGroup.SmartPanelGroups.Add(panelViewer)
            panelViewer.Tag = item
            AddPanels(panelViewer)
            ' Panels are arranged only when a viewer holds more than one of them.
            If Not panelViewer.SmartPanels Is Nothing AndAlso panelViewer.SmartPanels.Count > 1 Then
                panelViewer.ArrangePanels()
            End If
        Next
    End Sub

    Protected Overrides Sub AddPanels(ByRef MyPanelViewer As Controls.SmartPanel.SmartPanelViewer)
        Try
            If MyPanelViewer Is Nothing Then
                Exit Sub
            End If
            If MyPanelViewer.Tag Is Nothing Then
                Exit Sub
            End If
            ' The comparison is by exact type, so an object of a type derived from
            ' QueryDashBoardGroup is not accepted here.
            If Not MyPanelViewer.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup) Then
                Exit Sub
            End If
            ' Existing panels are cleared first, so the viewer's panels are rebuilt from the group
            ' rather than added to.
            MyPanelViewer.SmartPanels.Clear()

            Dim dashBoardGroup As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup = MyPanelViewer.Tag
            ' The group's lag is replaced by the viewer's current percentage, rounded by
            ' Convert.ToInt32 to the nearest even number on .5 (32.5 gives 32, 33.5 gives 34). The
            ' handler then keeps the group updated on later changes.
            dashBoardGroup.Lag = Convert.ToInt32(MyPanelViewer.PanelPercent)
            AddHandler MyPanelViewer.LagChanged, AddressOf dashBoardGroup.OnLagChanged
            ' The lag handler is attached even when the group has no panels.
            If dashBoardGroup.QueryDashBoardPanels Is Nothing Then
                Exit Sub
            End If
            If dashBoardGroup.QueryDashBoardPanels.Count <= 0 Then
                Exit Sub
            End If
            For Each item As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel In dashBoardGroup.QueryDashBoardPanels
                Dim smartPanel As Controls.SmartPanel.SmartPanel = New Controls.SmartPanel.SmartPanel
                smartPanel.SmartPanelViewer = MyPanelViewer
                smartPanel.Name = item.ItemName
                smartPanel.Tag = item
                If item.Lag > 0 AndAlso item.Lag <= 100 Then
                    smartPanel.Lag = item.Lag
                End If
                ' Every panel accepts drops and sends drag events to the form's shared handlers.
                AddHandler smartPanel.DragDrop, AddressOf OnSmartDragDrop
                AddHandler smartPanel.DragOver, AddressOf OnSmartDragOver
                smartPanel.AllowDrop = True
                MyPanelViewer.SmartPanels.Add(smartPanel)
                ' The panel is added to its viewer before AddPanelSource, so it already knows its
                ' viewer and dashboard panel through SmartPanelViewer and Tag.
                AddPanelSource(smartPanel)
            Next

        Catch exp As Exception
            ' An error stops the remaining panels of this group only; AddPanelViewers goes on with
            ' the next group.
            MessageBox.Show(exp.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

#Region "Level 2 SmartPanel -- Drag and Drop Logic"
    ''' <summary>
    ''' Base versions return an empty string for both item kinds; derived forms supply the
    ''' parameterised MDX.
    ''' </summary>
    Protected Overridable Function GetQueryParameterisedMdx(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor) As String
        Return ""
    End Function
    Protected Overridable Function GetQueryParameterisedMdx(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) As String
        Return ""
    End Function
#End Region

#Region "Level 3 SmartPanel -- Adding a child Panel to SmartPanel"

    ''' <summary>
    ''' Each dropped item kind has its own overridable hook; the bodies are empty here, so drops of
    ''' that kind do nothing unless a derived form overrides it.
    ''' </summary>
    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)

    End Sub
    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)

    End Sub
    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport)

    End Sub
    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel, Optional ByVal MyUseParentName As Boolean = False)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMember)

    End Sub

    Protected Overridable Overloads Sub DropItemOnSmartPanel(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Server.Connection)

    End Sub

    ''' <summary>
    ''' Hooks for drops from the local repository, catalog and remote repository; the bodies are
    ''' empty here.
    ''' </summary>
    Protected Overridable Sub DropLocalRepositoryFileObject(ByVal MyDataObject As Object)

    End Sub

    Protected Overridable Sub DropCatalogFileObject(ByVal MyDataObject As Object)


    End Sub
    Protected Overridable Sub DropRemoteRepositoryFileObject(ByVal MyDataObject As Object)


    End Sub

#End Region

#Region "Clearing measure styles"

    ''' <summary>
    ''' Resets every measure's Style to an empty string. It does nothing when the source, its result
    ''' table or the measure list is Nothing.
    ''' </summary>
    Private Sub ClearMeasureStyles(ByVal myQueryDocumentDataSource As Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
        If (myQueryDocumentDataSource Is Nothing OrElse myQueryDocumentDataSource.QueryTableResult Is Nothing OrElse _
             myQueryDocumentDataSource.QueryTableResult.QueryMeasures Is Nothing) Then
            Exit Sub
        End If

        For Each queryMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In myQueryDocumentDataSource.QueryTableResult.QueryMeasures
            queryMeasure.Style = ""
        Next
    End Sub

#End Region

    Protected mvarIsExceptionDefined As Boolean = False

    ''' <summary>
    ''' Shows the localized cannot-connect text followed by a colon, a line break and the cube name
    ''' indented by ten spaces.
    ''' </summary>
    Private Sub ErrorCanNotConnectMessage(ByVal CubeName As String)
        Dim msg As String = My.Resources.CubePlayerLocalization.Z0035_CAN_NOT_CONNECT + ":" + vbCrLf
        msg += "          " + CubeName
        MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
End Namespace
