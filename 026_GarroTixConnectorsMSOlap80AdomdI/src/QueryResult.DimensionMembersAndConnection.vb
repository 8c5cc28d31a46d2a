' Collects, from the current result's row or column axis, the members that belong to the same
' hierarchy as a given member. The hierarchy of each member is resolved through the selected
' cube's GetParentHeirarchyUniqueName. GetDimensionMembers checks every member,
' GetDimensionMembers_FastMethod finds the hierarchy's slot once and reads that slot from each
' position, and GetDimensionMembers_IfMoreThen2Stop stops after two matches.
' GetDimensionMembersMDX joins the matches into a set string. All of these read the shared
' mvarRowAxis, mvarColumnAxis and mvarSelectedCube fields, so those must be filled before they are
' called, while GetConnection builds an ADOMD connection from the selected cube's database
' settings and reports failures through an error-info argument.
Imports Microsoft.AnalysisServices

Partial Public Class QueryResult
    Inherits BaseObject
    Implements IDisposable
    Implements IQueryMeasures

#Region " PropertyChangedEventHandler "

    ''' <summary>
    ''' MySender and MyData are passed by reference, so a handler can replace the objects the raiser
    ''' holds; MyProperty carries one of the PropertyEnum values below, several of which share a
    ''' number.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByRef MySender As QueryResult, ByVal MyProperty As QueryResult.PropertyEnum, ByRef MyData As Object)

