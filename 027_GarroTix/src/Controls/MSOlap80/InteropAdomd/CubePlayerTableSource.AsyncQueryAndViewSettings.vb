' Runs a cube query in the background and renders its result in the grid. ExecuteQueryInNewThread
' may first switch to the cube named in the FROM clause. It then replaces the shared query object,
' which can be seeded with a cellset saved in the query document, and starts it. When the query
' raises ExecuteComplete, the handler hands the cellset to OnExecutionCompleted on the control's
' thread through BeginInvoke and waits for it, then sets up filtering, autosizing and the display
' time. CancelQuery, the busy-header click and the ExecuteCancelled handler all clear
' SHTitle.ShowBusy and raise CancelQuery notifications. The remaining members are field-backed
' display options and a zero-padding helper for subtotal keys.
#If TARGET_DB <> "SQL2000" Then

Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.AdomdConstants
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Base
Imports GarroTix.Connectors.Constants
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Preview
Imports GarroTix.Orion.Utility
Imports GarroTix.MiniGraph

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region "Public IQueryTableStyle Implementation"


#End Region

#Region "Merenje vremena"


#End Region

#Region "IQueryTableStyle Implementation"

#Region "Private variables"



    
#End Region

#Region "IQueryTableStyle implementation"

#Region " Execute Query in Separate Thread "

    ''' <summary>
    ''' Prepares and starts one execution in this order: clear the grid, re-seat the grid control,
    ''' maybe change the cube, build a new query object, maybe seed its cellset, then call
    ''' ExecuteQuery. Any exception is passed to Ostalo.E, not thrown to the caller.
    ''' </summary>
    Private Sub ExecuteQueryInNewThread()
        Try
            GridHelperClass.ClearGrid(GridQueryResults)
            ' Removing and adding the same control puts it last in the Controls collection, which
            ' changes its z-order and docking order among the siblings.
            Me.Controls.Remove(GridQueryControl)
            Me.Controls.Add(GridQueryControl)

            Dim ViewError As VirtualErrorInfoBase = Nothing
            If QueryTableResult.FromClause <> "" Then
                Dim fFrom As Boolean = False
                ' fFrom is set when the FROM clause is itself a subselect; the cube name is then
                ' taken from the text after its last FROM.
                If QueryTableResult.FromClause.ToUpper.Contains("SELECT") AndAlso _
                   QueryTableResult.FromClause.ToUpper.Contains("FROM") Then
                    fFrom = True
                End If
                ' The match is case-insensitive, so a clause that just names the current cube
                ' keeps the cube unchanged.
                If Not QueryTableResult.FromClause.ToUpper.Equals(mvarCurrentCube.Name.ToUpper) Then
                    'If the Cube name has some strage symbols 
                    'we replace this with "" to be general
                    Try
                        Dim HH As String = ""
                        Dim GG As String = ""
                        If fFrom Then
                            ' Example: "SELECT {...} ON 0 FROM [Sales])" is upper-cased and split
                            ' on "FROM", giving " [SALES])" as the last part. Removing brackets
                            ' and ")" and trimming yields "SALES".
                            Dim A() As String = Split(QueryTableResult.FromClause.ToUpper, "FROM")
                            If A.Length > 0 Then
                                HH = A(A.Length - 1).Trim
                                HH = Replace(HH, "[", "")
                                HH = Replace(HH, "]", "")
                                HH = HH.Replace(")", "")
                                HH = HH.Trim
                            End If
                        Else
                            ' Without a subselect the whole clause is used as the cube name as it
                            ' stands, with no upper-casing or bracket removal.
                            HH = QueryTableResult.FromClause
                        End If
                        ' Looks up a cube of that name on the same server and database. If it
                        ' returns Nothing, or anything in this block throws, the empty Catch keeps
                        ' the current cube.
                        Dim NewCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = mvarCurrentCube.Client.Cube(mvarCurrentCube.Server.NetworkName, _
                                        mvarCurrentCube.Database.Name, HH, ViewError, True, Nothing)
                        If Not NewCube Is Nothing Then
                            QueryTableResult.ChangeCube(NewCube)
                        End If
                    
                    Catch ex As Exception

                    End Try
                End If
            End If


            ' The connection is never assigned here, so ExecuteQuery always receives Nothing.
            Dim MyConnection As AdomdConnection = Nothing
            'We can use global cpasync query for this or new one
            If Not CPAsynQuery Is Nothing Then
                CPAsynQuery.Dispose()
                CPAsynQuery = New CPAsynQuery(mvarCurrentCube) 'Update Query for the new design
            Else
                CPAsynQuery = New CPAsynQuery(mvarCurrentCube) 'Update Query for the new design
            End If

            ' The result object and the control share this query object; the MDX comes from
            ' QueryTableResult.SourceMdx.
            QueryTableResult.CPAsynQuery = CPAsynQuery
            CPAsynQuery.MdxCommand = QueryTableResult.SourceMdx
            CPAsynQuery.ExecuteInNewThread = True

            'Here Try to load Cellset from IQueryMdxResults
            If Not mvarIQueryTableStyle.QueryDocument Is Nothing Then
                Try
                    Dim ResultsNode As System.Xml.XmlNode = mvarIQueryTableStyle.QueryDocument.SelectSingleNode("//CPR/Result")
                    If Not (ResultsNode Is Nothing) Then
                        Dim MyStream As New IO.MemoryStream(System.Convert.FromBase64String(CStr(ResultsNode.ChildNodes(0).Value)))
                        Dim xmlDoc As New System.Xml.XmlDocument
                        ' With XmlResolver set to Nothing, the loaded XML cannot pull in external
                        ' entities or DTDs.
                        xmlDoc.XmlResolver = Nothing
                        xmlDoc.Load(MyStream)
                        Dim xmlRd As New System.Xml.XmlNodeReader(xmlDoc)
                        CPAsynQuery.Cellset = Microsoft.AnalysisServices.AdomdClient.CellSet.LoadXml(CType(xmlRd, System.Xml.XmlReader))
                    End If
                Catch ExLoadFromStream As Exception
                    GarroTix.Utility.Ostalo.E(ExLoadFromStream)
                End Try
            End If

            CPAsynQuery.ExecuteQuery(MyConnection)
            System.Threading.Thread.Sleep(200)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

#End Region

#Region "Cancel Statment"
#Region "Query Progress"

    ''' <summary>
    ''' Reports the title's busy state only for MSAS2005 cubes. The CP server types return False,
    ''' and the empty MSAS2000 case falls out of the Select, so the Get returns the Boolean default
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsQuery2005Busy() As Boolean
        Get
            If QueryTableResult Is Nothing Then Return False
            Select Case mvarCurrentCube.ServerType
                Case OlapServerType.CPAdomdServer, OlapServerType.CPAdomdServerLocal, _
                     OlapServerType.CPAdomdServerXmla, OlapServerType.CPAdomdServerHttp
                    Return False
                Case OlapServerType.MSAS2005
                    Return SHTitle.ShowBusy
                Case OlapServerType.MSAS2000
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The mirror of IsQuery2005Busy: the title's busy state counts only for the four CP server
    ''' types, and every other type yields False.
    ''' </summary>
    Public ReadOnly Property IsQuery2000Busy() As Boolean
        Get
            If QueryTableResult Is Nothing OrElse mvarCurrentCube Is Nothing Then Return False
            Select Case mvarCurrentCube.ServerType
                Case OlapServerType.CPAdomdServer, OlapServerType.CPAdomdServerLocal, _
                     OlapServerType.CPAdomdServerXmla, OlapServerType.CPAdomdServerHttp
                    Return SHTitle.ShowBusy
                Case OlapServerType.MSAS2005
                    Return False
                Case OlapServerType.MSAS2000
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' If the control's Tag is a dashboard data source, only its caption is refreshed. Otherwise a
    ''' "YES" value of DoWeHaveNotes (any case) shows image 119 at the left of the title, and any
    ''' other value clears it. Errors are ignored.
    ''' </summary>
    Public Sub CheckForNotes()
        Try
            If TypeOf Me.Tag Is CubePlayerDashboardDataSource Then
                Dim MyDataSource As CubePlayerDashboardDataSource = CType(Me.Tag, CubePlayerDashboardDataSource)
                MyDataSource.SetCaption()
            Else
                If Not IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") Is Nothing AndAlso _
                   IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes").ToUpper = "YES" Then
                    Me.SHTitle.ImageList = ImageList16
                    Me.SHTitle.Image = ImageList16.Images(119)
                    Me.SHTitle.ImagePositionLeft = True
                    Me.Refresh()
                Else
                    Me.SHTitle.ImageList = Nothing
                    Me.SHTitle.Image = Nothing
                    Me.SHTitle.ImagePositionLeft = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The busy indicator is cleared first, even when there is nothing to cancel. After that, only
    ''' a busy query is disposed, between the BeforeCancelQuery and CancelQuery notifications.
    ''' </summary>
    Public Sub CancelQuery()
        Try
            SHTitle.ShowBusy = False
            If mvarCPAsynQuery Is Nothing Then Return
            If Not mvarCPAsynQuery.IsBusy Then Return
            
            OnPropertyChanged(PropertyEnum.BeforeCancelQuery, Nothing)
            Try
                mvarCPAsynQuery.Dispose()
                ' Assigning Nothing to the WithEvents field also unhooks its handlers, so a late
                ' ExecuteComplete from the disposed object no longer reaches this control.
                mvarCPAsynQuery = Nothing
            Catch ex As Exception
            End Try
            OnPropertyChanged(PropertyEnum.CancelQuery, Nothing)
            InfoPanel_Show(My.Resources.CubePlayerLocalization.Z0016_EXECUTION_CANCELED & ".")
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Overrides Sub OnBusyClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs)
        CancelQuery()
    End Sub


    ''' <summary>
    ''' Raised by the query object itself when it cancels; it clears the busy state, notifies and
    ''' shows the same message as CancelQuery.
    ''' </summary>
    Private Sub mvarCPAsynQuery_ExecuteCancelled(ByRef MyCPAsynQuery As CPAsynQuery) Handles mvarCPAsynQuery.ExecuteCancelled
        SHTitle.ShowBusy = False
        PropertyCallChanged(CubePlayerBaseSource.PropertyEnum.CancelQuery, Nothing)
        InfoPanel_Show(My.Resources.CubePlayerLocalization.Z0016_EXECUTION_CANCELED & ".")
    End Sub

#End Region

    ''' <summary>
    ''' Holds the outcome of the last completion. It is set to False before the display callback is
    ''' invoked and read afterwards to choose between showing the grid and the empty-cellset
    ''' message.
    ''' </summary>
    Public ReadOnly Property IsDisplayAvailable() As Boolean
        Get
            Return mvarIsDisplayAvailable
        End Get
    End Property


    ''' <summary>
    ''' After each displayed result, this is filled from the AkString of the hosting QueryEditor,
    ''' QueryDesigner or dashboard panel.
    ''' </summary>
    Public Property IsAk() As String
        Get
            Return Ak
        End Get
        Set(ByVal value As String)
            Ak = value
        End Set
    End Property

    Public Property IsSubTotalsAtTop() As Boolean
        Get
            Return bIsSubTotalsAtTop
        End Get
        Set(ByVal value As Boolean)
            bIsSubTotalsAtTop = value
        End Set
    End Property


    Public Property IsMemberPropertyInToolTipAlways() As Boolean
        Get
            Return bIsMemberPropertyInToolTipAlways
        End Get
        Set(ByVal value As Boolean)
            bIsMemberPropertyInToolTipAlways = value
        End Set
    End Property

    Public Property IsNonFormatedValue() As Boolean
        Get
            Return bIsNonFormatedValue
        End Get
        Set(ByVal Value As Boolean)
            bIsNonFormatedValue = Value
        End Set
    End Property

    Public Property IsCPNonFormatedValue() As Boolean
        Get
            Return bIsCPNonFormatedValue
        End Get
        Set(ByVal Value As Boolean)
            bIsCPNonFormatedValue = Value
        End Set
    End Property

    Public Property IsFormatShortNoZeros() As Boolean
        Get
            Return bIsFormatShortNoZeros
        End Get
        Set(ByVal Value As Boolean)
            bIsFormatShortNoZeros = Value
        End Set
    End Property

    Public Property IsFormatShort() As Boolean
        Get
            Return bIsFormatShort
        End Get
        Set(ByVal Value As Boolean)
            bIsFormatShort = Value
        End Set
    End Property

