' Handles items dropped on the dashboard form's SmartPanel, and turns the current panel source
' into a new query editor file. DropItemOnSmartPanel chooses a branch from the exact runtime type
' of the dropped object. Query designers, query histories and static reports update the dashboard
' panel hosted as the first control of the current panel: they rename it, paste the content, run
' the query and raise change notifications. Other types are passed on to DropItemOnSmartPanel with
' the typed value, or to the repository and catalog handlers. CreateNewWindow runs a fixed chain:
' CheckFolderExists, then CheckFileExists, then CreateQueryFile, and then it opens the editor
' window.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDashBoardSource
    Inherits FormQueryMultiResultsSource

#Region " PROTECTED MEMBERS "

#End Region

    ''' <summary>
    ''' Verifica che tipo di item è stato rilasciato sul SmartPanel.
    ''' </summary>
    ''' <param name="MyDataObject">Oggetto trainato.</param>
    ''' <param name="MyFireEvent">Indica se lanciare gli eventi dell'item trascinato.</param>
    Protected Overrides Sub DropItemOnSmartPanel(ByVal MyDataObject As Object, Optional ByRef MyFireEvent As Boolean = True)
        ' The flag is reset on every drop, so afterwards it reports only a rename made by this
        ' drop.
        mvarIsPanelNameChanged = False

        ' Guard block: with Select Case True only the first true case runs. The null checks come
        ' first, so the confirmation question is never shown when there is nothing to drop or no
        ' current panel.
        Select Case True

            Case MyDataObject Is Nothing : Exit Sub
            Case mvarCurrentPanel Is Nothing : Exit Sub 'Se il pannello è removed, esce e non fa nulla
            ' When the dashboard has linked parameters, the user must confirm the drop. Answering
            ' No leaves the panel untouched. Answering Yes falls through to the type dispatch
            ' below.
            Case QueryDashBoard.LinkedParameters.Count > 0

                If MessageBox.Show( _
                    My.Resources.CubePlayerLocalization.Z0035_DB_DROP_QUERY + "." + ControlChars.NewLine + _
                    My.Resources.CubePlayerLocalization.Z0035_DB_DROP_QUERY1 + ControlChars.NewLine + _
                    My.Resources.CubePlayerLocalization.Z0035_DB_DROP_QUERY11 + "." + ControlChars.NewLine + _
                    My.Resources.CubePlayerLocalization.Z0035_DB_DROP_QUERY111 + "?", _
                    "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

        End Select

        ' Types are compared with GetType equality, so a subclass of any listed type matches no
        ' case. A type matched by no case is silently ignored.
        Select Case True

            Case MyDataObject.GetType = GetType(QueryDesigner)
                Dim MyDesigner As QueryDesigner = CType(MyDataObject, QueryDesigner)

                ' The status text is shown only while the Cube property is read, and is cleared
                ' right after, whether or not a cube came back.
                OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE + MyDesigner.CubeName)
                Dim MyCube As Cube = MyDesigner.Cube
                OnStatusChanged("")

                Select Case True

                    ' Without a cube the user gets the connection error and nothing on the panel
                    ' changes.
                    Case MyCube Is Nothing
                        ErrorCanNotConnectMessage(MyDesigner.CubeName) : Exit Sub

                    Case Else
                        Dim MyDashBoardSource As CubePlayerDashboardDataSource = Nothing
                        ' The dashboard source is only looked for as the first child control of
                        ' the current panel, with its exact type. If it is not there, the drop
                        ' does nothing.
                        If mvarCurrentPanel.Controls.Count > 0 Then
                            If mvarCurrentPanel.Controls(0).GetType = GetType(CubePlayerDashboardDataSource) Then
                                MyDashBoardSource = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                            End If
                            If MyDashBoardSource Is Nothing = False Then

                                Select Case True

                                    ' A dashboard source with no panel ends the drop before any
                                    ' rename or paste.
                                    Case MyDashBoardSource.QueryDashBoardPanel Is Nothing : Exit Sub

                                End Select

                                If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard Is Nothing = False Then
                                    ' The panel takes the dropped item's name when the two differ.
                                    ' mvarIsPanelNameChanged becomes True only when
                                    ' RenameQueryDocumentPanel reports success.
                                    If MyDesigner.ItemName.Equals(MyDashBoardSource.QueryDashBoardPanel.ItemName) = False Then

                                        Dim MyError As VirtualErrorInfoBase = Nothing
                                        If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyDashBoardSource.QueryDashBoardPanel, MyDesigner.ItemName, MyError, False) Then mvarIsPanelNameChanged = True
                                    End If
                                End If

                                ' The designer's content is pasted into the existing panel object.
                                ' The panel instance stays the same, which is why the change
                                ' notification below has to be raised by hand.
                                MyDashBoardSource.QueryDashBoardPanel.Paste(MyDesigner, "", True)

                                ' The cube is read again after the paste, so the query runs only
                                ' if the pasted content yields a usable cube.
                                If MyDashBoardSource.QueryDashBoardPanel.Cube Is Nothing = False Then

                                    MyDashBoardSource.ExecuteQuery(True, Nothing)
                                    'In questo caso il QueryDashboardPanel non cambierà, bisogna svuotare l'hist.source qui perchè qualcosa
                                    'e cambiata ma non notificata
                                    OnQueryDashBoardPanelChanged(MyDashBoardSource.QueryDashBoardPanel)

                                    ' Reports the execution to listeners as QueryExecuted, with -1
                                    ' as the index argument.
                                    OnQueryDocumentDataSource(MyDashBoardSource, PropertyEnum.QueryExecuted, -1, Nothing)

                                End If

                            End If
                        End If

                End Select

            ' A query editor is checked for a reachable cube first. Only then is it passed to
            ' DropItemOnSmartPanel with its typed value.
            Case MyDataObject.GetType = GetType(QueryEditor)
                Dim MyEditor As QueryEditor = CType(MyDataObject, QueryEditor)

                OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE + MyEditor.CubeName)
                Dim MyCube As Cube = MyEditor.Cube
                OnStatusChanged("")

                Select Case True

                    Case MyCube Is Nothing
                        ErrorCanNotConnectMessage(MyEditor.CubeName) : Exit Sub

                    Case Else
                        DropItemOnSmartPanel(MyEditor)

                End Select

            ' Dashboards, solutions and static reports are passed on directly, with no cube check
            ' in this method.
            Case MyDataObject.GetType = GetType(QueryDashBoard)
                Dim MyDashBoard As QueryDashBoard = CType(MyDataObject, QueryDashBoard)

                DropItemOnSmartPanel(MyDashBoard)

            Case MyDataObject.GetType = GetType(Solution)
                Dim MySolution As Solution = CType(MyDataObject, Solution)

                DropItemOnSmartPanel(MySolution)

            Case MyDataObject.GetType = GetType(StaticReport)
                Dim MyStaticReport As StaticReport = CType(MyDataObject, StaticReport)

                DropItemOnSmartPanel(MyStaticReport)

            ' A dashboard panel, like an editor, must reach its cube before it is passed on.
            Case MyDataObject.GetType = GetType(QueryDashBoardPanel)
                Dim MyDashBoardPanel As QueryDashBoardPanel = CType(MyDataObject, QueryDashBoardPanel)

                OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE + MyDashBoardPanel.CubeName)
                Dim MyCube As Cube = MyDashBoardPanel.Cube
                OnStatusChanged("")

                Select Case True

                    Case MyCube Is Nothing
                        ErrorCanNotConnectMessage(MyDashBoardPanel.CubeName) : Exit Sub

                    Case Else
                        DropItemOnSmartPanel(MyDashBoardPanel)

                End Select

            Case MyDataObject.GetType = GetType(QueryHistory)
                Dim MyQueryHistory As QueryHistory = CType(MyDataObject, QueryHistory)

                If (TypeOf (MyQueryHistory.Parent) Is QueryEditor) = True Then
                    Dim MyEditor As QueryEditor = CType(MyQueryHistory.Parent, QueryEditor)
                End If

                ' The cube and its name come from the history's Parent, so the history must have a
                ' parent here.
                OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE + MyQueryHistory.Parent.CubeName)
                Dim MyCube As Cube = MyQueryHistory.Parent.Cube
                OnStatusChanged("")

                Select Case True

                    Case MyCube Is Nothing
                        ErrorCanNotConnectMessage(MyQueryHistory.Parent.CubeName) : Exit Sub

                    Case Else

                        Dim MyDashBoardSource As CubePlayerDashboardDataSource = Nothing
                        If mvarCurrentPanel.Controls.Count > 0 Then
                            If mvarCurrentPanel.Controls(0).GetType = GetType(CubePlayerDashboardDataSource) Then
                                MyDashBoardSource = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                            End If
                            If MyDashBoardSource Is Nothing = False Then

                                ' Measure styles are cleared before the rename and paste. The
                                ' designer branch does not do this.
                                ClearMeasureStyles(MyDashBoardSource)

                                Select Case True

                                    Case MyDashBoardSource.QueryDashBoardPanel Is Nothing : Exit Sub

                                End Select

                                If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard Is Nothing = False Then
                                    If MyQueryHistory.ItemName.Equals(MyDashBoardSource.QueryDashBoardPanel.ItemName) = False Then

                                        Dim MyError As VirtualErrorInfoBase = Nothing
                                        If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyDashBoardSource.QueryDashBoardPanel, MyQueryHistory.ItemName, MyError, False) Then mvarIsPanelNameChanged = True
                                    End If
                                End If

                                ' Pastes the history entry into the existing panel. The rest of
                                ' the flow matches the designer branch, except that ExecuteQuery
                                ' gets False.
                                MyDashBoardSource.QueryDashBoardPanel.Paste(MyQueryHistory)

                                If MyDashBoardSource.QueryDashBoardPanel.Cube Is Nothing = False Then

                                    MyDashBoardSource.ExecuteQuery(False, Nothing)
                                    'In questo caso il QueryDashboardPanel non cambierà, bisogna svuotare l'hist.source qui perchè qualcosa
                                    'e cambiata ma non notificata
                                    OnQueryDashBoardPanelChanged(MyDashBoardSource.QueryDashBoardPanel)

                                    OnQueryDocumentDataSource(MyDashBoardSource, PropertyEnum.QueryExecuted, -1, Nothing)

                                End If

                            End If
                        End If

                End Select

            ' A static report contributes a single panel, chosen by GetQueryStaticReportPanel. If
            ' no panel is found, nothing is changed.
            Case MyDataObject.GetType = GetType(QueryStaticReport)
                Dim MyStaticReport As QueryStaticReport = CType(MyDataObject, QueryStaticReport)
                Dim MyStaticPanel As QueryStaticReportPanel = GetQueryStaticReportPanel(MyStaticReport)

                Select Case True

                    Case MyStaticPanel Is Nothing : Exit Sub

                End Select

                Dim MyDashBoardSource As CubePlayerDashboardDataSource = Nothing
                If mvarCurrentPanel.Controls.Count > 0 Then
                    If mvarCurrentPanel.Controls(0).GetType = GetType(CubePlayerDashboardDataSource) Then
                        MyDashBoardSource = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                    End If
                    If MyDashBoardSource Is Nothing = False Then

                        ClearMeasureStyles(MyDashBoardSource)

                        Select Case True

                            Case MyDashBoardSource.QueryDashBoardPanel Is Nothing : Exit Sub

                        End Select

                        If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard Is Nothing = False Then
                            If MyStaticReport.ItemName.Equals(MyDashBoardSource.QueryDashBoardPanel.ItemName) = False Then

                                Dim MyError As VirtualErrorInfoBase = Nothing
                                If MyDashBoardSource.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyDashBoardSource.QueryDashBoardPanel, MyStaticReport.ItemName, MyError, False) Then mvarIsPanelNameChanged = True
                            End If
                        End If

                        ' Here the paste happens before the cube check, so the cube tested is the
                        ' one of the panel after the report content has been pasted.
                        MyDashBoardSource.QueryDashBoardPanel.Paste(MyStaticPanel, Nothing)

                        OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE + MyDashBoardSource.QueryDashBoardPanel.CubeName)
                        Dim MyCube As Cube = MyDashBoardSource.QueryDashBoardPanel.Cube
                        OnStatusChanged("")

                        Select Case True

                            Case MyCube Is Nothing
                                ' When the cube cannot be reached at this point, the rename and
                                ' paste above have already been applied and stay in place.
                                ErrorCanNotConnectMessage(MyDashBoardSource.QueryDashBoardPanel.CubeName) : Exit Sub

                            Case Else

                                MyDashBoardSource.ExecuteQuery(False, Nothing)
                                'In questo caso il QueryDashboardPanel non cambierà, bisogna svuotare l'hist.source qui perchè qualcosa
                                'e cambiata ma non notificata
                                OnQueryDashBoardPanelChanged(MyDashBoardSource.QueryDashBoardPanel)

                                OnQueryDocumentDataSource(MyDashBoardSource, PropertyEnum.QueryExecuted, -1, Nothing)

                        End Select
                    End If
                End If

            ' These three types are recognised by their full type name as a string, not by a
            ' GetType comparison. The object goes to its handler as an untyped Object.
            Case MyDataObject.GetType.FullName.Equals("GarroTix.Compatibility.RepositoryFile")
                DropRemoteRepositoryFileObject(MyDataObject)

            Case MyDataObject.GetType.FullName.Equals("GarroTix.CubePlayer.Viewer.LocalRepositoryFile")
                DropLocalRepositoryFileObject(MyDataObject)

            Case MyDataObject.GetType.FullName.Equals("GarroTix.CubePlayer.Viewer.CPCatalogFile")
                DropCatalogFileObject(MyDataObject)

            ' A connection is passed to DropItemOnSmartPanel with its typed value, with no cube
            ' check here.
            Case MyDataObject.GetType = GetType(Connection)
                Dim MyConnection As Connection = CType(MyDataObject, Connection)
                DropItemOnSmartPanel(MyConnection)

        End Select

    End Sub

    ''' <summary>
    ''' Notifica agli utenti che il QueryDashBoardPanel è cambiato
    ''' </summary>
    ''' <param name="MyPanel">Il panel che è cambiato, inserito nel Cborsource.</param>
    ''' <remarks>
    ''' Questo evento serve anche a segnalare il cambiamento della query, ergo svuotare
    ''' l'History Source. Il problema è che il QueryDashBoardPanel rimane identico anche se
    ''' la query cambia poichè non c'è un collegamento fra panel, e history source che gli appartiene
    '''  </remarks>
    Protected Overridable Sub OnQueryDashBoardPanelChanged(ByRef MyPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)

    End Sub

    ''' <summary>
    ''' Ritorna il primo pannello disponibile in Custom Report.
    ''' </summary>
    ''' <param name="MyItem">Oggetto trainato.</param>
    ''' <returns>Ritorna il primo pannello disponibile in Custom Report.</returns>
    Protected Overridable Function GetQueryStaticReportPanel(ByVal MyItem As QueryStaticReport) As QueryStaticReportPanel
        ' This returns one panel of the report: the only one when there is a single panel,
        ' otherwise the first panel of the first group, or the first panel found when that group
        ' is empty.
        Dim MyCount As Integer
        Dim MyPanel As QueryStaticReportPanel = Nothing
        Dim MyFirstPanel As QueryStaticReportPanel = Nothing

        ' A null report gives Nothing.
        If MyItem Is Nothing = True Then Return MyPanel

        ' An invalid document is not scanned. MyCount stays 0, so the Select below returns
        ' Nothing.
        If MyItem.IsValidDocument = True Then
            For Each MyGroup As QueryStaticReportGroup In MyItem.QueryStaticReportGroups
                If MyGroup.QueryStaticReportPanels Is Nothing = False Then
                    If MyGroup.QueryStaticReportPanels.Count > 0 Then
                        ' MyPanel is reused as the loop variable. After the loops it holds the
                        ' last panel visited, which is the only panel when MyCount is 1.
                        For Each MyPanel In MyGroup.QueryStaticReportPanels
                            If MyFirstPanel Is Nothing Then MyFirstPanel = MyPanel
                            MyCount += 1
                        Next
                    End If
                End If
            Next
        End If

        ' Example: group 0 has no panels and group 1 has panels P and Q. MyCount is 2 and group 0
        ' is empty, so MyFirstPanel, which is P, is returned.
        Select Case MyCount

            Case 0 : Return Nothing
            Case 1
                If MyPanel Is Nothing = True Then Return Nothing Else Return MyPanel
            Case Is > 1

                If MyItem Is Nothing = True Then
                    Return Nothing
                End If
                ' When group 0 has panels but its first entry is Nothing, no return runs in this
                ' branch, and control reaches the final Return Nothing.
                If MyItem.QueryStaticReportGroups(0) Is Nothing = False AndAlso MyItem.QueryStaticReportGroups(0).QueryStaticReportPanels Is Nothing = False AndAlso MyItem.QueryStaticReportGroups(0).QueryStaticReportPanels.Count > 0 Then

                    If MyItem.QueryStaticReportGroups(0).QueryStaticReportPanels(0) Is Nothing = False Then

                        Return MyItem.QueryStaticReportGroups(0).QueryStaticReportPanels(0)

                    End If
                Else
                    Return MyFirstPanel
                End If

        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Create a new window.
    ''' </summary>
    ''' <param name="MySolution">Solution container.</param>
    Protected Overrides Sub CreateNewWindow(ByRef MySolution As Solution)
        Dim MyError As VirtualErrorInfoBase
        Dim Filename As String = String.Empty
        Dim MyFolder As String = ""
        Dim MyItemName As String = ""

        ' The item name is taken from the current dashboard panel only when CheckItemName accepts
        ' it. Otherwise MyItemName stays empty.
        Select Case True

            Case Me.Tag Is Nothing : Exit Sub
            Case MySolution Is Nothing : Exit Sub
            Case mvarCurrentPanelSource Is Nothing = False

                If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing = False Then
                    If CheckItemName(mvarCurrentPanelSource.QueryDashBoardPanel.ItemName) = True Then
                        MyItemName = mvarCurrentPanelSource.QueryDashBoardPanel.ItemName
                    End If
                End If
        End Select

        ' Example: ItemLocation "C:\P" and solution "Sales" give "C:\P\Sales\Editors".
        MyFolder = MySolution.Project.ItemLocation + "\" + MySolution.ItemName + "\Editors"

        ' CheckFolderExists creates the folder if it is missing. If it returns False, Filename
        ' stays empty and the method exits below.
        If CheckFolderExists(MyFolder) = True Then
            ' MyItemName is passed by reference and may come back with a suffix, for example
            ' "Sales_2". An empty name comes back as "Query" or "Query_n".
            Filename = CheckFileExists(MyFolder, MyItemName, False)
        End If

        ' An empty Filename means the folder could not be confirmed or created.
        If Filename = "" Then Exit Sub

        ' Because CheckFileExists has already replaced an empty name, this test sees the adjusted
        ' name, not the original one.
        If MyItemName = "" Then Exit Sub

        MyError = Nothing

        ' CreateQueryFile writes the XML file, registers it with the solution and returns the
        ' loaded editor, or Nothing on any failure.
        Dim MyEditor As QueryEditor = CreateQueryFile(MySolution, Filename, MyItemName, MyError)

        If MyEditor Is Nothing = False Then

            If MyEditor.IsExceptionDefined = True Then
            End If

            If mvarCurrentPanelSource Is Nothing = False Then
                If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing = False Then
                    MyEditor.Paste(mvarCurrentPanelSource.QueryDashBoardPanel, True)
                End If
            End If

            ' Any exception from IsGraphPanelPresent or the setter is swallowed, so the window
            ' still opens without that setting.
            Try
                MyEditor.Show2DGraph = IsGraphPanelPresent()
            Catch ex As Exception

            End Try

            ' Opens the window for the editor that was just created.
            CreateNewWindow(MyEditor)

        End If

    End Sub

    ''' <summary>
    ''' Verifica che il file non esista in una forma ciclica.
    ''' In pratica se il file esiste prova ad aggiungere un suffisso sequenziale per renderlo
    ''' unico alle directory sottostanti.
    ''' </summary>
    ''' <param name="MyItemLocation">Percorso del dashboard interessato.</param>
    ''' <param name="MyItemName">Nome del file.</param>
    ''' <param name="dashboardMode">Se true, file per la dashboard.</param>
    ''' <returns>Ritorna il percorso dell'item.</returns>
    Protected Function CheckFileExists(ByVal MyItemLocation As String, ByRef MyItemName As String, Optional dashboardMode As Boolean = False) As String
    ' The base name defaults to "Dashboard" or "Query", depending on the mode, and a non-empty
    ' MyItemName replaces it.
    Dim count As Integer
    Dim pathfile As String
    Dim itemnameTmp As String

    If dashboardMode = True Then
      itemnameTmp = "Dashboard"
    Else
      itemnameTmp = "Query"
    End If

    If Not MyItemName Is Nothing Then
      If Not MyItemName.Equals(String.Empty) Then
        itemnameTmp = MyItemName
      End If
    End If

    ' Tries the bare name first, then name_1, name_2 and so on. Example: if Sales.editor-cfg and
    ' Sales_1.editor-cfg exist, the result is "...\Sales_2.editor-cfg" and MyItemName becomes
    ' "Sales_2".
    For count = 0 To 100000
      If count > 0 Then
        MyItemName = itemnameTmp + "_" + count.ToString()
      Else
        MyItemName = itemnameTmp
      End If

      ' The mode only picks the file extension. The folder and the naming scheme are the same in
      ' both modes.
      If dashboardMode = True Then
        pathfile = MyItemLocation + "\" + MyItemName + ".dashboard-cfg"
      Else
        pathfile = MyItemLocation + "\" + MyItemName + ".editor-cfg"
      End If

      ' The returned path is only known to be free at the moment of the check. Nothing reserves it
      ' until the caller writes the file.
      If File.Exists(pathfile) = False Then
        Return pathfile
      End If

      ' On the last attempt MyItemName gets a GUID-based name, which is what the caller sees if
      ' every numbered name was taken.
      If count = 100000 Then
        MyItemName = itemnameTmp + "." + GarroTix.Strings.GuidHelper.GetGUID(False, False)
      End If
    Next

    ' When all numbered names exist, the return value is the base name, a dot and a GUID, with no
    ' folder and no extension.
    Return itemnameTmp + "." + GarroTix.Strings.GuidHelper.GetGUID(False, False)
  End Function

    ''' <summary>
    ''' Verifica che esista la cartella di lavoro e la crea se manca.
    ''' </summary>
    ''' <param name="MyItemLocation">Path dell'item.</param>
    ''' <returns>Ritorna True se la cartella di lavoro esiste.</returns>
    Protected Overrides Function CheckFolderExists(ByVal MyItemLocation As String) As Boolean
        Dim MyExceptionString As String = ""
        Dim MyMessage As String = ""

        Try
            ' Returns True both for an existing folder and for one created here.
            ' DirectoryInfo.Create also creates any missing parent folders.
            Dim dir As New DirectoryInfo(MyItemLocation)
            If dir.Exists = True Then
                Return True
            Else
                dir.Create()
                Return True
            End If

        Catch ex As Exception

            ' Any failure while checking or creating the folder, such as a bad path or denied
            ' access, shows this warning and returns False.
            MyMessage = "Folder by this name " & ControlChars.NewLine
            MyMessage += "'" & MyItemLocation & "'" & ControlChars.NewLine
            MyMessage += "doesn't exists. " & ControlChars.NewLine
            MyMessage += "Cannot create the object."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False
        End Try


    End Function

    ''' <summary>
    ''' Crea un file XML sul file system.
    ''' </summary>
    ''' <param name="MySolution">Solution container.</param>
    ''' <param name="MyFilename">Path del file da creare.</param>
    ''' <param name="MyItemName">Nome del file da creare.</param>
    ''' <param name="MyErrorInfo">Eventuale errore .</param>
    ''' <returns>Ritorna l'editor query creato.</returns>
    Protected Overrides Function CreateQueryFile(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As QueryEditor

        Dim xmlServer As System.Xml.XmlElement
        Dim xmlQueryCommand As System.Xml.XmlElement
        Dim xmlCData As System.Xml.XmlCDataSection
        Dim MyQueryEditor As QueryEditor
        Dim xmlRoot As System.Xml.XmlElement
        Dim xmlDecl As System.Xml.XmlDeclaration
        Dim MyXmlDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument

        ' All three sources must be present, because the server, database, cube and MDX all come
        ' from the results table source. If any is missing, nothing is written to disk.
        Select Case True

            Case mvarCurrentPanelSource Is Nothing : Return Nothing
            Case mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing : Return Nothing
            Case mvarCurrentPanelSource.CubePlayerResultsTableSource Is Nothing : Return Nothing

        End Select

        ' Any exception here, including failures writing the file, makes the method return Nothing
        ' and leaves MyErrorInfo untouched.
        Try

            'XML Declaration:
            xmlDecl = MyXmlDoc.CreateXmlDeclaration("1.0", StaticPreferences.CubePlayerEncoding.HeaderName, String.Empty)

            ' The root element carries the item name and an empty description.
            xmlRoot = MyXmlDoc.CreateElement("QueryEditor")
            xmlRoot.SetAttribute("name", MyItemName)
            xmlRoot.SetAttribute("description", "")

            'Append Root Node
            MyXmlDoc.AppendChild(xmlRoot)
            ' The declaration is inserted before the root, so it becomes the document's first
            ' node.
            MyXmlDoc.InsertBefore(xmlDecl, xmlRoot)

            'Server
            xmlServer = MyXmlDoc.CreateElement("Server")
            ' A null anywhere in the selected cube chain throws, and the catch below turns that
            ' into Nothing.
            xmlServer.SetAttribute("name", mvarCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.DisplayName)

            xmlRoot.AppendChild(xmlServer)

            'Datasourceinfo
            xmlServer = MyXmlDoc.CreateElement("datasourceinfo")
            ' The datasourceinfo element takes its value from the solution, not from the query
            ' result.
            xmlServer.SetAttribute("name", MySolution.DataSourceInfo)

            xmlRoot.AppendChild(xmlServer)

            'Database
            xmlServer = MyXmlDoc.CreateElement("Database")
            xmlServer.SetAttribute("name", mvarCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name)

            xmlRoot.AppendChild(xmlServer)

            'Cube
            xmlServer = MyXmlDoc.CreateElement("Cube")
            xmlServer.SetAttribute("name", mvarCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name)

            xmlRoot.AppendChild(xmlServer)

            'Query
            xmlQueryCommand = MyXmlDoc.CreateElement("QueryCommand")
            xmlRoot.AppendChild(xmlQueryCommand)
            ' The source MDX is stored in a CDATA section, so its characters are kept as written
            ' instead of being escaped.
            xmlCData = MyXmlDoc.CreateCDataSection(mvarCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.SourceMdx)
            xmlQueryCommand.AppendChild(xmlCData)

            'QueryInternalQueries
            xmlServer = MyXmlDoc.CreateElement("QueryInternalQueries")
            ' The internal queries, parameters, layouts and properties sections are written empty.
            ' They only create the structure the file will hold.
            xmlRoot.AppendChild(xmlServer)

            'QueryParameters
            xmlServer = MyXmlDoc.CreateElement("QueryParameters")
            xmlRoot.AppendChild(xmlServer)

            'QueryLayout
            xmlServer = MyXmlDoc.CreateElement("QueryLayouts")
            xmlRoot.AppendChild(xmlServer)

            'Query Properties
            xmlServer = MyXmlDoc.CreateElement("QueryProperties")
            xmlRoot.AppendChild(xmlServer)

            ' The writer overwrites any existing file at this path instead of appending, and uses
            ' the default CubePlayer encoding.
            Dim writer As StreamWriter = New StreamWriter(MyFilename, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                MyXmlDoc.Save(writer)
            Finally
                ' The writer is closed in Finally, so the file handle is released even when Save
                ' throws.
                If writer Is Nothing = False Then writer.Close()
            End Try

            ' The editor is built by loading the file just written, which is why the file has to
            ' be complete and closed first.
            MyQueryEditor = New QueryEditor(MySolution, MyFilename)

            ' When the written file does not load as a valid document, the result is Nothing and
            ' the file stays on disk.
            If MyQueryEditor.IsValidDocument = True Then

                ' When registration fails, the result is Nothing, and MyErrorInfo carries whatever
                ' RegisterEditorQuery set.
                If MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) = False Then : Return Nothing : End If

                ' The current dashboard panel is pasted into the new editor before it is returned.
                MyQueryEditor.Paste(mvarCurrentPanelSource.QueryDashBoardPanel, True)

                Return MyQueryEditor

            Else
                Return Nothing
            End If

        Catch MyException As Exception
            Return Nothing
        End Try

    End Function

End Class
End Namespace
