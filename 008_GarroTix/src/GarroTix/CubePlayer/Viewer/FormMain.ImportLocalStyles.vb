' Moves style and setting items between the CubePlayer main form and catalog folders on disk, in
' both directions. The export methods hand a named set, graph color schema, table setting or 2D
' graph setting to a DialogExportToMasterCatalog, along with a catalog item type, the item's name
' and the matching master-catalog folder from MainForm.CPConfiguration. The import functions share
' one path: check CPConfiguration and its catalog folder, offering to configure it when empty; let
' the user pick one file of a fixed extension from that type's local folder; derive an item name
' from the file name; reject names already present; then read and parse the XML and turn the inner
' XML of the expected element into an object. Every failed import returns Nothing, and exceptions
' in either direction end in an error message box rather than propagating.
Imports System.Windows.Forms
Imports System.Xml
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.Constants
Imports ILocalization = GarroTix.Connectors.MSOlap80.Constants.ILocalization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Queries
Imports GarroTix.Connectors.MSOlap80.SecurityService
Imports GarroTix.Orion.Core
Imports System.IO
Imports GarroTix.Orion
Imports Microsoft.Win32
Imports GarroTix.MiniGraph

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle


#Region "Variables & Properties"
#End Region

#Region "Export To Masret Catalog"
    ''' <summary>
    ''' The dialog receives the item, its catalog type, its name and the master-catalog folder; the
    ''' actual writing and registering happen inside the dialog. Every exception is shown to the
    ''' user in a message, but the caller never learns of a failure.
    ''' </summary>
    Friend Sub ExportNamedSetToMasterCatalog(ByRef MyItem As NamedSet)
        Try
            Dim objForm As DialogExportToMasterCatalog = Nothing
            Dim ItemName As String = MyItem.Name
            objForm = New DialogExportToMasterCatalog(MyItem)
            ' Each export method pairs one CatalogItemTypeEnum value with one master-catalog
            ' folder from CPConfiguration. The type, name and folder set here must stay consistent
            ' with each other.
            objForm.ExportType = CatalogItemTypeEnum.ClientNamedSet
            objForm.ItemName = ItemName
            objForm.ItemLocation = MainForm.CPConfiguration.MasterCataLogNamedSets
            ' ShowDialog(Me) is modal and makes this form the owner, so the lines below run only
            ' after the dialog has closed.
            objForm.ShowDialog(Me)
            If objForm.DialogOk Then
                'Item Registered To The Master Catalog
            End If
            ' Detaching the dialog from this form's owned forms before Dispose keeps the owner
            ' from holding a reference to a disposed form.
            RemoveOwnedForm(objForm)
            objForm.Dispose()
            objForm = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the named-set export, using the schema's ItemName, the GraphColorSchema
    ''' type and the MasterCataLogGraph folder. MyItem is passed ByRef but never reassigned, so the
    ''' caller's reference is left unchanged.
    ''' </summary>
    Friend Sub ExportGraphStyleToMasterCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema)
        Try
            Dim objForm As DialogExportToMasterCatalog = Nothing
            Dim ItemName As String = MyItem.ItemName
            objForm = New DialogExportToMasterCatalog(MyItem)
            objForm.ExportType = CatalogItemTypeEnum.GraphColorSchema
            objForm.ItemName = ItemName
            objForm.ItemLocation = MainForm.CPConfiguration.MasterCataLogGraph
            objForm.ShowDialog(Me)
            If objForm.DialogOk Then
                'Item Registered To The Master Catalog
            End If
            RemoveOwnedForm(objForm)
            objForm.Dispose()
            objForm = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the other exports, with the QueryTableSetting type and the
    ''' MasterCataLogTableStyle folder.
    ''' </summary>
    Friend Sub ExportTableStyleToMasterCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting)
        Try
            Dim objForm As DialogExportToMasterCatalog = Nothing
            Dim ItemName As String = MyItem.ItemName
            objForm = New DialogExportToMasterCatalog(MyItem)
            objForm.ExportType = CatalogItemTypeEnum.QueryTableSetting
            objForm.ItemName = ItemName
            objForm.ItemLocation = MainForm.CPConfiguration.MasterCataLogTableStyle
            objForm.ShowDialog(Me)
            If objForm.DialogOk Then
                'Item Registered To The Master Catalog
            End If
            RemoveOwnedForm(objForm)
            objForm.Dispose()
            objForm = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the other exports, with the GraphSetting type and the
    ''' MasterCataLogGraphSetting folder.
    ''' </summary>
    Friend Sub ExportGraphSettingToMasterCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting)
        Try
            Dim objForm As DialogExportToMasterCatalog = Nothing
            Dim ItemName As String = MyItem.ItemName
            objForm = New DialogExportToMasterCatalog(MyItem)
            objForm.ExportType = CatalogItemTypeEnum.GraphSetting
            objForm.ItemName = ItemName
            objForm.ItemLocation = MainForm.CPConfiguration.MasterCataLogGraphSetting
            objForm.ShowDialog(Me)
            If objForm.DialogOk Then
                'Item Registered To The Master Catalog
            End If
            RemoveOwnedForm(objForm)
            objForm.Dispose()
            objForm = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Import From Local Catalog"

    ''' <summary>
    ''' Imports one table style file from the local table-style catalog folder and registers it with
    ''' MainForm.SolutionClient under a name taken from the file name. It returns the registered
    ''' object, or Nothing when the user cancels, the configuration is incomplete, the name is
    ''' taken, the file is unreadable or empty, or its XML lacks a non-empty QueryTableStyle
    ''' element.
    ''' </summary>
    Friend Function ImportLocalTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting
        Dim objTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = Nothing
        Try
            ' A missing configuration or catalog folder ends the import silently. Only an empty
            ' folder string leads to the question below.
            If CPConfiguration Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                ' objResult is True when the user answers No, and in that case the import stops.
                Dim objResult As Boolean = Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
                If objResult Then Return objTemp '"My documents... folder not configured. Configure it?"
                ' The configuration handler returns nothing, so its outcome is read back from
                ' CPConfiguration. All three checks are repeated because the folder may still be
                ' unset after the handler runs.
                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                If CPConfiguration Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder.Equals(String.Empty) Then Return objTemp
            End If
            ' Each item type has its own subfolder setting. The import needs that folder to exist
            ' on disk, not just the root catalog folder.
            If CPConfiguration.CataLogTableStyle Is Nothing Then Return objTemp
            If CPConfiguration.CataLogTableStyle.Equals(String.Empty) Then Return objTemp
            Dim objFolder As New DirectoryInfo(CPConfiguration.CataLogTableStyle)
            If Not objFolder.Exists Then Return objTemp
            '----------------------------------------------------------------------------
            '  My Documents Configured
            '----------------------------------------------------------------------------

            Dim strFullFileName As String = ""
            Dim strFileName As String = ""

            Dim ofd As New System.Windows.Forms.OpenFileDialog
            ' Only files ending in .tablestyle-cfg are offered, and only one can be chosen.
            ofd.Filter = "CubePlayer Table Style (.tablestyle-cfg)|*.tablestyle-cfg"
            ofd.Multiselect = False
            ofd.InitialDirectory = CPConfiguration.CataLogTableStyle
            If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                strFullFileName = ofd.FileName
            End If
            ' Cancelling leaves the path empty, so the import ends without any message.
            If strFullFileName = "" Then Return objTemp

            Dim objFi As New FileInfo(strFullFileName)
            ' This covers a file removed or renamed between the dialog closing and this check.
            If Not objFi.Exists Then Return Nothing

            ' Example: for C:\Cat\Sales.tablestyle-cfg, Name is "Sales.tablestyle-cfg". It holds
            ' no directory or slashes, so the extension removal leaves "Sales", which becomes the
            ' item name. Replace strips every occurrence of each text, not only a leading or
            ' trailing one.
            strFileName = Replace(objFi.Name, objFi.DirectoryName, "", 1, -1)
            strFileName = Replace(strFileName, "\", "", 1, -1)
            strFileName = Replace(strFileName, "/", "", 1, -1)
            strFileName = Replace(strFileName, objFi.Extension, "", 1, -1)

            ' The name clash check for table styles is done by SolutionClient.TableStyles. The two
            ' other imports scan their lists here instead.
            If SolutionClient.TableStyles.CheckingExistingItem(strFileName) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If

            Dim objError As VirtualErrorInfoBase = Nothing
            ' An empty string is taken as a read failure, whether the file could not be read or
            ' simply has no content.
            Dim ItemXml As String = XMLHelper.ReadFile(strFullFileName, objError)
            If ItemXml = "" Then
                Ostalo.Msg(Me, Nothing, Ostalo.MsgType.ErrorReadingFile, strFullFileName)
                Return Nothing
            End If
            Dim d As New Orion.Core.CubePlayerXmlDocument
            ' Malformed XML makes LoadXml throw. The exception is shown by the catch below,
            ' and the caller receives Nothing.
            d.LoadXml(ItemXml)
            ' GetElementsByTagName searches the whole document in document order. A
            ' QueryTableStyle element is therefore accepted at any depth, and only the first match
            ' is used.
            Dim objNodeList As XmlNodeList = d.GetElementsByTagName("QueryTableStyle")
            If objNodeList.Count <= 0 Then Return Nothing
            Dim iSettings As XmlNode = objNodeList.Item(0)
            If Not iSettings.Name = "QueryTableStyle" Then Return Nothing
            ' An element with no child nodes is rejected, so registration is never called with
            ' empty inner XML.
            If iSettings.ChildNodes.Count <= 0 Then Return Nothing

            ' Only the element's inner XML is passed, without its own QueryTableStyle tag. A
            ' Nothing result from registration is passed back to the caller as failure.
            objTemp = MainForm.SolutionClient.RegisterTableStyle(strFileName, iSettings.InnerXml)
            If objTemp Is Nothing Then Return Nothing
            Return objTemp
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached only after the catch. objTemp is assigned only by the final call, so it is still
        ' Nothing here.
        Return objTemp
    End Function


    ''' <summary>
    ''' Imports one graph color schema file from the local graph catalog folder. It follows the same
    ''' checks as the table style import, but it builds the object through CPConfiguration and scans
    ''' the existing schemas itself.
    ''' </summary>
    Friend Function ImportLocalGraphStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        Dim objTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema = Nothing
        Try
            If CPConfiguration Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                Dim objResult As Boolean = Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
                If objResult Then Return objTemp '"My documents... folder not configured. Configure it?"
                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                If CPConfiguration Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder.Equals(String.Empty) Then Return objTemp
            End If
            ' The graph folder is CataLogGraph, which is separate from the table style and graph
            ' setting folders.
            If CPConfiguration.CataLogGraph Is Nothing Then Return objTemp
            If CPConfiguration.CataLogGraph.Equals(String.Empty) Then Return objTemp
            Dim objFolder As New DirectoryInfo(CPConfiguration.CataLogGraph)
            If Not objFolder.Exists Then Return objTemp
            '----------------------------------------------------------------------------
            '  My Documents Configured
            '----------------------------------------------------------------------------

            Dim strFullFileName As String = ""
            Dim strFileName As String = ""

            Dim ofd As New System.Windows.Forms.OpenFileDialog
            ' Only files ending in .graphstyle-cfg are offered.
            ofd.Filter = "CubePlayer Table Style (.graphstyle-cfg)|*.graphstyle-cfg"
            ofd.Multiselect = False
            ofd.InitialDirectory = CPConfiguration.CataLogGraph
            If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                strFullFileName = ofd.FileName
            End If
            If strFullFileName = "" Then Return objTemp

            Dim objFi As New FileInfo(strFullFileName)
            If Not objFi.Exists Then Return Nothing

            ' For Blue.graphstyle-cfg this yields the item name "Blue", traced the same way as in
            ' the table style import.
            strFileName = Replace(objFi.Name, objFi.DirectoryName, "", 1, -1)
            strFileName = Replace(strFileName, "\", "", 1, -1)
            strFileName = Replace(strFileName, "/", "", 1, -1)
            strFileName = Replace(strFileName, objFi.Extension, "", 1, -1)

            Dim objExisting As Boolean = False
            Dim objIndex As Integer = -1
            ' The comparison ignores case through ToUpper, so a file named blue is refused when a
            ' schema named "BLUE" already exists. A Nothing or empty list means no clash.
            If Not SolutionClient.QueryGraphColorSchemas Is Nothing Then
                If SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                    Dim objItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
                    For Each objItem In SolutionClient.QueryGraphColorSchemas
                        If objItem.ItemName.ToUpper.Equals(strFileName.ToUpper) Then
                            objExisting = True
                            Exit For
                        End If
                    Next
                End If
            End If
            If objExisting Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If

            Dim objError As VirtualErrorInfoBase = Nothing
            Dim ItemXml As String = XMLHelper.ReadFile(strFullFileName, objError)
            If ItemXml = "" Then
                Ostalo.Msg(Me, Nothing, Ostalo.MsgType.ErrorReadingFile, strFullFileName)
                Return Nothing
            End If
            Dim d As New Orion.Core.CubePlayerXmlDocument
            d.LoadXml(ItemXml)
            ' The schema content must sit inside a GraphSchema element, and the first one found
            ' anywhere in the document is used.
            Dim objNodeList As XmlNodeList = d.GetElementsByTagName("GraphSchema")
            If objNodeList.Count <= 0 Then Return Nothing
            Dim iSettings As XmlNode = objNodeList.Item(0)
            If Not iSettings.Name = "GraphSchema" Then Return Nothing
            If iSettings.ChildNodes.Count <= 0 Then Return Nothing

            ' The object is produced by CPConfiguration.GetSchemabyInnerXml from the inner XML.
            ' The other two imports call MainForm.SolutionClient instead, and strFileName is not
            ' passed to this call.
            objTemp = CPConfiguration.GetSchemabyInnerXml(iSettings.InnerXml)
            If objTemp Is Nothing Then Return Nothing
            Return objTemp
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return objTemp
    End Function

    ''' <summary>
    ''' Imports one 2D graph setting file from the local graph-setting folder and registers it with
    ''' MainForm.SolutionClient. It uses the same guards, name derivation and case-insensitive clash
    ''' check as the other imports.
    ''' </summary>
    Friend Function ImportLocalGraphSetting() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting
        Dim objTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting = Nothing
        Try
            If CPConfiguration Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
            If CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                Dim objResult As Boolean = Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
                If objResult Then Return objTemp '"My documents... folder not configured. Configure it?"
                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                If CPConfiguration Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder Is Nothing Then Return objTemp
                If CPConfiguration.CatalogFolder.Equals(String.Empty) Then Return objTemp
            End If
            If CPConfiguration.CataLogGraphSetting Is Nothing Then Return objTemp
            If CPConfiguration.CataLogGraphSetting.Equals(String.Empty) Then Return objTemp
            Dim objFolder As New DirectoryInfo(CPConfiguration.CataLogGraphSetting)
            If Not objFolder.Exists Then Return objTemp
            '----------------------------------------------------------------------------
            '  My Documents Configured
            '----------------------------------------------------------------------------

            Dim strFullFileName As String = ""
            Dim strFileName As String = ""

            Dim ofd As New System.Windows.Forms.OpenFileDialog
            ' Only files ending in .graphsetting-cfg are offered.
            ofd.Filter = "CubePlayer Graph Setting (.graphsetting-cfg)|*.graphsetting-cfg"
            ofd.Multiselect = False
            ofd.InitialDirectory = CPConfiguration.CataLogGraphSetting
            If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                strFullFileName = ofd.FileName
            End If
            If strFullFileName = "" Then Return objTemp

            Dim objFi As New FileInfo(strFullFileName)
            If Not objFi.Exists Then Return Nothing

            strFileName = Replace(objFi.Name, objFi.DirectoryName, "", 1, -1)
            strFileName = Replace(strFileName, "\", "", 1, -1)
            strFileName = Replace(strFileName, "/", "", 1, -1)
            strFileName = Replace(strFileName, objFi.Extension, "", 1, -1)

            Dim objExisting As Boolean = False
            Dim objIndex As Integer = -1
            ' AndAlso short-circuits, so Count is read only when the list exists. Nothing or an
            ' empty list means no clash.
            If (Not SolutionClient.CPGraph2DSettings Is Nothing) AndAlso (SolutionClient.CPGraph2DSettings.Count > 0) Then
                Dim objItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting
                For Each objItem In SolutionClient.CPGraph2DSettings
                    If objItem.ItemName.ToUpper.Equals(strFileName.ToUpper) Then
                        objExisting = True
                        Exit For
                    End If
                Next
            End If
            If objExisting Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If

            Dim objError As VirtualErrorInfoBase = Nothing
            Dim ItemXml As String = XMLHelper.ReadFile(strFullFileName, objError)
            If ItemXml = "" Then
                Ostalo.Msg(Me, Nothing, Ostalo.MsgType.ErrorReadingFile, strFullFileName)
                Return Nothing
            End If
            Dim d As New Orion.Core.CubePlayerXmlDocument
            d.LoadXml(ItemXml)
            ' The expected tag is the class name without its namespace, "CPGraph2DSetting".
            ' Renaming the class would change which files this method accepts.
            Dim objNodeList As XmlNodeList = d.GetElementsByTagName(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting).Name)
            If objNodeList.Count <= 0 Then Return Nothing
            Dim iSettings As XmlNode = objNodeList.Item(0)
            If Not iSettings.Name = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting).Name Then Return Nothing
            If iSettings.ChildNodes.Count <= 0 Then Return Nothing

            ' The setting is registered under the name derived from the file, with the inner XML
            ' of the first CPGraph2DSetting element. A Nothing result is returned as failure.
            objTemp = MainForm.SolutionClient.RegisterGraphSettings(strFileName, iSettings.InnerXml)
            If objTemp Is Nothing Then Return Nothing
            Return objTemp
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached only after the catch, when objTemp is still Nothing because the final assignment
        ' never completed.
        Return objTemp
    End Function
#End Region


End Class
End Namespace