#Region "Showing Result"
    'PRIVATE FUNCTIONS
    Private Sub mvarCPAsynQuery_ExecuteComplete(ByRef MyCPAsynQuery As CPAsynQuery) Handles mvarCPAsynQuery.ExecuteComplete
        ' Start ticks are taken here, so the measured time covers the UI callback and all grid
        ' setup below. A missing or disposed query object is ignored, so a query disposed by
        ' CancelQuery shows nothing.
        SHTitle.ShowBusy = False
        Dim s As Double
        s = 0

        s = CDbl(Now.Ticks)
        Try
            If MyCPAsynQuery Is Nothing Then Exit Sub
            If MyCPAsynQuery.IsDisposed Then Exit Sub
            If MyCPAsynQuery.IsCancelled Then
                OnPropertyChanged(PropertyEnum.CancelQuery, Nothing)
            Else
                mvarIsDisplayAvailable = False
                ' BeginInvoke runs OnExecutionCompleted on the control's thread with the cellset,
                ' the last error and the internal-query flag. Meanwhile filtering and the grid are
                ' switched off and FilterBlockChange is raised.
                Dim X1 As IAsyncResult = BeginInvoke(New GUICellSet(AddressOf OnExecutionCompleted), _
                                            New Object() {MyCPAsynQuery.Cellset, MyCPAsynQuery.LastError, MyCPAsynQuery.IsInternalQuery})

                Dim fAllowFiltering As Boolean = GridQueryControl.AllowFiltering
                FilterBlockChange = True
                GridQueryControl.AllowFiltering = False 'gojadi toa vo callback

                GridQueryControl.Enabled = False
                ' Pumps messages, then blocks on the wait handle with no timeout (-1) until the
                ' invoked display call has finished.
                Do Until X1.IsCompleted
                    Application.DoEvents()
                    'Starts to wait for the completion of the BeginInvoke method's asynchronous call.
                    X1.AsyncWaitHandle.WaitOne(-1, False)
                Loop
                ' The filtering setting saved before the callback is restored only after the
                ' callback has finished.
                GridQueryControl.AllowFiltering = fAllowFiltering
                GridQueryControl.Enabled = True
                FilterBlockChange = False
                If mvarIsDisplayAvailable Then
                    ' The Ak source depends on the type of ParentForm.Tag. For a dashboard, the
                    ' Tag of the control five parents up is cast to QueryDashBoardPanel. A failed
                    ' cast goes to the outer Catch and skips the rest of the display.
                    If Not Me.ParentForm Is Nothing AndAlso Not Me.ParentForm.Tag Is Nothing Then
                        If TypeOf Me.ParentForm.Tag Is QueryEditor Then
                            Dim EE As QueryEditor = CType(Me.ParentForm.Tag, QueryEditor)
                            IsAk = EE.AkString
                        ElseIf TypeOf Me.ParentForm.Tag Is QueryDesigner Then
                            Dim EE As QueryDesigner = CType(Me.ParentForm.Tag, QueryDesigner)
                            IsAk = EE.AkString
                        ElseIf TypeOf Me.ParentForm.Tag Is QueryDashBoard Then
                            Dim EE As QueryDashBoard = CType(Me.ParentForm.Tag, QueryDashBoard)

                            Dim sAk As String = ""
                            If Not Me.Parent Is Nothing Then
                                If Not Me.Parent.Parent Is Nothing Then
                                    If Not Me.Parent.Parent.Parent Is Nothing Then
                                        If Not Me.Parent.Parent.Parent.Parent Is Nothing AndAlso _
                                            Not Me.Parent.Parent.Parent.Parent.Parent Is Nothing AndAlso _
                                            Not Me.Parent.Parent.Parent.Parent.Parent.Tag Is Nothing Then
                                            Dim qdbp As QueryDashBoardPanel = CType(Me.Parent.Parent.Parent.Parent.Parent.Tag, QueryDashBoardPanel)
                                            IsAk = qdbp.AkString
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    SetTableExtendedTableProperties()

                    ' If QueryTableResult is Nothing after the cellset is drawn, the info panel is
                    ' cleared and the handler returns without recording a display time.
                    DisplayCellSet(MyCPAsynQuery.IsInternalQuery)

                    If QueryTableResult Is Nothing Then
                        InfoPanel_Show("")
                        Exit Sub
                    End If

                    '' Autosize na Rows koga se vo Minigraph Mode
                    If Not MiniGraph.Active Then
                        GridQueryControl.Redraw = False
                        If Not bFirstPassAutoSizeGrid Then
                            QueryTableResult.AutoSizeRandC(GridQueryControl)
                            bFirstPassAutoSizeGrid = False
                        End If
                        If QueryTableResult IsNot Nothing Then
                            If QueryTableResult.ResultsMode <> GridResultsModeEnum.MiniGraph Then
                                If QueryTableResult.MeasuresAxisPosition = 0 Then
                                    GridQueryControl.AllowFiltering = True
                                Else
                                    GridQueryControl.AllowFiltering = False
                                End If
                            Else
                                GridQueryControl.AllowFiltering = False
                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        ' Turn of Filtering
                        Dim MiniGraphMode As Boolean = True
                        ' MiniGraphMode stays True only if no measure has a MiniGraphType other
                        ' than None, and measures without Display are skipped. For example, if the
                        ' second of three measures has a minigraph type, filtering is turned off.
                        For Each QM As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not QM.Display Is Nothing Then
                                If QM.Display.MiniGraphType <> MiniGraphType.None Then
                                    MiniGraphMode = False
                                    Exit For
                                End If
                            End If
                        Next
                        If MiniGraphMode Then
                            GridQueryControl.AllowFiltering = True
                            GridQueryControl.Redraw = False
                            If Not bFirstPassAutoSizeGrid Then
                                If Not bAutosizeRowForceSkip Then
                                    ' Rows are autosized only when the grid has fewer rows than
                                    ' AutoSizeRowTreshold and bAutosizeRowForceSkip is not set.
                                    If GridQueryControl.Rows.Count < AutoSizeRowTreshold Then
                                        GridQueryControl.AutoSizeRows()
                                    End If
                                End If
                                bFirstPassAutoSizeGrid = False
                            End If
                            GridQueryControl.Redraw = True
                        Else
                            GridQueryControl.AllowFiltering = False
                        End If
                    End If
                    ' Column widths are fixed after any autosizing, and drawing resumes once the
                    ' grid is complete.
                    SetTableExtendedTableProperties_SetFixColumnWidth(False)
                    InfoPanel_Hide()
                    GridQueryControl.Redraw = True
                Else
                    InfoPanel_Show(My.Resources.CubePlayerLocalization.Z0016_EMPTY_CELLSET)
                End If

