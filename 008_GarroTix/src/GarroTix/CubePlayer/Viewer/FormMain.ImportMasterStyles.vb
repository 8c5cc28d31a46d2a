' Applies a chosen graph color schema to the 2D graph of the active docked query form, and imports
' table styles, graph color schemas and 2D graph settings from master-catalog files. The three
' import functions share one path. Each checks the master catalog configuration and offers to
' configure it when it is blank. It then lets the user confirm a catalog folder and pick a file
' there, and derives the item name from the file name. It rejects a name that already exists,
' reads the file as XML and passes the inner XML of the expected element to a registration or
' parsing call. In every import function, each failure, cancellation or caught exception returns
' Nothing.
Option Strict Off
Imports System.Data.SqlClient
Imports GarroTix.Common.Tooltips
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms.Design
Imports GarroTix.Utility.Documents
Imports GarroTix.Orion.Applications
Imports GarroTix.Common.Licensing
Imports GarroTix.Controls.MSOlap80.BaseControl
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdCubeSource
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.OWC
Imports GarroTix.OWC.ChartBase
Imports GarroTix.OWC.ChartBase.Enums
Imports GarroTix.OWC.PivotTable
Imports GarroTix.Utility
Imports GarroTix.Utility.Ostalo
Imports GarroTix.Common.ErrorHandling
Imports GarroTix.ABCAnalysis.ABCAnalysis
Imports GarroTix.CubePlayer.Viewer.FormQueryDashboardSource
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.CubeNickNames
Imports GarroTix.Forms.MSOlap80

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits MainFormBase
        Implements ILocalization, IApplication, IParticle

#Region "Variables"

        ' Singleton reference of this class

#End Region