#End Region

    ''' <summary>
    ''' Returns an empty collection when the chosen axis is not set or the index is neither rows nor
    ''' columns. On columns every matching member of every position is added; on rows at most one
    ''' member per position is taken, because of the Exit For below.
    ''' </summary>
    Public Overridable Function GetDimensionMembers(ByRef MyAdomdMember As AdomdClient.Member, ByVal MyTableAxisIndex As TableAxisIndexEnum) As QueryAdomdCellMembers
        Dim mvarQueryAdomdCellMembers As New QueryAdomdCellMembers
        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.AxisIndexColumns
                If Not mvarColumnAxis Is Nothing Then
                    ' Resolved once, outside the loops. For example, with 4 column positions each
                    ' holding a Date and a Product member and a Product member passed in, the
                    ' result holds the 4 Product members in position order.
                    Dim mvarCurrentDimensionName = mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)
                    Dim MyColumnPosition As AdomdClient.Position
                    Dim MyAdomdColumnMember As AdomdClient.Member
                    For Each MyColumnPosition In mvarColumnAxis.Positions
                        For Each MyAdomdColumnMember In MyColumnPosition.Members
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdColumnMember).Equals(mvarCurrentDimensionName) Then
                                mvarQueryAdomdCellMembers.Add(MyAdomdColumnMember)
                            End If
                        Next
                    Next
                End If
            Case TableAxisIndexEnum.AxisIndexRows
                If Not mvarRowAxis Is Nothing Then
                    Dim mvarCurrentDimensionName = mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)
                    ' With a single hierarchy on the rows each position holds one member, so its
                    ' first member is taken without comparing hierarchy names, and
                    ' mvarCurrentDimensionName goes unused.
                    If mvarRowAxis.Set.Hierarchies.Count < 2 Then
                        For i = 0 To mvarRowAxis.Positions.Count - 1
                            mvarQueryAdomdCellMembers.Add(mvarRowAxis.Positions(i).Members(0))
                        Next
                    Else
                        Dim MyRowPosition As AdomdClient.Position
                        Dim MyAdomdRowMember As AdomdClient.Member
                        For Each MyRowPosition In mvarRowAxis.Positions
                            For Each MyAdomdRowMember In MyRowPosition.Members
                                If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdRowMember).Equals(mvarCurrentDimensionName) Then
                                    mvarQueryAdomdCellMembers.Add(MyAdomdRowMember)
                                    ' Stops scanning this position after the first match and moves
                                    ' on to the next position, so each row contributes at most one
                                    ' member.
                                    Exit For
                                End If
                            Next
                        Next
                    End If

                End If
            Case Else

        End Select
        Return mvarQueryAdomdCellMembers

    End Function
    ''' <summary>
    ''' Returns the same members with fewer comparisons by relying on every position listing its
    ''' members in the same hierarchy order as position 0: the matching slot is found there once and
    ''' then read from each position. Example: hierarchies Date and Product with a Product member
    ''' passed in give slot 1, so Members(1) of each position is collected.
    ''' </summary>
    Public Overridable Function GetDimensionMembers_FastMethod(ByRef MyAdomdMember As AdomdClient.Member, ByVal MyTableAxisIndex As TableAxisIndexEnum) As QueryAdomdCellMembers
        Dim mvarCurrentDimensionName = mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)
        ' Stays 0 when no hierarchy in position 0 matches, in which case the first hierarchy's
        ' members are returned.
        Dim mvarFoundMemberIndex As Integer = 0
        Dim mvarQueryAdomdCellMembers As New QueryAdomdCellMembers
        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.AxisIndexColumns
                If Not mvarColumnAxis Is Nothing Then
                    If mvarColumnAxis.Set.Hierarchies.Count < 2 Then
                        For i = 0 To mvarColumnAxis.Positions.Count - 1
                            mvarQueryAdomdCellMembers.Add(mvarColumnAxis.Positions(i).Members(0))
                        Next
                    Else
                        For i = 0 To mvarColumnAxis.Set.Hierarchies.Count - 1
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(mvarColumnAxis.Positions(0).Members(i)).Equals(mvarCurrentDimensionName) Then
                                mvarFoundMemberIndex = i
                                Exit For
                            End If
                        Next
                        For i = 0 To mvarColumnAxis.Positions.Count - 1
                            mvarQueryAdomdCellMembers.Add(mvarColumnAxis.Positions(i).Members(mvarFoundMemberIndex))
                        Next

                    End If

                End If
            Case TableAxisIndexEnum.AxisIndexRows
                If Not mvarRowAxis Is Nothing Then
                    If mvarRowAxis.Set.Hierarchies.Count < 2 Then
                        For i = 0 To mvarRowAxis.Positions.Count - 1
                            mvarQueryAdomdCellMembers.Add(mvarRowAxis.Positions(i).Members(0))
                        Next
                    Else
                        For i = 0 To mvarRowAxis.Set.Hierarchies.Count - 1
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(mvarRowAxis.Positions(0).Members(i)).Equals(mvarCurrentDimensionName) Then
                                mvarFoundMemberIndex = i
                                Exit For
                            End If
                        Next
                        For i = 0 To mvarRowAxis.Positions.Count - 1
                            mvarQueryAdomdCellMembers.Add(mvarRowAxis.Positions(i).Members(mvarFoundMemberIndex))
                        Next
                    End If

                End If
            Case Else

        End Select
        Return mvarQueryAdomdCellMembers
    End Function
    ''' <summary>
    ''' Scans like GetDimensionMembers but returns as soon as a second matching member has been
    ''' collected, so the result holds zero, one or two members, and a count of 2 shows that at
    ''' least two matching members exist on the axis.
    ''' </summary>
    Public Function GetDimensionMembers_IfMoreThen2Stop(ByRef MyAdomdMember As AdomdClient.Member, ByVal MyTableAxisIndex As TableAxisIndexEnum) As QueryAdomdCellMembers
        Dim mvarFoundMemberIndex As Integer = 0
        Dim mvarQueryAdomdCellMembers As New QueryAdomdCellMembers
        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.AxisIndexColumns
                If Not mvarColumnAxis Is Nothing Then
                    Dim MyColumnPosition As AdomdClient.Position
                    Dim MyAdomdColumnMember As AdomdClient.Member
                    For Each MyColumnPosition In mvarColumnAxis.Positions
                        For Each MyAdomdColumnMember In MyColumnPosition.Members

                            ' The passed member's hierarchy name is resolved again for every
                            ' member compared, not once before the loops.
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdColumnMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)) Then
                                mvarFoundMemberIndex = mvarFoundMemberIndex + 1
                                mvarQueryAdomdCellMembers.Add(MyAdomdColumnMember)
                                If mvarQueryAdomdCellMembers.Count > 1 Then
                                    Return mvarQueryAdomdCellMembers
                                End If
                            End If
                        Next
                    Next
                End If
            Case TableAxisIndexEnum.AxisIndexRows
                If Not mvarRowAxis Is Nothing Then
                    Dim MyRowPosition As AdomdClient.Position
                    Dim MyAdomdRowMember As AdomdClient.Member
                    For Each MyRowPosition In mvarRowAxis.Positions
                        For Each MyAdomdRowMember In MyRowPosition.Members
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdRowMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)) Then
                                mvarFoundMemberIndex = mvarFoundMemberIndex + 1
                                mvarQueryAdomdCellMembers.Add(MyAdomdRowMember)
                                If mvarQueryAdomdCellMembers.Count > 1 Then
                                    Return mvarQueryAdomdCellMembers
                                End If
                            End If
                        Next
                    Next
                End If
            Case Else

        End Select
        Return mvarQueryAdomdCellMembers
    End Function
    ''' <summary>
    ''' Returns Nothing when no cube is selected. Otherwise it builds a connection from the
    ''' database's ConnectionString, or from what SetCurrentDatabaseConnectString returns when that
    ''' string is empty, and opens it only when MyOpen is True. Errors are stored in MyErrorInfo,
    ''' not thrown, and because the connection is assigned first, a failure in Open still returns
    ''' the unopened connection object.
    ''' </summary>
    Public Function GetConnection(ByRef MyErrorInfo As ErrorInfo.VirtualErrorInfoBase, Optional ByVal MyOpen As Boolean = False) As AdomdClient.AdomdConnection
        GetConnection = Nothing
        If mvarSelectedCube Is Nothing Then
            Exit Function
        End If
        Try
            GetConnection = New AdomdClient.AdomdConnection
            If mvarSelectedCube.Database.ConnectionString = "" Then
                GetConnection.ConnectionString = mvarSelectedCube.Database.SetCurrentDatabaseConnectString()
            Else
                GetConnection.ConnectionString = mvarSelectedCube.Database.ConnectionString
            End If
            If MyOpen Then GetConnection.Open()
        Catch ex As AdomdClient.AdomdErrorResponseException
            Select Case ex.ErrorCode
                Case -2001073920
                    MyErrorInfo = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.OnlineAnalyticalProccessing, ErrorInfo.ErrorSeverityEnum.Harmful, ex, Me.GetType.Name)
                Case -2147217900
                    MyErrorInfo = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.OnlineAnalyticalProccessing, ErrorInfo.ErrorSeverityEnum.Harmful, ex, Me.GetType.Name)
                Case Else
                    MyErrorInfo = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.OnlineAnalyticalProccessing, ErrorInfo.ErrorSeverityEnum.Harmful, ex, Me.GetType.Name)
            End Select


        Catch Ex As Exception
            MyErrorInfo = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.OnlineAnalyticalProccessing, ErrorInfo.ErrorSeverityEnum.Harmful, 1000, Ex.Message, Me.GetType.Name, "CubePlayer")
        End Try
    End Function

    Public Property CPAsynQuery() As Server.CPAsynQuery
        Get
            Return mvarCPAsynQuery
        End Get
        Set(ByVal value As Server.CPAsynQuery)
            mvarCPAsynQuery = value
        End Set
    End Property
    ''' <summary>
    ''' The object is created on first read, and the same instance is returned afterwards, so this
    ''' property never yields Nothing and changes made through it persist.
    ''' </summary>
    Public ReadOnly Property CPTableMemberProperties() As CPTableMemberProperties
        Get
            If mvarCPTableMemberProperties Is Nothing Then
                mvarCPTableMemberProperties = New CPTableMemberProperties
            End If
            Return mvarCPTableMemberProperties
        End Get
    End Property

    ''' <summary>
    ''' The aliases below share numbers with the main values, so a comparison or Select Case cannot
    ''' tell, for example, Run from PrepareCompleted, and ToString of such a value may give any name
    ''' that shares it.
    ''' </summary>
    Enum PropertyEnum
        PrepareStarted = 1
        PrepareStopped
        PrepareFailed
        PrepareCompleted
        ''' <summary>
        ''' Numbering continues here. The Display values run from 5 to 8, and
        ''' the DataArray values run from 9 to 12.
        ''' </summary>
        DisplayStarted
        DisplayStopped
        DisplayFailed
        DisplayCompleted
        DataArrayStarted
        DataArrayStopped
        DataArrayCompleted
        DataArrayFailed

        ' Names the grid builders raise for the same steps.
        Reset = PrepareStarted
        dmPreparing = PrepareStarted
        Run = PrepareCompleted
        dmCompleted = PrepareCompleted
        LastError = PrepareFailed
        dmError = PrepareFailed
        ' Changes the upper parts raise that had no value here; each gets its own.
        Grid = 13
        HitTestChanged = 14
        DisplayOptionsChanged = 15
        CopyObjectInfo = 16
        ' Names the upper parts use for the same values.
        State_Error = PrepareFailed
        Error_LastError = PrepareFailed
        ErrorShow = PrepareFailed
        ErrorReceived = PrepareFailed
        ErrorInfo = PrepareFailed
        State_Ready = PrepareCompleted
        CellSetComplete = PrepareCompleted
        Results_Displayed = DisplayCompleted
        BeforeGridPrepare = PrepareStarted
        Refresh = PrepareStarted
        BeforeDraw = DisplayStarted
    End Enum


    ''' <summary>
    ''' Gathers matching members on either axis with a full scan and no per-position limit, then
    ''' joins their unique names with ",|" between them and wraps the result in "{|" and "|}".
    ''' Example: unique names A and B give "{|A,|B|}"; no match, no axis or an undefined index give
    ''' an empty string.
    ''' </summary>
    Public Overridable Function GetDimensionMembersMDX(ByRef MyAdomdMember As AdomdClient.Member, ByVal MyTableAxisIndex As TableAxisIndexEnum) As String
        GetDimensionMembersMDX = ""
        Dim mvarQueryAdomdCellMembers As New QueryAdomdCellMembers

        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.AxisIndexRows
                If Not mvarRowAxis Is Nothing Then
                    Dim MyRowPosition As AdomdClient.Position
                    Dim MyAdomdColumnMember As AdomdClient.Member
                    For Each MyRowPosition In mvarRowAxis.Positions
                        For Each MyAdomdColumnMember In MyRowPosition.Members
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdColumnMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)) Then
                                mvarQueryAdomdCellMembers.Add(MyAdomdColumnMember)
                            End If
                        Next
                    Next
                End If
            Case TableAxisIndexEnum.AxisIndexColumns
                If Not mvarColumnAxis Is Nothing Then
                    Dim MyColumnPosition As AdomdClient.Position
                    Dim MyAdomdRowMember As AdomdClient.Member
                    For Each MyColumnPosition In mvarColumnAxis.Positions
                        For Each MyAdomdRowMember In MyColumnPosition.Members
                            If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdRowMember).Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMember)) Then
                                mvarQueryAdomdCellMembers.Add(MyAdomdRowMember)
                            End If
                        Next
                    Next
                End If
            Case Else

        End Select
        If mvarQueryAdomdCellMembers.Count > 0 Then
            For Each MyMember As AdomdClient.Member In mvarQueryAdomdCellMembers
                ' A separator is added only once the string is non-empty, so none comes before the
                ' first name.
                If Not GetDimensionMembersMDX = "" Then GetDimensionMembersMDX = GetDimensionMembersMDX & ",|"
                GetDimensionMembersMDX = GetDimensionMembersMDX & MyMember.UniqueName
            Next
        End If
        If Not GetDimensionMembersMDX = "" Then
            GetDimensionMembersMDX = "{|" & GetDimensionMembersMDX & "|}"
        End If
    End Function

End Class
