' Renders a cube query result into the grid, loading a mini-graph definition for the cube and the
' mini-graph styles for each measure around the base class rendering. DisplayCellSet hides the
' grid and turns the server name into a file-name-friendly form. It uses that name to load or
' create an XML MGDefinition under the user's Documents folder, then decodes base64 mini-graph
' configurations from the query style XML into a dictionary keyed by member unique name. It then
' applies extended table properties, calls the base DisplayCellSet, and either applies mini-graphs
' to measures found in MeasureMap or auto-sizes the grid. The time spent here, excluding the base
' call, is added to the result and passed by SetDisplayTime to an enclosing designer or editor.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubePlayer
Imports System.Xml
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility
Imports GarroTix.My.Resources

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        ''' <summary>
        ''' Reads and writes iAutoSizeColTreshold unchanged, with no range check, so zero or
        ''' negative values pass straight through to whatever reads the field.
        ''' </summary>
        Public Property AutoSizeColTreshold As Integer
            Get
                Return iAutoSizeColTreshold
            End Get
            Set(ByVal value As Integer)
                iAutoSizeColTreshold = value
            End Set
        End Property

        ''' <summary>
        ''' Same pass-through as AutoSizeColTreshold, over iAutoSizeRowTreshold.
        ''' </summary>
        Public Property AutoSizeRowTreshold As Integer
            Get
                Return iAutoSizeRowTreshold
            End Get
            Set(ByVal value As Integer)
                iAutoSizeRowTreshold = value
            End Set
        End Property

        ''' <summary>
        ''' Private wrapper over bFirstPassAutoSizeGrid; DisplayCellSet sets the field directly
        ''' after auto-sizing, and reads through this property see that change.
        ''' </summary>
        Private Property FirstPassAutoSizeGrid() As Boolean
            Get
                Return bFirstPassAutoSizeGrid
            End Get
            Set(ByVal value As Boolean)
                bFirstPassAutoSizeGrid = value
            End Set
        End Property

        ''' <summary>
        ''' ParentForm must be non-null, because its Tag is read before any Try. Once
        ''' QueryTableResult is set, mvarCurrentCube must be set too. Failures while loading
        ''' definitions or styles are shown or logged, and rendering still goes ahead.
        ''' </summary>
        Protected Overrides Sub DisplayCellSet(Optional ByVal IsInternalQuery As Boolean = False)
            Dim aGMB As Double = 0
            Dim aGMB_Settings As Dictionary(Of String, IMiniGraphConfiguration) = Nothing

            Dim InfoPanelMsg As String = My.Resources.CubePlayerLocalization.Z0017_PLEASE_WAIT

            ' Players hosted on a dashboard skip the wait panel; InfoPanel_Hide is still called at
            ' the end in both cases.
            If (Not (TypeOf Me.ParentForm.Tag Is QueryDashBoard)) Then
                InfoPanel_Show(InfoPanelMsg & " ...")
            End If

            ' aGMB starts as the tick count at entry; it is later turned into seconds, shifted and
            ' turned back so that the final figure leaves out the base class call.
            aGMB = 0
            aGMB += Now.Ticks

            ' The grid stays hidden while it is being rebuilt; both the early exit and the normal
            ' end of the method make it visible again.
            GridQueryControl.Visible = False

            Try
                Try
                    ' With no result there is nothing to render, so the method returns before the
                    ' timing, the styles or the base rendering run.
                    If QueryTableResult Is Nothing Then
                        InfoPanel_Hide()
                        GridQueryControl.Visible = True
                        Exit Sub
                    End If

                    Dim DBFpath As String
                    Dim DBFserver_networkname As String
                    Dim DBFserver_cubedbname As String
                    Dim DBFcubename As String
                    Dim DBFserver_networkname_SAFE As String


                    DBFpath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    DBFserver_networkname = mvarCurrentCube.Server.NetworkName
                    DBFserver_cubedbname = mvarCurrentCube.Database.Name
                    DBFcubename = mvarCurrentCube.Name
                    ' Backslashes become dots, so a named instance "SRV\INST" gives the file-name
                    ' prefix "SRV.INST".
                    DBFserver_networkname_SAFE = Replace(DBFserver_networkname, "\", ".")

                    ' Definitions are kept in Documents\GarroTix.CubePlayer\MMG, one XML file for
                    ' each combination of server, database and cube.
                    DBFpath = DBFpath & "\GarroTix.CubePlayer\MMG"
                    ' Both branches run the same name derivation and load-or-create steps; this
                    ' one first creates the missing folder, and the two differ in how they
                    ' recognise HTTP servers.
                    If Not Directory.Exists(DBFpath) Then
                        Try
                            Directory.CreateDirectory(DBFpath)

                            ' HTTP and HTTPS endpoints get no definition file; Exit Try jumps past
                            ' End Try and leaves MGd as it was.
                            If (DBFserver_networkname_SAFE.ToLower().StartsWith("http:")) Or (DBFserver_networkname_SAFE.ToLower().StartsWith("https:")) Then Exit Try


                            ' For a local cube file the name is the last path segment without
                            ' ".cub", so "C:\data\Sales.cub" gives "Sales".
                            If DBFserver_networkname.ToLower().EndsWith(".cub".ToLower) Then

                                Dim arCubeOrOracleDB() As String
                                arCubeOrOracleDB = Split(DBFserver_networkname, "\")
                                If Not String.IsNullOrEmpty(arCubeOrOracleDB(arCubeOrOracleDB.Length - 1)) Then
                                    DBFserver_networkname_SAFE = arCubeOrOracleDB(arCubeOrOracleDB.Length - 1).ToString
                                    DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ".cub", "")
                                End If
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("ORACLE:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Oracle Then
                                ' For Oracle, detected by prefix or by the cube's ServerType, "/"
                                ' is replaced with the "[(€)]" marker and ":", spaces and "=" are
                                ' removed, so "ORACLE: host/db" becomes "ORACLEhost[(€)]db".
                                ' Mondrian, Essbase and TM1 below use the same four replacements.
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("MONDRIAN:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Mondrian Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("ESSBASE:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Essbase Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("TM1COGNOS:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.TM1 Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            End If

                            ' The file name is "<safe server>.<database>.<cube>.xml". An existing
                            ' file is loaded into MGd; otherwise a new definition is built from
                            ' the same three names and saved into the folder.
                            If File.Exists(DBFpath & "\" & DBFserver_networkname_SAFE & "." & DBFserver_cubedbname & "." & DBFcubename & ".xml") Then
                                MGd = MGDefinition.Load(DBFpath & "\" & DBFserver_networkname_SAFE & "." & DBFserver_cubedbname & "." & DBFcubename & ".xml")
                            Else
                                MGd = New MGDefinition(DBFserver_networkname_SAFE, DBFserver_cubedbname, DBFcubename)
                                MGd.Save(DBFpath)
                            End If

                        Catch ex As Exception
                            ' The failure is only reported; rendering continues with MGd
                            ' unchanged.
                            MessageBox.Show("Can not create DTF folder I." & vbCrLf & vbCrLf & "DBFpath > " & DBFpath & vbCrLf & vbCrLf & ex.Message.ToString(), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        End Try
                    Else
                        Try

                            ' Here any name that starts with "http" is skipped, which is a looser
                            ' test than the "http:"/"https:" check used when the folder is new.
                            If (DBFserver_networkname_SAFE.ToLower().StartsWith("http")) Then Exit Try


                            If DBFserver_networkname.ToLower().EndsWith(".cub".ToLower) Then

                                Dim arCubeOrOracleDB() As String
                                arCubeOrOracleDB = Split(DBFserver_networkname, "\")
                                If Not String.IsNullOrEmpty(arCubeOrOracleDB(arCubeOrOracleDB.Length - 1)) Then
                                    DBFserver_networkname_SAFE = arCubeOrOracleDB(arCubeOrOracleDB.Length - 1).ToString
                                    DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ".cub", "")
                                End If
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("ORACLE:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Oracle Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("MONDRIAN:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Mondrian Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("ESSBASE:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Essbase Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            ElseIf DBFserver_networkname.ToUpper.StartsWith("TM1COGNOS:") Or (Not mvarCurrentCube Is Nothing) AndAlso mvarCurrentCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.TM1 Then
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "/", "[(€)]", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, ":", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, " ", "", , , CompareMethod.Text)
                                DBFserver_networkname_SAFE = Replace(DBFserver_networkname_SAFE, "=", "", , , CompareMethod.Text)
                            End If


                            If File.Exists(DBFpath & "\" & DBFserver_networkname_SAFE & "." & DBFserver_cubedbname & "." & DBFcubename & ".xml") Then
                                MGd = MGDefinition.Load(DBFpath & "\" & DBFserver_networkname_SAFE & "." & DBFserver_cubedbname & "." & DBFcubename & ".xml")
                            Else
                                MGd = New MGDefinition(DBFserver_networkname_SAFE, DBFserver_cubedbname, DBFcubename)
                                MGd.Save(DBFpath)
                            End If
                        Catch ex As Exception
                            MessageBox.Show("Can not create MMG definition file II." & vbCrLf & vbCrLf & "DBFpath > " & DBFpath & vbCrLf & vbCrLf & ex.Message.ToString(), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        End Try
                    End If

                    Dim oQueryMeasureStyleNodes As XmlNodeList
                    ' Data sources hosted on a dashboard read styles from their panel's own
                    ' serialized XML; all others use the shared query style document. Both use the
                    ' same XPath.
                    If TypeOf Me.Tag Is CubePlayerDashboardDataSource Then
                        Dim sXML As String = DirectCast(Me.Tag, CubePlayerDashboardDataSource).QueryDashBoardPanel.GetOuterXML
                        Dim QueryDoc As New XmlDocument
                        QueryDoc.LoadXml(sXML)
                        oQueryMeasureStyleNodes = QueryDoc.SelectNodes("//QueryMeasuresStyles/QueryAxisMember/DisplayType")
                    Else
                        oQueryMeasureStyleNodes = IQueryTableStyle.QueryDocument.SelectNodes("//QueryMeasuresStyles/QueryAxisMember/DisplayType")
                    End If

                    ' Created before the count check, so later code gets an empty dictionary
                    ' rather than Nothing when no style nodes exist. It stays Nothing only if an
                    ' exception is thrown before this line, and then neither mini-graphs nor
                    ' auto-sizing run below.
                    aGMB_Settings = New Dictionary(Of String, IMiniGraphConfiguration)
                    If oQueryMeasureStyleNodes.Count > 0 Then

                        Dim mmg_type As MiniGraphType = 0

                        Dim content As String = Nothing

                        aGMB_Settings = New Dictionary(Of String, IMiniGraphConfiguration)

                        For Each x As XmlNode In oQueryMeasureStyleNodes
                            ' The MemberUniqueName sibling of each DisplayType gives the
                            ' dictionary key. A missing sibling, or a DisplayType with no child
                            ' text, throws on this line or the next few; the handler below logs it
                            ' and ends the loop, keeping the entries already added.
                            Dim path As String = x.ParentNode("MemberUniqueName").ChildNodes(0).Value
                            Dim y As XmlNode = x.ChildNodes(0)

                            If (String.IsNullOrEmpty(y.Value)) Then Continue For
                            ' The text is a base64-serialized configuration; empty values are
                            ' skipped before decoding is attempted.
                            Dim iMGC As IMiniGraphConfiguration = GarroTix.Orion.Poly.ObjectFromBase64(Of IMiniGraphConfiguration)(y.Value)

                            If iMGC IsNot Nothing Then
                                ' A configuration of type NONE with a version below 1 is never
                                ' added. The measures-axis check only decides between skipping at
                                ' once and falling through, and both leave the dictionary
                                ' unchanged.
                                If iMGC.MiniGraphType = MiniGraphType.NONE AndAlso iMGC.GetValue(Of Integer)("version") < 1 Then
                                    If (QueryTableResult.MeasuresAxisPosition = 1) Then
                                        Continue For
                                    End If
                                Else
                                    content = iMGC.SavedGraph
                                    mmg_type = iMGC.MiniGraphType
                                    Try
                                        ' The first configuration for a member wins; later nodes
                                        ' with the same unique name are ignored.
                                        If (Not aGMB_Settings.ContainsKey(path)) Then
                                            aGMB_Settings.Add(path, iMGC)
                                        End If
                                    Catch ex As Exception
                                        Ostalo.E(ex)
                                    End Try
                                End If
                            End If

                        Next

                    End If

                Catch ex As Exception
                    Ostalo.E(ex)
                End Try
            Catch ex As Exception
                Ostalo.E(ex)
            End Try

            SetTableExtendedTableProperties()
            SetTableExtendedTableProperties_Initialize()

            ' Turns the ticks spent so far into seconds. The next line sets aGMB to the current
            ' ticks minus that span, so the final subtraction counts only the time outside the
            ' base call. For example, 0.5 s of preparation, 2 s in the base call and 0.3 s
            ' afterwards record 0.8 s.
            aGMB = (Now.Ticks - aGMB) / (10 ^ 7)
            MyBase.DisplayCellSet(IsInternalQuery)
            aGMB = Now.Ticks - aGMB * (10 ^ 7)

            ' For edition "DE" or version "2.0" the default mini-graph check is skipped and Ak is
            ' cleared instead.
            If Not (Me.CPEdition1 = "DE" OrElse Me.CPVersion1 = "2.0") Then
                MG_Check_If_Defaults_Set_On(aGMB_Settings)
            Else
                Me.Ak = ""
            End If

            ' Runs before the MeasureMap lookup below, so configurations are matched against the
            ' measures as enumerated after this call.
            EnumerateMeasures(False)

            If Not aGMB_Settings Is Nothing Then
                If aGMB_Settings.Count > 0 Then
                    Dim lst As New List(Of IMiniGraphConfiguration)
                    For Each kvp As KeyValuePair(Of String, IMiniGraphConfiguration) In aGMB_Settings
                        ' Only configurations whose member unique name is a key in MeasureMap are
                        ' applied, each tagged with that name under "measure". Filtering is turned
                        ' off whenever any style was read, even if none of them matches.
                        If MeasureMap.ContainsKey(kvp.Key) Then
                            kvp.Value.SetValue("measure", kvp.Key)
                            lst.Add(kvp.Value)
                        End If
                    Next
                    GridQueryControl.AllowFiltering = False
                    SetMiniGraph(lst, False)
                Else
                    ' With no styles the grid is auto-sized instead, with redraw paused; redraw is
                    ' switched back on at the end of the method.
                    GridQueryControl.Redraw = False
                    QueryTableResult.AutoSizeRandC(GridQueryControl)
                    ' The backing field is set directly to record that the first auto-size pass
                    ' has taken place.
                    bFirstPassAutoSizeGrid = True
                    SetTableExtendedTableProperties_SetFixColumnWidth(False)
                End If
            End If

            aGMB = (Now.Ticks - aGMB) / (10 ^ 7)
            QueryTableResult.DisplayTime_AddValue(aGMB)
            ' The value passed on is what the result reports as QueryDisplayTime after this run's
            ' seconds have been added, not this run's figure alone.
            SetDisplayTime(QueryTableResult.QueryDisplayTime)
            InfoPanel_Hide()
            GridQueryControl.Visible = True
            GridQueryControl.Redraw = True
            GridQueryControl.Refresh()
        End Sub


        ''' <summary>
        ''' Passes the display time to a QueryDesigner or QueryEditor found in the Tag of the
        ''' control three parents up. Any exception, such as a missing intermediate parent, is
        ''' swallowed and nothing is updated.
        ''' </summary>
        Private Sub SetDisplayTime(ByVal DisplayTime As Double)
            Try
                If (Not Me.Parent.Parent.Parent Is Nothing AndAlso TypeOf (Me.Parent.Parent.Parent.Tag) Is QueryDesigner) Then
                    Dim MyQueryDesigner As QueryDesigner = Me.Parent.Parent.Parent.Tag
                    MyQueryDesigner.QueryDisplayTime = DisplayTime
                End If
                If (Not Me.Parent.Parent.Parent Is Nothing AndAlso TypeOf (Me.Parent.Parent.Parent.Tag) Is QueryEditor) Then
                    Dim MyQueryDesigner As QueryEditor = Me.Parent.Parent.Parent.Tag
                    MyQueryDesigner.QueryDisplayTime = DisplayTime
                    ' For an editor, only the latest history entry receives the time, both through
                    ' its property and through SetHistoryDisplayTime; an empty history is left
                    ' untouched.
                    If MyQueryDesigner.QueryHistories.Count > 0 Then
                        Dim MyQueryHistory As QueryHistory = MyQueryDesigner.QueryHistories(MyQueryDesigner.QueryHistories.Count - 1)
                        MyQueryDesigner.QueryHistories(MyQueryDesigner.QueryHistories.Count - 1).QueryDisplayTime = DisplayTime
                        MyQueryDesigner.QueryHistories(MyQueryDesigner.QueryHistories.Count - 1).SetHistoryDisplayTime(DisplayTime)
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

    End Class


End Namespace