#Region "Subroutines & Functions"

        ''' <summary>
        ''' Finds the 2D graph of the active document and switches its color schema to MySchema by
        ''' name. The form's Tag must be set and its exact type must be one of five query form
        ''' types. If it is not, or the graph, its style or MySchema is Nothing, the method returns
        ''' without changing anything.
        ''' </summary>
        Friend Overloads Sub LoadColorSchema(ByVal MySchema As QueryGraphColorSchema)
            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If
            ' MyStyle is the style object whose SchemaName is changed, and myControl is the graph
            ' that receives the resolved color schema. Both must be found, or the method returns
            ' before any change.
            Dim MyStyle As IQueryGraphStyle = Nothing
            Dim myControl As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle = Nothing
            Try
                ' Select Case True runs only the first case whose test is True. The tests compare
                ' exact types, so a form derived from one of these classes matches no case and
                ' both variables stay Nothing.
                Select Case True
                    Case GetType(FormQueryDashboardSource) Is DockingManager.ActiveDocument.DockHandler.Form.GetType()
                        If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            myControl = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                            ' For the dashboard, designer and results forms, the graph is cast to
                            ' CubePlayerGraph2DSource to reach IQueryGraphStyle. The two static
                            ' report forms below expose the property without that cast.
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing Then
                                MyStyle = CType(CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle
                            End If
                        End If
                    Case GetType(FormQueryDesignerSource) Is DockingManager.ActiveDocument.DockHandler.Form.GetType()
                        If Not CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            myControl = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing Then
                                MyStyle = CType(CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle
                            End If
                        End If
                    Case GetType(FormQueryResultsSource) Is DockingManager.ActiveDocument.DockHandler.Form.GetType()
                        If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            myControl = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing Then
                                MyStyle = CType(CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).IQueryGraphStyle
                            End If
                        End If
                    Case GetType(FormQueryStaticReportSingleSource) Is DockingManager.ActiveDocument.DockHandler.Form.GetType()
                        If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            myControl = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                            ' A graph with no style still sets myControl here, but the guards
                            ' after the Select then end the method.
                            If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle Is Nothing Then
                                MyStyle = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                            End If
                        End If
                    Case GetType(FormQueryStaticReportMultiSource) Is DockingManager.ActiveDocument.DockHandler.Form.GetType()
                        If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            myControl = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                            If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle Is Nothing Then
                                MyStyle = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                            End If
                        End If
                End Select
            Catch ex As Exception
            End Try
            ' An exception while probing the forms is swallowed and leaves whatever was found so
            ' far. These guards then end the call quietly when any piece is missing.
            If MyStyle Is Nothing Then
                Exit Sub
            End If
            If myControl Is Nothing Then
                Exit Sub
            End If
            If MySchema Is Nothing Then
                Exit Sub
            End If
            Try
                ' Both names are upper-cased, so "Blue" and "BLUE" count as the same schema and
                ' nothing is reapplied. A Nothing SchemaName or ItemName throws here and is
                ' swallowed by the Catch, which leaves the schema unchanged.
                If MyStyle.SchemaName.ToUpper.Equals(MySchema.ItemName.ToUpper) Then Exit Sub
                MyStyle.SchemaName = MySchema.ItemName
                myControl.QueryGraphColorSchema = MyStyle.GetColorSchema("")

                ' OnMenuGraph2DReset is called directly with a Nothing sender once the schema is
                ' assigned. An exception from it is swallowed like any other in this block.
                OnMenuGraph2DReset(Nothing, EventArgs.Empty)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Pull any other catalog from the MC
        ''' </summary>
        Friend Function ImportMasterTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting
            ' Imports one .tablestyle-cfg file from the master catalog as a table style named
            ' after the file, and returns the registered QueryTableSetting or Nothing. The file
            ' must contain a QueryTableStyle element with at least one child node, and that
            ' element's inner XML is passed to SolutionClient.RegisterTableStyle.
            Dim fi As FileInfo
            Dim ItemName As String = ""
            Dim ItemDescription As String
            Dim NewItemName As String = ""
            Dim dlg As OpenFileDialog
            Dim sd As QueryTableSetting
            ' retVal is never assigned, so every early exit and every caught exception yield
            ' Nothing; only a successful registration returns a value.
            Dim retVal As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = Nothing
            sd = Nothing
            Dim MyDialogImportFromMasterCatalog As DialogImportFromMasterCatalog
            Dim myerror As VirtualErrorInfoBase
            Dim di As DirectoryInfo
            Dim myFolder As String
            Try
                ' A missing configuration or missing master catalog folder ends the import without
                ' any message.
                If CPConfiguration Is Nothing Then Return retVal
                If CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                ' An empty folder prompts the user to configure it. On Yes the configuration
                ' handler runs and the three checks are repeated, because the setting may still be
                ' missing or empty afterwards.
                If CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Return retVal
                    Else
                        OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If Me.CPConfiguration Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Return retVal
                    End If
                End If
                ' The table-style folder setting must also be present and non-empty before the
                ' catalog dialog is shown.
                If CPConfiguration.MasterCataLogTableStyle Is Nothing Then Return retVal
                If CPConfiguration.MasterCataLogTableStyle.Equals(String.Empty) Then Return retVal

                MyDialogImportFromMasterCatalog = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.QueryTableSetting)
                ' The configured table-style folder is the default. On OK the dialog's ItemFolder
                ' replaces it, Cancel ends the import, and any other result keeps the configured
                ' folder.
                myFolder = CPConfiguration.MasterCataLogTableStyle

                MyDialogImportFromMasterCatalog.ShowDialog()
                If MyDialogImportFromMasterCatalog.DialogResult = DialogResult.OK Then
                    Dim n As Integer = 0
                    myFolder = MyDialogImportFromMasterCatalog.ItemFolder
                ElseIf MyDialogImportFromMasterCatalog.DialogResult = DialogResult.Cancel Then
                    Return Nothing
                End If
                ' The chosen folder must exist; if it does not, ErrorMastercatalogNotAvailable
                ' reports it and Nothing is returned.
                di = New DirectoryInfo(myFolder)
                If Not di.Exists Then
                    ErrorMastercatalogNotAvailable()
                    Return Nothing
                End If

                dlg = New OpenFileDialog

                dlg.Filter = "CubePlayer Table Style (.tablestyle-cfg)|*.tablestyle-cfg"
                dlg.Multiselect = True
                dlg.InitialDirectory = myFolder

                ' Only FileName is carried forward, and with several files selected it holds the
                ' first one. A cancelled dialog leaves ItemName empty, so Nothing is returned.
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ItemName = dlg.FileName
                End If
                If ItemName = "" Then
                    Return retVal
                Else
                    fi = New FileInfo(ItemName)
                    If fi.Exists = False Then
                        Return Nothing
                    Else
                        ' The item name is the file name without its extension. For
                        ' C:\MC\Tables\Blue.tablestyle-cfg, Name is "Blue.tablestyle-cfg", and
                        ' removing the directory and slashes changes nothing. Removing Extension
                        ' ".tablestyle-cfg" then gives "Blue". Replace removes every occurrence of
                        ' the extension text, not only the trailing one.
                        NewItemName = Replace(fi.Name, fi.DirectoryName, "")
                        NewItemName = Replace(NewItemName, "\", "")
                        NewItemName = Replace(NewItemName, "/", "")
                        NewItemName = Replace(NewItemName, fi.Extension, "")
                    End If

                    'Check if an Item with the same name already exists
                    If SolutionClient.TableStyles.CheckingExistingItem(NewItemName) Then
                        'Message that an item with the same name exists
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' A name clash with an existing table style ends the import after the
                        ' warning and before the file is read, so RegisterTableStyle is not
                        ' called.
                        Return Nothing
                    End If

                    'Load the template file
                    myerror = Nothing
                    ' XMLHelper.ReadFile returns the file text. An empty result is treated as a
                    ' read failure and reported through Ostalo.Msg with the file path.
                    ItemDescription = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(ItemName, myerror)
                    If ItemDescription = "" Then
                        Ostalo.Msg(Me, Nothing, MsgType.ErrorReadingFile, ItemName)
                        Return Nothing
                    Else
                        Dim xDoc As CubePlayerXmlDocument = New CubePlayerXmlDocument
                        ' Malformed XML makes LoadXml throw, and the Catch at the end swallows it,
                        ' so Nothing is returned with no message.
                        xDoc.LoadXml(ItemDescription)
                        Dim xerror As XmlNode
                        ' GetElementsByTagName searches the whole document, so the first
                        ' QueryTableStyle element is used wherever it sits and any later ones are
                        ' ignored.
                        Dim xElements As XmlNodeList = xDoc.GetElementsByTagName("QueryTableStyle")
                        If xElements.Count <= 0 Then Return Nothing
                        xerror = xElements(0)
                        If xerror.Name <> "QueryTableStyle" Then Return Nothing
                        ' An element without child nodes is rejected. Otherwise only its InnerXml,
                        ' the content without the wrapper tag, is registered under the name
                        ' derived from the file.
                        If xerror.ChildNodes.Count <= 0 Then Return Nothing
                        ' Registration goes through MainForm.SolutionClient, and a Nothing result
                        ' from it is passed on as Nothing.
                        sd = MainForm.SolutionClient.RegisterTableStyle(NewItemName, xerror.InnerXml)
                        If sd Is Nothing Then Return Nothing
                        Return sd
                    End If

                End If
            Catch ex As Exception
            End Try
            ' Every path inside the Try returns on its own, so this line runs only after a
            ' swallowed exception, and it returns Nothing.
            Return retVal
        End Function

        ''' <summary>
        ''' Pull any other catalog from the MC
        ''' </summary>
        Friend Function ImportMasterGraphStyle() As QueryGraphColorSchema
            ' Imports one .graphstyle-cfg file from the master catalog as a graph color schema. It
            ' uses the same configuration, folder, file and naming steps as the table style
            ' import. It differs in two ways: the duplicate check scans
            ' SolutionClient.QueryGraphColorSchemas, and the result is built by
            ' CPConfiguration.GetSchemabyInnerXml from a GraphSchema element.
            Dim fi As FileInfo
            Dim ItemName As String = ""
            Dim ItemDescription As String
            Dim NewItemName As String = ""
            Dim dlg As OpenFileDialog
            Dim sd As QueryGraphColorSchema
            Dim retVal As QueryGraphColorSchema = Nothing
            sd = Nothing
            Dim MyDialogImportFromMasterCatalog As DialogImportFromMasterCatalog
            Dim myerror As VirtualErrorInfoBase
            Dim di As DirectoryInfo
            Dim myFolder As String
            ' foundItem starts False and is set only by the scan below, so a Nothing or empty
            ' schema collection never blocks the import.
            Dim foundItem As Boolean
            Try
                If Me.CPConfiguration Is Nothing Then Return retVal
                If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                ' An empty master catalog folder triggers the same prompt and the same re-checks
                ' as in the table style import.
                If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Return retVal
                    Else
                        OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If Me.CPConfiguration Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Return retVal
                    End If
                End If
                ' MasterCataLogGraph must be set and non-empty before the catalog dialog is shown.
                If CPConfiguration.MasterCataLogGraph Is Nothing Then Return retVal
                If CPConfiguration.MasterCataLogGraph.Equals(String.Empty) Then Return retVal


                MyDialogImportFromMasterCatalog = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.QueryGraphColorSchema)
                ' This is the default folder. On OK the dialog's ItemFolder replaces it, Cancel
                ' ends the import, and any other result keeps it.
                myFolder = Me.CPConfiguration.MasterCataLogGraph

                MyDialogImportFromMasterCatalog.ShowDialog()
                If MyDialogImportFromMasterCatalog.DialogResult = DialogResult.OK Then
                    Dim n As Integer = 0
                    myFolder = MyDialogImportFromMasterCatalog.ItemFolder
                ElseIf MyDialogImportFromMasterCatalog.DialogResult = DialogResult.Cancel Then
                    Return Nothing
                End If
                di = New DirectoryInfo(myFolder)
                ' A chosen folder that does not exist is reported, and the import ends with
                ' Nothing.
                If Not di.Exists Then
                    ErrorMastercatalogNotAvailable()
                    Return Nothing
                End If

                dlg = New OpenFileDialog

                dlg.Filter = "CubePlayer Table Style (.graphstyle-cfg)|*.graphstyle-cfg"
                dlg.Multiselect = True
                dlg.InitialDirectory = myFolder

                ' Only the first selected file is imported; a cancelled dialog returns Nothing.
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ItemName = dlg.FileName
                End If
                If ItemName = "" Then
                    Return retVal
                Else
                    fi = New FileInfo(ItemName)
                    If fi.Exists = False Then
                        Return Nothing
                    Else
                        ' For Blue.graphstyle-cfg the derived name is "Blue", the file name
                        ' without its extension.
                        NewItemName = Replace(fi.Name, fi.DirectoryName, "")
                        NewItemName = Replace(NewItemName, "\", "")
                        NewItemName = Replace(NewItemName, "/", "")
                        NewItemName = Replace(NewItemName, fi.Extension, "")
                    End If

                    'Check if an Item with the same name already exists
                    Dim foundGroup As Integer = -1
                    If Not SolutionClient.QueryGraphColorSchemas Is Nothing Then
                        If SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                            For Each myGraphschema As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema In SolutionClient.QueryGraphColorSchemas
                                ' Names are compared upper-cased, so importing blue.graphstyle-cfg
                                ' clashes with an existing schema named "Blue". The loop stops at
                                ' the first match.
                                If myGraphschema.ItemName.ToUpper.Equals(NewItemName.ToUpper) Then
                                    foundItem = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' A clash ends the import after the warning and before the file is read.
                    If foundItem Then
                        'Message that an item with the same name exists
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return Nothing
                    End If

                    'Load the template file
                    myerror = Nothing
                    ItemDescription = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(ItemName, myerror)
                    ' An empty read result is reported as a file read error for that path.
                    If ItemDescription = "" Then
                        Ostalo.Msg(Me, Nothing, MsgType.ErrorReadingFile, ItemName)
                        Return Nothing
                    Else
                        Dim xDoc As CubePlayerXmlDocument = New CubePlayerXmlDocument
                        ' Malformed XML throws here, and the exception is swallowed at the end, so
                        ' Nothing is returned.
                        xDoc.LoadXml(ItemDescription)
                        Dim xerror As XmlNode
                        ' The first GraphSchema element anywhere in the document is used, and it
                        ' must have child nodes.
                        Dim xElements As XmlNodeList = xDoc.GetElementsByTagName("GraphSchema")
                        If xElements.Count <= 0 Then Return Nothing
                        xerror = xElements(0)
                        If xerror.Name <> "GraphSchema" Then Return Nothing
                        If xerror.ChildNodes.Count <= 0 Then Return Nothing
                        ' The inner XML becomes a schema through
                        ' CPConfiguration.GetSchemabyInnerXml rather than through a SolutionClient
                        ' registration call as in the other two imports. A Nothing result is
                        ' returned as Nothing.
                        sd = CPConfiguration.GetSchemabyInnerXml(xerror.InnerXml)
                        If sd Is Nothing Then Return Nothing
                        Return sd
                    End If

                End If
            Catch ex As Exception
            End Try
            ' This is reached only after a swallowed exception, and it returns Nothing.
            Return retVal
        End Function

        ''' <summary>
        ''' Pull any other catalog from the MC
        ''' </summary>
        Friend Function ImportMasterGraphSetting() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting
            ' Imports one .graphsetting-cfg file as a 2D graph setting named after the file,
            ' following the same steps as the table style import. It checks for duplicates with
            ' SolutionClient.CPGraph2DSettings and registers the inner XML of the CPGraph2DSetting
            ' element with RegisterGraphSettings.
            Dim fi As FileInfo
            Dim ItemName As String = ""
            Dim ItemDescription As String
            Dim NewItemName As String = ""
            Dim dlg As OpenFileDialog
            Dim sd As CPGraph2DSetting = Nothing
            Dim retVal As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting = Nothing
            Dim MyDialogImportFromMasterCatalog As DialogImportFromMasterCatalog
            Dim myerror As VirtualErrorInfoBase
            Dim di As DirectoryInfo
            Dim myFolder As String
            Dim myFolders() As String
            Dim z As String
            Try
                ' This runs the same configuration checks and the same prompt to set up an empty
                ' master catalog folder as the other imports.
                If CPConfiguration Is Nothing Then Return retVal
                If CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                If CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Return retVal
                    Else
                        OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If Me.CPConfiguration Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Return retVal
                        If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Return retVal
                    End If
                End If
                If CPConfiguration.MasterCataLogGraphSetting Is Nothing Then Return retVal
                ' An empty graph-setting folder ends the import with Nothing, and no message box
                ' is shown.
                If CPConfiguration.MasterCataLogGraphSetting.Equals(String.Empty) Then
                    z = ""
                    z &= "Could not find the Graph Settings folder."
                    Return retVal
                End If

                MyDialogImportFromMasterCatalog = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.GraphSetting)
                ' This is the default folder. On OK the dialog's ItemFolder replaces it, Cancel
                ' ends the import, and any other result keeps it.
                myFolder = CPConfiguration.MasterCataLogGraphSetting

                MyDialogImportFromMasterCatalog.ShowDialog()
                If MyDialogImportFromMasterCatalog.DialogResult = DialogResult.OK Then
                    Dim n As Integer = 0
                    myFolder = MyDialogImportFromMasterCatalog.ItemFolder
                ElseIf MyDialogImportFromMasterCatalog.DialogResult = DialogResult.Cancel Then
                    Return Nothing
                End If
                di = New DirectoryInfo(myFolder)
                ' A chosen folder that does not exist is reported, and the import ends with
                ' Nothing.
                If Not di.Exists Then
                    ErrorMastercatalogNotAvailable()
                    Return Nothing
                End If

                dlg = New OpenFileDialog

                dlg.Filter = "CubePlayer Graph Setting (.graphsetting-cfg)|*.graphsetting-cfg"
                dlg.Multiselect = True
                dlg.InitialDirectory = myFolder

                ' Only ItemName, the first selected file, is carried through the rest of the
                ' import.
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ItemName = dlg.FileName
                    myFolders = dlg.FileNames
                End If
                If ItemName = "" Then
                    Return retVal
                Else
                    fi = New FileInfo(ItemName)
                    If fi.Exists = False Then
                        Return Nothing
                    Else
                        ' For Line.graphsetting-cfg the derived item name is "Line".
                        NewItemName = Replace(fi.Name, fi.DirectoryName, "")
                        NewItemName = Replace(NewItemName, "\", "")
                        NewItemName = Replace(NewItemName, "/", "")
                        NewItemName = Replace(NewItemName, fi.Extension, "")
                    End If

                    'Check if an Item with the same name already exists
                    If SolutionClient.CPGraph2DSettings.CheckingExistingItem(NewItemName) Then
                        'Message that an item with the same name exists
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' A name that already exists among the graph settings ends the import
                        ' after the warning, before the file is read.
                        Return Nothing
                    End If

                    'Load the template file
                    myerror = Nothing
                    ItemDescription = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(ItemName, myerror)
                    ' An empty read result is reported as a file read error for that path.
                    If ItemDescription = "" Then
                        Ostalo.Msg(Me, Nothing, MsgType.ErrorReadingFile, ItemName)
                        Return Nothing
                    Else
                        Dim xDoc As CubePlayerXmlDocument = New CubePlayerXmlDocument
                        ' Malformed XML throws here, and the exception is swallowed at the end, so
                        ' Nothing is returned.
                        xDoc.LoadXml(ItemDescription)
                        Dim xerror As XmlNode
                        ' The tag name comes from the CPGraph2DSetting class name, so files must
                        ' contain a CPGraph2DSetting element. Renaming that class changes the tag
                        ' this import accepts.
                        Dim xElements As XmlNodeList = xDoc.GetElementsByTagName(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting).Name)
                        If xElements.Count <= 0 Then Return Nothing
                        xerror = xElements(0)
                        If xerror.Name <> GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting).Name Then Return Nothing
                        ' The element must have child nodes, because only its inner content is
                        ' passed on for registration.
                        If xerror.ChildNodes.Count <= 0 Then Return Nothing
                        ' Registration goes through MainForm.SolutionClient.RegisterGraphSettings
                        ' under the derived name, and a Nothing result is returned as Nothing.
                        sd = MainForm.SolutionClient.RegisterGraphSettings(NewItemName, xerror.InnerXml)
                        If sd Is Nothing Then Return Nothing
                        Return sd
                    End If

                End If
            Catch ex As Exception
            End Try
            ' This is reached only after a swallowed exception, and it returns Nothing.
            Return retVal
        End Function

#End Region

    End Class


End Namespace
