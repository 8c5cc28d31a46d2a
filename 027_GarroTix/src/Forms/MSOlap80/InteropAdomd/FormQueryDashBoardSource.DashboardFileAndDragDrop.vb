' Turns the dashboard panels shown on this form into files that are registered in a Solution, and
' handles drag-and-drop onto its smart panels. Each file-creating function writes a document to
' disk, rebuilds the object from that file, checks IsValidDocument, registers it with the
' Solution, and returns Nothing if any step fails or throws. The two document-generator overrides
' choose an item name and a path under the solution's Editors folder, then call those functions.
' OnSmartDragOver works out the single drag format and stores it in mvarFormatString, and
' OnSmartDragDrop later reads the dropped data by that same format, so the drop depends on the
' drag-over running first.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.Generic

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDashBoardSource
        Inherits FormQueryMultiResultsSource

        ''' <summary>
        ''' Needs a current panel source that has both a dashboard panel and a results table source.
        ''' It saves the QueryDocument of QueryDashBoard to myFilename, then builds a new
        ''' QueryDashBoard from that file for the solution's client, so the registered object holds
        ''' exactly what reached the disk. It returns Nothing when a guard fails, the document is
        ''' invalid, registration is refused, or an exception is swallowed.
        ''' </summary>
        Protected Function CreateDashboardFile(ByRef MySolution As Solution, ByVal myFilename As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard


            If mvarCurrentPanelSource Is Nothing Then Return Nothing
            If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return Nothing
            If mvarCurrentPanelSource.CubePlayerResultsTableSource Is Nothing Then Return Nothing



            Try

                ' The file is written before the QueryDashBoard is built, because its constructor
                ' loads the document from myFilename.
                QueryDashBoard.QueryDocument.Save(myFilename)

                Dim MyDashBoard As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard(MySolution.Client, myFilename)

                If MyDashBoard.IsValidDocument Then

                    Dim rc As Boolean

                    ' Only a successful registration makes this dashboard the result.
                    rc = MySolution.RegisterQueryDashboard(MyDashBoard)

                    If rc Then
                        Return MyDashBoard
                    Else
                        Return Nothing
                    End If

                Else
                    Return Nothing
                End If

            Catch ex As Exception

            End Try

            Return Nothing


        End Function


        ''' <summary>
        ''' Builds a QueryEditor file from one dashboard data source, registers the editor in the
        ''' solution, and then copies the panel into it. Any Nothing among the data source, its
        ''' panel, its results table source or its query result makes it return Nothing before
        ''' anything is written.
        ''' </summary>
        Protected Overridable Function CreateQueryFileForThisDataSource(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase, ByVal MyDataSource As CubePlayerDashboardDataSource) As QueryEditor
            If MyDataSource Is Nothing Then Return Nothing
            If MyDataSource.QueryDashBoardPanel Is Nothing Then Return Nothing
            If MyDataSource.CubePlayerResultsTableSource Is Nothing Then Return Nothing
            ' SelectedCube and its Server and Database are used below without checks, so a null
            ' there ends in the Catch and the function returns Nothing.
            If MyDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Return Nothing

            Try

                Dim oXmlNode As XmlElement

                'Attach the Xml declaration to the XmlDocument

                Dim oXmlDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument

                Dim oXmlDec As XmlDeclaration = oXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                Dim oRoot As XmlElement = oXmlDoc.CreateElement("QueryEditor")

                ' The description is always written as an empty attribute.
                oRoot.SetAttribute("name", MyItemName)
                oRoot.SetAttribute("description", "")
                oXmlDoc.AppendChild(oRoot)
                ' AppendChild runs first so that the root exists, and InsertBefore then places the
                ' declaration ahead of it, where XML requires it to be.
                oXmlDoc.InsertBefore(oXmlDec, oRoot)

                ' Server, datasourceinfo, Database and Cube each carry only a name attribute and
                ' are appended in this order under the root.
                oXmlNode = oXmlDoc.CreateElement("Server")
                oXmlNode.SetAttribute("name", MyDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.DisplayName)
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("datasourceinfo")
                oXmlNode.SetAttribute("name", MySolution.DataSourceInfo)
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("Database")
                oXmlNode.SetAttribute("name", MyDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name)
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("Cube")
                oXmlNode.SetAttribute("name", MyDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name)
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("QueryCommand")
                oRoot.AppendChild(oXmlNode)
                ' The MDX is put in a CDATA section, so characters such as '&' and '<' in the
                ' query text are not escaped as entities.
                Dim oSection As XmlCDataSection = oXmlDoc.CreateCDataSection(MyDataSource.CubePlayerResultsTableSource.QueryTableResult.SourceMdx)
                oXmlNode.AppendChild(oSection)

                ' The internal queries, parameters, layouts and properties sections are written
                ' empty.
                oXmlNode = oXmlDoc.CreateElement("QueryInternalQueries")
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("QueryParameters")
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("QueryLayouts")
                oRoot.AppendChild(oXmlNode)

                oXmlNode = oXmlDoc.CreateElement("QueryProperties")
                oRoot.AppendChild(oXmlNode)

                ' Passing False as the append flag overwrites any file already at MyFilename.
                Using STXT As System.IO.StreamWriter = New System.IO.StreamWriter(MyFilename, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                    oXmlDoc.Save(STXT)
                    ' The writer must be closed (End Using) before QueryEditor is built from the
                    ' file, or the content may not be on disk yet.
                End Using

                ' The editor is read back from the file that was just written, not built from
                ' oXmlDoc in memory.
                Dim MyQueryEditor As New QueryEditor(MySolution, MyFilename)

                If MyQueryEditor.IsValidDocument Then

                    Dim rc As Boolean

                    ' Errors from registration come back through MyErrorInfo, which the caller
                    ' passes ByRef.
                    rc = MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo)

                    If rc Then

                        ' Panel contents are pasted only after registration succeeds, so an editor
                        ' that was refused never receives them.
                        MyQueryEditor.Paste(MyDataSource.QueryDashBoardPanel, True)

                        ' Show2DGraph is True only when the source's selected display is the 2D
                        ' graph tab page; any other tab gives False.
                        MyQueryEditor.Show2DGraph = (MyDataSource.SelectedDisplay = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.TAB_PAGE_GRAPH2D) 'GRAPH SETTING

                        Return MyQueryEditor

                    Else
                        Return Nothing
                    End If

                Else
                    Return Nothing
                End If


            Catch ex As Exception

            End Try

            Return Nothing


        End Function

        ''' <summary>
        ''' Walks every SmartPanel in every viewer of MainPanelGroup and creates a registered
        ''' QueryEditor file for each dashboard data source it finds. The inner Try means that a
        ''' panel which fails or is skipped does not stop the loop over the remaining panels.
        ''' </summary>
        Protected Overrides Sub AddPanelstoDocumentGenerator(ByRef MySolution As Solution)

            If MySolution Is Nothing Then Exit Sub
            Dim MyPath As String = ""
            Dim MyFileName As String = ""
            Dim MyItemname As String = ""

            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            Try

                For Each MyViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups

                    If MyViewer.SmartPanels.Count > 0 Then

                        For Each MyPanel As GarroTix.Controls.SmartPanel.SmartPanel In MyViewer.SmartPanels
                            If MyPanel.Controls.Count > 0 Then
                                ' The check is on the exact runtime type of the first child
                                ' control, so a subclass of CubePlayerDashboardDataSource is not
                                ' matched.
                                If MyPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                    Dim MySource As CubePlayerDashboardDataSource = CType(MyPanel.Controls(0), CubePlayerDashboardDataSource)
                                    If MySource.QueryDashBoardPanel IsNot Nothing Then
                                        Try

                                            ' Exit Try skips only this panel. A source whose query
                                            ' has not produced a CellSet yet gets no file.
                                            If MySource.CubePlayerResultsTableSource Is Nothing Then Exit Try
                                            If MySource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Try
                                            If MySource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Try

                                            Dim MyErrorInfo As VirtualErrorInfoBase

                                            ' The names are cleared on every panel so that values
                                            ' left over from the previous panel cannot be reused.
                                            MyItemname = ""
                                            MyFileName = ""
                                            MyPath = ""

                                            MyItemname = MySource.QueryDashBoardPanel.ItemName
                                            ' For example, an ItemLocation of P and a solution
                                            ' ItemName of S give the path P\S\Editors.
                                            MyPath = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\" & "Editors"

                                            Dim MyExists As Boolean

                                            MyExists = CheckFolderExists(MyPath)
                                            ' If the Editors folder does not exist, MyFileName
                                            ' stays empty and the check below skips the panel.
                                            If MyExists Then MyFileName = CheckFileExists(MyPath, MyItemname, False)
                                            If MyFileName = "" OrElse MyItemname = "" Then
                                                Exit Try
                                            End If

                                            MyErrorInfo = Nothing

                                            Dim MyNewEditor As QueryEditor = Nothing

                                            ' MyErrorInfo is reset to Nothing before each call so
                                            ' that an error from an earlier panel is not carried
                                            ' over.
                                            MyNewEditor = CreateQueryFileForThisDataSource(MySolution, MyFileName, MyItemname, MyErrorInfo, MySource)

                                            If Not MyNewEditor Is Nothing Then
                                                AddPaneltoDocumentGenerator(MyNewEditor)
                                            End If


                                        Catch ex As Exception

                                        End Try

                                    End If
                                End If
                            End If

                        Next

                    End If

                Next

            Catch ex As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Saves the form's current panel source as a QueryEditor in the solution's Editors folder.
        ''' It runs only when the form's Tag is exactly a QueryDashBoard.
        ''' </summary>
        Protected Overrides Sub AddtoDocumentGenerator(ByRef MySolution As Solution)
            If MySolution Is Nothing Then Exit Sub

            If CurrentPanelSource Is Nothing Then Exit Sub

            Dim MyPath As String = String.Empty
            Dim MyFilename As String = String.Empty
            Dim MyItemname As String = String.Empty

            If Me.Tag Is Nothing Then Exit Sub
            If Me.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then Exit Sub

            If Not mvarCurrentPanelSource Is Nothing Then 'SOURCE-------------
                If Not mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then 'SOURCE-------------
                    ' If CheckItemName rejects the panel's name, MyItemname stays empty and the
                    ' method exits at the filename check below.
                    If CheckItemName(mvarCurrentPanelSource.QueryDashBoardPanel.ItemName) Then MyItemname = mvarCurrentPanelSource.QueryDashBoardPanel.ItemName
                End If
            End If




            MyPath = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\" & "Editors"

            Dim MyExists As Boolean

            MyExists = CheckFolderExists(MyPath)

            If MyExists Then MyFilename = CheckFileExists(MyPath, MyItemname, False)


            If MyFilename = "" OrElse MyItemname = "" Then
                Exit Sub
            End If

            Dim MyErrorInfo As VirtualErrorInfoBase

            MyErrorInfo = Nothing

            Dim MyQueryEditor As QueryEditor

            ' This path creates the file through CreateQueryFile and pastes the panel itself
            ' afterwards, unlike the per-panel path, where CreateQueryFileForThisDataSource does
            ' the paste.
            MyQueryEditor = CreateQueryFile(MySolution, MyFilename, MyItemname, MyErrorInfo)

            If Not MyQueryEditor Is Nothing Then

                MyQueryEditor.Paste(CurrentPanelSource.QueryDashBoardPanel, True)

                Try
                    ' An error while setting the graph flag is swallowed, so the editor is still
                    ' added to the generator.
                    MyQueryEditor.Show2DGraph = IsGraphPanelPresent() 'GRAPH SETTING
                Catch ex As Exception

                End Try

                ' This calls the overload that takes the QueryEditor, not this Solution-based
                ' override.
                AddtoDocumentGenerator(MyQueryEditor)

            End If


        End Sub

        ''' <summary>
        ''' Empty in this class. Because it is Overridable, a derived form can supply the behaviour.
        ''' </summary>
        Protected Overridable Sub AddtoStaticReportGenerator(ByRef MyCurrentPanelSource As CubePlayerDashboardDataSource)

        End Sub

        ''' <summary>
        ''' The sender must be exactly a SmartPanel. It becomes the current panel and is focused and
        ''' activated before the data is handled, so the drop is applied to that panel.
        ''' </summary>
        Protected Overridable Sub OnSmartDragDrop(ByVal MySender As Object, ByVal e As DragEventArgs)

            If MySender.GetType IsNot GetType(GarroTix.Controls.SmartPanel.SmartPanel) Then Exit Sub

            mvarCurrentPanel = CType(MySender, GarroTix.Controls.SmartPanel.SmartPanel)

            mvarCurrentPanel.Focus()

            SetActivePanel()

            If e.Data.GetDataPresent("FileNameW") Then 'RESTITUISCE UN FILE FORMATO .MODELCD3
                Dim dropFiles As New System.IO.FileInfo(mvarFormatString)
                Dim myFile As String = ""
            Else
                ' The data is read using the format that OnSmartDragOver stored, so a drag that
                ' never passed drag-over reads it with an empty format.
                DropItemOnSmartPanel(e.Data.GetData(mvarFormatString), True)
            End If

        End Sub

        Protected Overridable Sub OnSmartDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Protected Overridable Sub OnSmartDragLeave(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Runs for every drag movement. It allows a Copy only when the payload offers exactly one
        ''' format whose name is in the list below; otherwise the effect stays None.
        ''' </summary>
        Protected Overridable Sub OnSmartDragOver(ByVal sender As Object, ByVal e As DragEventArgs)

            Dim strArr() As String = e.Data.GetFormats()
            Dim formatString As String = ""
            Dim strArrIndexer As Integer
            Dim myFile As String

            If e.Data.GetDataPresent("FileNameW") Then
                myFile = ""
            End If

            ' Both values are reset on each call so that a rejected drag cannot leave behind the
            ' format or effect of an earlier one.
            mvarFormatString = ""

            e.Effect = DragDropEffects.None

            If strArr Is Nothing = False Then

                ' A payload that offers two or more formats is refused, and mvarFormatString is
                ' left empty.
                If strArr.Length > 1 Then Exit Sub

                For strArrIndexer = strArr.GetLowerBound(0) To strArr.GetUpperBound(0)
                    ' With a single format, this is just that format's name, e.g.
                    ' "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor".
                    formatString = formatString + strArr(strArrIndexer)
                Next

                mvarFormatString = formatString

                Select Case formatString

                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard"
                        e.Effect = DragDropEffects.Copy
                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
                        e.Effect = DragDropEffects.Copy
                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"
                        e.Effect = DragDropEffects.Copy
                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory"
                        e.Effect = DragDropEffects.Copy

                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport"

                        e.Effect = DragDropEffects.Copy

                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport"
                        e.Effect = DragDropEffects.Copy

                    ' A cell member is accepted only when its Tag is a QueryDashBoardPanel and the
                    ' target SmartPanel's Tag is also a QueryDashBoardPanel.
                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMember"

                        Dim MyDragObject As Object
                        Dim MyDragQueryTableResult As QueryTableCellMember
                        Dim MyDragQueryDashBoardPanel As QueryDashBoardPanel
                        Dim My_SP_SPV_SP_QueryDashBoardPanel As QueryDashBoardPanel

                        MyDragObject = e.Data.GetData(mvarFormatString)

                        If MyDragObject Is Nothing Then
                            Exit Sub
                        End If

                        If Not MyDragObject.GetType Is GetType(QueryTableCellMember) Then
                            Exit Sub
                        End If

                        If sender.GetType IsNot GetType(GarroTix.Controls.SmartPanel.SmartPanel) OrElse CType(sender, GarroTix.Controls.SmartPanel.SmartPanel).Tag Is Nothing Then Exit Sub
                        If CType(sender, GarroTix.Controls.SmartPanel.SmartPanel).Tag.GetType IsNot GetType(QueryDashBoardPanel) Then Exit Sub


                        MyDragQueryTableResult = DirectCast(MyDragObject, QueryTableCellMember)

                        If MyDragQueryTableResult.Tag Is Nothing OrElse MyDragQueryTableResult.Tag.GetType IsNot GetType(QueryDashBoardPanel) Then
                            Exit Sub
                        End If

                        MyDragQueryDashBoardPanel = CType(MyDragQueryTableResult.Tag, QueryDashBoardPanel)

                        My_SP_SPV_SP_QueryDashBoardPanel = CType(CType(sender, GarroTix.Controls.SmartPanel.SmartPanel).Tag, QueryDashBoardPanel)

                        ' For example, dragging a cell whose panel has ObjectID 5 onto the panel
                        ' with ObjectID 5 leaves the effect at None, so a cell cannot be dropped
                        ' onto its own panel; any other ID gives Copy.
                        If Not MyDragQueryDashBoardPanel.ObjectID = My_SP_SPV_SP_QueryDashBoardPanel.ObjectID Then
                            e.Effect = DragDropEffects.Copy
                        End If


                    Case "GarroTix.CubePlayer.Viewer.LocalRepositoryFile" 'MODELLO

                        e.Effect = DragDropEffects.Copy

                    Case "GarroTix.Compatibility.RepositoryFile" 'MODELLO

                        e.Effect = DragDropEffects.Copy

                    Case "GarroTix.CubePlayer.Viewer.CPCatalogFile" 'MODELLO

                        e.Effect = DragDropEffects.Copy


                    ' These case labels come from each type's FullName, so they follow the type if
                    ' it is renamed or moved, unlike the literal strings above.
                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                        e.Effect = DragDropEffects.Copy

                    Case Else

                        e.Effect = DragDropEffects.None

                End Select

            End If

        End Sub

    End Class

End Namespace