#If TARGET_DB <> "SQL2000" Then
                ' Runs for both displayed and empty results. Clearing the control's cellset and
                ' the query's Cellset, then forcing a collection and waiting for finalizers,
                ' leaves no reference to the cellset after rendering.
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.ClearedAfterExecution = True
                    Me.CellSet(False, Nothing, -1) = Nothing
                    CPAsynQuery.Cellset = Nothing '' Sa ova go voedof reference countot
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                End If
#End If
            End If


            ' Ticks are 100 ns units; for example, a difference of 15,000,000 ticks divided by
            ' TicksPerSecond (10,000,000) stores 1.5 seconds.
            s = (CDbl(Now.Ticks) - s) / TimeSpan.TicksPerSecond
            QueryTableResult.DisplayTime_SetValue(s)
            SetDisplayTime(QueryTableResult.QueryDisplayTime)

        Catch ex As Exception
            ' Errors in completion go to Orion.Utility.E, unlike ExecuteQueryInNewThread, which
            ' uses Ostalo.E.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no measure has a minigraph type. Measures without Display count as none,
    ''' and an empty collection gives True. The check is the same as the inline loop in the
    ''' completion handler.
    ''' </summary>
    Private Function MiniGraph_CheckIfAllNumberic(ByVal qms As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures) As Boolean
        Dim MiniGraphMode As Boolean = True
        For Each QM As QueryMeasure In qms
            If Not QM.Display Is Nothing Then
                If QM.Display.MiniGraphType <> MiniGraphType.None Then
                    MiniGraphMode = False
                    Exit For
                End If
            End If
        Next
        Return MiniGraphMode
    End Function

#End Region


#End Region


#End Region

#Region "Public IQueryTableStyle Implementation"

    Private Property DoIHaveSubTGrouping() As Boolean
        Get
            Return bDoIHaveSubTGrouping
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveSubTGrouping = value
        End Set
    End Property

    Private Property SubTGroupingColumn() As Integer
        Get
            Return iSubTGroupingColumn
        End Get
        Set(ByVal value As Integer)
            iSubTGroupingColumn = value
        End Set
    End Property

    Private Property DoIHaveSubtotalsColumnsType() As Boolean
        Get
            Return bDoIHaveSubTColumnsType
        End Get
        Set(ByVal value As Boolean)
            bDoIHaveSubTColumnsType = value
        End Set
    End Property

    Private Property SubTColumnsTypeNumber() As Integer
        Get
            Return iSubTColumnsTypeNumber
        End Get
        Set(ByVal value As Integer)
            iSubTColumnsTypeNumber = value
        End Set
    End Property

    Private Sub SubTColTypesAdd(ByVal Kkey As String, ByVal Vvalue As String)
        Dim S As String = ""

    End Sub

    Private Sub SubTColTypesRemove(ByVal Kkey As String, ByVal Vvalue As String)
        Dim S As String = ""

    End Sub

    Private Sub SubTColTypesClear(ByVal Kkey As String, ByVal Vvalue As String)
        Dim S As String = ""

    End Sub

    ''' <summary>
    ''' Gives the zeros that pad jj to five digits for 0 to 9999: 7 gets "0000" (00007), 250 gets
    ''' "00" (00250) and 1234 gets "0" (01234). Values of 10000 or more still get one "0", and
    ''' negative values fall into the first branch and get "0000".
    ''' </summary>
    Public Function SubTReturnPrefix(ByVal jj As Integer) As String
        Dim SS As String = ""
        If jj < 10 Then
            SS = "0000"
        ElseIf jj < 100 Then
            SS = "000"
        ElseIf jj < 1000 Then
            SS = "00"
        Else
            SS = "0"
        End If
        Return SS
    End Function


#End Region

End Class
End Namespace


#End If
