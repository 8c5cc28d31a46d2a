' Reads measure metadata and runs small MDX queries against the cube whose name is this object's
' Name. Two lookups walk the ADOMD measure collection of the open connection and return a property
' of matching measures. One takes a single unique name and the other a " || "-separated list. Two
' query builders assemble MDX text, run it through ExecuteCellSet, and turn the first cell or the
' first axis member into a format string or a new Member. The private execute methods create a
' command on a data service, run it as a cellset and record start, end and elapsed time in the
' shared mvarQuery fields. Failures in the lookups and the format query are shown in a message box
' and become Nothing or an empty string.
Option Explicit On
Option Strict On

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports ADOX = Microsoft.AnalysisServices
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient

Imports System.Security
Imports System.Globalization

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

    ''' <summary>
    ''' Returns one entry per scanned name, each followed by " || ". An entry holds the property at
    ''' index 20 of the matching measure, or "€€" when no measure matches, the property is Nothing
    ''' or the scan raises an error. Nothing is returned when there is no connection, no cubes, no
    ''' cube with this Name or no measure collection.
    ''' </summary>
    Public Function MeasureAboutFromUniqueName_CellSetStart_String_Multiple_2005(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As String

        Dim MyPosName As String = ""
        Dim MyPosName2 As String = ""
        Dim ret As String = ""
        Dim split_vision() As String

        ' Example: "[Measures].[A] || [Measures].[B] || " splits into "[Measures].[A]",
        ' "[Measures].[B]" and an empty last piece.
        split_vision = Split(MemberUniqueName, " || ")

        Dim MyOlapConnection As ADOMD.AdomdConnection = GetOlapConnection()

        If MyOlapConnection Is Nothing Then

            Return Nothing

        ElseIf MyOlapConnection.Cubes Is Nothing Then

            Return Nothing

        ElseIf MyOlapConnection.Cubes.Count <= 0 Then

            Return Nothing

        Else

            ' Find returns Nothing for an unknown cube name, which leads to the Nothing result
            ' below instead of an exception.
            Dim MyCube As ADOMD.CubeDef = MyOlapConnection.Cubes.Find(Name)

            If Not MyCube Is Nothing Then

                If MyCube.Measures Is Nothing Then
                    Return Nothing
                Else
                    Dim MyMeasures As ADOMD.MeasureCollection = MyCube.Measures

                    Dim Found As Boolean = False

                    ' The loop stops before the last piece, so the empty tail left by a trailing
                    ' separator is not looked up. With the example above two names are scanned,
                    ' and the result looks like "x || €€ || ".
                    For i As Integer = 0 To split_vision.Length - 2
                        Try
                            ' A new enumerator per name restarts the scan from the first measure,
                            ' since one that has already reached the end cannot be rewound.
                            Dim myEnum As ADOMD.MeasureCollection.Enumerator = MyMeasures.GetEnumerator

                            Dim myMeasure As ADOMD.Measure

                            While myEnum.MoveNext

                                myMeasure = myEnum.Current

                                If myMeasure.UniqueName = split_vision(i) Then

                                    If Not myMeasure.Properties(20).Value Is Nothing Then
                                        MyPosName = myMeasure.Properties(20).Value.ToString()
                                    Else
                                        MyPosName = "€€"
                                    End If

                                    MyPosName2 &= MyPosName & " || "
                                    Found = True
                                    Exit While
                                End If
                            End While

                            ' Found is cleared after a hit so the next name starts unmatched, and
                            ' a miss appends the placeholder so output entries stay aligned with
                            ' input names.
                            If Found = False Then
                                MyPosName2 += "€€ || "
                            Else
                                Found = False
                            End If

                        Catch ex As Exception
                            MessageBox.Show("Mjere About - Step 1" & Chr(13) & Chr(10) & ex.Message, _
                                "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Appending the placeholder here keeps the entry count equal to the
                            ' number of scanned names even when one scan fails.
                            MyPosName2 += "€€ || "
                        End Try
                    Next

                    MyMeasures = Nothing

                    Return MyPosName2

                End If
            Else
                Return Nothing
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the property at index 12 of the measure whose unique name matches exactly, or ""
    ''' when that property is Nothing. A lookup is made only when QWMExpression is empty; otherwise
    ''' "" is returned without touching the server. Any exception is shown in a message box and
    ''' yields Nothing.
    ''' </summary>
    Public Function MeasureAboutFromUniqueName_CellSetStart_String(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As String

        Dim MyPosName As String
        If Not QWMExpression = "" Then
            MyPosName = ""
        Else
            Dim MyPosName2 As String = ""
            Try

                Dim ret As String = ""

                If Me Is Nothing Then
                    Return Nothing
                End If

                Dim MyOlapConnection As ADOMD.AdomdConnection = GetOlapConnection()

                If MyOlapConnection Is Nothing Then

                    Return Nothing

                ElseIf MyOlapConnection.Cubes Is Nothing Then

                    Return Nothing

                ElseIf MyOlapConnection.Cubes.Count <= 0 Then

                    Return Nothing

                Else


                    ' Unlike Find, Item raises an error for an unknown cube name, and the Catch
                    ' below turns that into a message and Nothing.
                    Dim MyCube As ADOMD.CubeDef = MyOlapConnection.Cubes.Item(Name)

                    If Not MyCube Is Nothing Then

                        If MyCube.Measures Is Nothing Then
                            Return Nothing
                        Else
                            Dim MyMeasures As ADOMD.MeasureCollection = MyCube.Measures

                            Dim myEnum As ADOMD.MeasureCollection.Enumerator = MyMeasures.GetEnumerator
                            Dim myMeasure As ADOMD.Measure


                            While myEnum.MoveNext
                                myMeasure = myEnum.Current

                                If myMeasure.UniqueName = MemberUniqueName Then
                                    ' Both branches read the same property index, so the server
                                    ' type does not change the result.
                                    If ServerType = OlapServerType.MSOLAPServer_2000 Then

                                        If Not myMeasure.Properties(12).Value Is Nothing Then
                                            MyPosName2 = myMeasure.Properties(12).Value.ToString()
                                        Else
                                            MyPosName2 = ""
                                        End If

                                    Else

                                        If Not myMeasure.Properties(12).Value Is Nothing Then
                                            MyPosName2 = myMeasure.Properties(12).Value.ToString()
                                        Else
                                            MyPosName2 = ""
                                        End If

                                    End If
                                    MyMeasures = Nothing

                                    Return MyPosName2
                                End If
                            End While
                        End If
                    End If

                    ' Reached when the cube is missing or no measure's unique name equals
                    ' MemberUniqueName.
                    Return Nothing

                End If

            Catch ex As Exception
                MessageBox.Show("Mjere About - Step 1" & Chr(13) & Chr(10) & ex.Message, _
                    "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End If

        Return MyPosName
    End Function

    ''' <summary>
    ''' Queries one cell for the given member, optionally after a WITH block, and requests the cell
    ''' properties VALUE, FORMATTED_VALUE, FORMAT_STRING, FORE_COLOR and BACK_COLOR. The cell
    ''' property at index 3 of the first cell is passed through ProvjeriFormat. Errors while
    ''' building or running the query are shown in a message box and give "".
    ''' </summary>
    Public Function MeasureFormatFromUniqueName_Original(ByVal MemberUniqueName As String, _
            ByVal QWMExpression As String) As String

        Dim vEI As ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim sMDXCode As String = String.Empty
        Dim MeasureFormat As String = ""
        Dim objCellSet As ADOMD.CellSet

        Dim clonePosition As ADOMD.Position

        Try

            ' Doubled quotes are collapsed, as a quote needs no escape inside a bracketed name. Both
            ' "a'b" and "a''b" end up as "a'b".
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' Removing ".CHILDREN" turns, for example, "[Time].[X].CHILDREN" into "[Time].[X]", so
            ' the axis holds the member itself rather than its children.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            sMDXCode = ""

            ' A VB string compared with Nothing equals "", so these two tests let through only
            ' non-empty text, which is placed after WITH.
            If Not QWMExpression = Nothing Then
                If Not QWMExpression = "" Then
                    sMDXCode = sMDXCode & "WITH" & vbNewLine
                    sMDXCode = sMDXCode & QWMExpression & vbNewLine
                End If
            End If

            ' Make selection for Columns, Rows
            sMDXCode = sMDXCode & "SELECT" & vbNewLine
            sMDXCode = sMDXCode & "{" & vbNewLine
            sMDXCode = sMDXCode & MemberUniqueName & vbNewLine
            sMDXCode = sMDXCode & "}" & vbNewLine
            sMDXCode = sMDXCode & "ON AXIS(0)" & vbNewLine

            ' Specify the Cube
            sMDXCode = sMDXCode & "FROM" & vbNewLine
            sMDXCode = sMDXCode & "[" & Me.Name & "]" & vbNewLine

            'Dodavanje Cell Properties
            sMDXCode = sMDXCode & "CELL PROPERTIES VALUE, FORMATTED_VALUE, FORMAT_STRING, FORE_COLOR, BACK_COLOR"

        Catch ex As Exception
            MessageBox.Show("Mjere Format - Step 1" & Chr(13) & Chr(10) & ex.Message, _
                "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try


        Try

            ' Every pipe in the finished text becomes a line break before execution, including any
            ' inside the member name or the WITH expression.
            sMDXCode = Replace(sMDXCode, "|", vbNewLine)

            ' vEI receives the error information reported by ExecuteCellSet.
            objCellSet = ExecuteCellSet(sMDXCode, vEI)

            'Retrieve a member from the selected set

            If Not objCellSet Is Nothing Then

                If objCellSet.Axes(0).Positions.Count > 0 Then
                    clonePosition = objCellSet.Axes(0).Positions(0)


                    ' objCellSet(0) is the cell at ordinal 0, the intersection for the first and
                    ' only column position.
                    If Not objCellSet(0) Is Nothing Then
                        ' When the conversion yields Nothing, the method returns "" instead of
                        ' passing Nothing on.
                        MeasureFormat = CStr(objCellSet(0).CellProperties(3).Value)

                        If MeasureFormat Is Nothing Then
                            Return ""
                        Else
                            MeasureFormat = ProvjeriFormat(MeasureFormat)
                        End If
                    End If

                    ' If the first cell is Nothing, MeasureFormat is still "" here.
                    Return MeasureFormat

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Mjere - VRATI ME NAZAD" & Chr(13) & Chr(10) & ex.Message, _
                "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try


        ' Reached when the query returns no cellset or axis 0 has no positions.
        Return ""

    End Function

    ''' <summary>
    ''' Maps a named format to a .NET format string, comparing in upper case so "Percent" and
    ''' "PERCENT" both match. Any other text comes back unchanged, and Nothing becomes "". For
    ''' example, "percent" and "P" both give "0.00%", "Short Date" gives "d", and "String" gives "".
    ''' </summary>
    Public Function ProvjeriFormat(ByVal MyMeasureFormat As String) As String

        If MyMeasureFormat Is Nothing Then
            Return ""
        End If

        If MyMeasureFormat.ToUpper = "STANDARD" Then
            MyMeasureFormat = "#,##0.00"
        Else
            If MyMeasureFormat.ToUpper = "PERCENT" Then
                MyMeasureFormat = "0.00%"
            Else
                If MyMeasureFormat.ToUpper = "P" Then
                    MyMeasureFormat = "0.00%"
                Else
                    If MyMeasureFormat.ToUpper = "SHORT DATE" Then
                        MyMeasureFormat = "d"
                    Else
                        If MyMeasureFormat.ToUpper = "CURRENCY" Then
                            MyMeasureFormat = "c"
                            ' When the current culture's currency symbol is empty, the standard
                            ' "c" format stays in use.
                            If Not String.IsNullOrEmpty(CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol) Then
                                ' Chr(34) wraps the symbol in quotes so the custom format shows it
                                ' as literal text, e.g. #,#0.00 "$" when the current culture's
                                ' symbol is "$".
                                MyMeasureFormat = "#,#0.00 " & Chr(34) & CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & Chr(34)
                            End If
                        Else
                            If MyMeasureFormat.ToUpper = "GENERAL" Then
                                MyMeasureFormat = "g"
                            Else
                                If MyMeasureFormat.ToUpper = "NUMBER" Then
                                    MyMeasureFormat = "n"
                                Else
                                    If MyMeasureFormat.ToUpper = "STRING" Then
                                        MyMeasureFormat = ""
                                    Else
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return MyMeasureFormat

    End Function

    ''' <summary>
    ''' Builds a LastPeriods set from the member and Distance, picks one item of it, and wraps the
    ''' first member on axis 0 in a new Member bound to the matching Level. Nothing is returned when
    ''' the query gives no cellset, no position, no member or no level.
    ''' </summary>
    Public Function FromUniqueNameMemberOnDistance(ByVal MemberUniqueName As String, ByVal Distance As Integer) As Member

        Dim sMDXCode As String = String.Empty
        Dim LevelsBack As Integer = Distance
        Dim LevelsBackOracle As String = Distance.ToString()

        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        sMDXCode = ""

        ' Make selection for Columns, Rows
        sMDXCode = sMDXCode & "SELECT" & vbNewLine
        sMDXCode = sMDXCode & "{" & vbNewLine

        ' Headers
        If Distance >= 0 Then
            ' LastPeriods(n, m) with positive n is the n members ending at m, so Item(0) is the
            ' earliest of them. Distance 3 on member M gives {M-2, M-1, M} and selects M-2.
            sMDXCode = sMDXCode & "LastPeriods(" & LevelsBackOracle & "," & MemberUniqueName & ").Item(0)" & vbNewLine
        Else
            ' A negative n gives the |n| members starting at m, and the index is Distance+1 with
            ' its minus sign stripped. Distance -3 gives {M, M+1, M+2} and index "2", so M+2;
            ' Distance -1 gives index "0", so M itself.
            sMDXCode = sMDXCode & "LastPeriods(" & LevelsBackOracle & "," & MemberUniqueName & ").Item(" & Replace((Distance + 1).ToString(), "-", "") & ")" & vbNewLine
        End If

        sMDXCode = sMDXCode & "}" & vbNewLine
        sMDXCode = sMDXCode & "ON AXIS(0)" & vbNewLine

        ' Specify the Cube
        sMDXCode = sMDXCode & "FROM" & vbNewLine
        sMDXCode = sMDXCode & "[" & Me.Name & "]"

        ' Query the cellset
        Dim vEI As ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim objParentMemberCellSet As ADOMD.CellSet = ExecuteCellSet(sMDXCode, vEI)

        If Not objParentMemberCellSet Is Nothing Then

            If objParentMemberCellSet.Axes(0).Positions.Count > 0 Then

                Dim clonePosition As ADOMD.Position = objParentMemberCellSet.Axes(0).Positions(0)

                If clonePosition.Members.Count > 0 Then

                    Dim cloneMember As ADOMD.Member = clonePosition.Members(0)

                    Dim cloneLevel As Level = Nothing

                    If Not cloneMember Is Nothing Then
                        ' The level is looked up from the returned member's LevelName, and with no
                        ' match the method falls through to Nothing.
                        cloneLevel = LevelFromUniqueName(cloneMember.LevelName)
                    End If

                    If Not cloneLevel Is Nothing Then

                        Dim newMember As Member

                        ' For Oracle the member is built from the level and unique name alone,
                        ' while other servers also pass the ADOMD member to the constructor.
                        If ServerType = OlapServerType.ORACLE Then
                            newMember = New Member(cloneLevel)
                            newMember.UniqueName = cloneMember.UniqueName
                        Else
                            newMember = New Member(cloneLevel, cloneMember)
                        End If

                        ' These assignments come after either constructor, so both server paths
                        ' end with the same name, unique name, caption and child count.
                        newMember.OlapType = OlapType.Member
                        newMember.Name = cloneMember.Name
                        newMember.UniqueName = cloneMember.UniqueName
                        newMember.MemberCaption = cloneMember.Caption
                        newMember.MemberChildrenCardinality = CInt(cloneMember.ChildCount)
                        ' The parent is resolved by a further call using the new member's unique
                        ' name.
                        newMember.MembersParent = FromUniqueNameParent(newMember.UniqueName)

                        ' The default flag comes from comparing unique-name strings with the
                        ' hierarchy's DefaultMember.
                        If newMember.UniqueName = cloneLevel.Heirarchy.DefaultMember Then
                            newMember.MemberDefault = True
                        Else
                            newMember.MemberDefault = False
                        End If

                        Return newMember

                    End If

                End If

            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Runs MDX as a cellset through this cube's data service and returns it, handing Oracle
    ''' servers to ExecuteInternalCellSet3_Oracle. The connection string comes from the database,
    ''' built by SetCurrentDatabaseConnectString when the stored one is empty. HasErrors and the
    ''' command's last error are copied back through the ByRef parameters, and an exception from
    ''' Execute propagates to the caller.
    ''' </summary>
    Private Function ExecuteInternalCellSet3(ByVal MDXCommandText As String, _
            Optional ByVal ConnectionString As String = "", _
            Optional ByRef HasErrors As Boolean = False, _
            Optional ByRef ErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing, _
            Optional ByVal CommandTimeout As Integer = 300, _
            Optional ByRef UseTransaction As Boolean = False, _
            Optional ByVal ConnectionLifetime As Integer = 300) As ADOMD.CellSet

        If ServerType = OlapServerType.ORACLE Then
            Return ExecuteInternalCellSet3_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
        End If

        Dim _connectionString As String

        Dim vCommand As Command

        If Me.Database.ConnectionString = "" Then
            _connectionString = Me.Database.SetCurrentDatabaseConnectString()
        Else
            _connectionString = Me.Database.ConnectionString
        End If

        Try
            ' Failure to add a pooled connection is ignored, and the command is still created with
            ' the same session and connection string.
            Me.DataService.ConnectionPool.AddConnections(Me.Database.SessionID, _connectionString, 1, False, ConnectionLifetime)
        Catch ex As Exception
        End Try

        vCommand = Me.DataService.CreateCommand(Me.Database.SessionID, Me.DataService, _
            _connectionString, MDXCommandText, CommandType.Text, _
            False, CommandTimeout, 250, False, UpdateRowSource.None, _
            UseTransaction, True, Nothing, Nothing)

        ' Clearing the timing fields first means an exception from Execute leaves end and elapsed
        ' time at zero rather than values from an earlier query.
        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0

        Dim objCellSet As ADOMD.CellSet

        mvarQueryStartTime = Now.Ticks
        objCellSet = CType(vCommand.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), ADOMD.CellSet)
        mvarQueryEndTime = Now.Ticks

        ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds; 25,000,000
        ' ticks become 2.5.
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#

        HasErrors = vCommand.HasErrors
        ErrorInfo = vCommand.LastError

        Return objCellSet

    End Function


    ''' <summary>
    ''' Runs MDX as a cellset for Oracle servers. When this cube has no data service, it obtains a
    ''' new Cube through Client.Cube for the same database and cube name and drops this cube's
    ''' Server from the client's list. It then runs the command on the new cube's data service.
    ''' Otherwise it follows the same pooled path, timing and error copy-back as
    ''' ExecuteInternalCellSet3.
    ''' </summary>
    Private Function ExecuteInternalCellSet3_Oracle(ByVal MDXCommandText As String, _
            Optional ByVal ConnectionString As String = "", _
            Optional ByRef HasErrors As Boolean = False, _
            Optional ByRef ErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing, _
            Optional ByVal CommandTimeout As Integer = 300, _
            Optional ByRef UseTransaction As Boolean = False, _
            Optional ByVal ConnectionLifetime As Integer = 300) As ADOMD.CellSet

        Dim _connectionString As String

        If Me.Database.ConnectionString = "" Then
            _connectionString = Me.Database.SetCurrentDatabaseConnectString()
        Else
            _connectionString = Me.Database.ConnectionString
        End If

        ' An exception in this block is rethrown when there is no data service. Otherwise it is
        ' discarded, and execution continues with the pooled path below.
        Try

            If Me.DataService Is Nothing Then

                Dim myEI As ErrorInfo.VirtualErrorInfoBase

                ' This error object is passed to Client.Cube below.
                myEI = New ApplicationError(ErrorTypeEnum.Exception, ErrorSeverityEnum.Error, 1000, "GetOlapConenction DataService Empty on Cube (2152)", _
            "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")

                Dim nw As String = Me.Server.NetworkName

                ' For Oracle servers the Oracle network name replaces the general one when
                ' locating the server.
                If ServerType = OlapServerType.ORACLE Then
                    nw = Me.Server.OracleNetworkName
                End If

                Dim MyADONETConn As ADOMD.AdomdConnection = GetAsyncQueryConnection()

                Dim mc As Cube = Me.Client.Cube(nw, Me.Database.Name, Me.Name, myEI, True, Nothing)

                Try
                    ' A failed removal is ignored, so the query still runs.
                    Me.Client.Servers.Remove(Me.Server)
                Catch ex As Exception
                End Try


                ' The command runs on the new cube's data service but keeps this cube's session ID
                ' and connection string.
                Dim vCommand As Command = mc.Server.DataService.CreateCommand(Me.Database.SessionID, mc.Server.DataService, _
                    _connectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, _
                    UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)

                mvarQueryStartTime = 0
                mvarQueryEndTime = 0
                mvarQueryExecutionTime = 0

                Dim objCellSet As ADOMD.CellSet

                mvarQueryStartTime = Now.Ticks
                objCellSet = CType(vCommand.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), ADOMD.CellSet)
                mvarQueryEndTime = Now.Ticks

                mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#

                HasErrors = vCommand.HasErrors
                ErrorInfo = vCommand.LastError

                Return objCellSet

            End If

        Catch ex As Exception
            If Me.DataService Is Nothing Then
                ' Throw without an argument rethrows the caught exception with its original stack
                ' trace.
                Throw
            End If
        End Try

        Try
            ' Pool failures are ignored here just as in ExecuteInternalCellSet3.
            Me.DataService.ConnectionPool.AddConnections(Me.Database.SessionID, _connectionString, 1, False, ConnectionLifetime)
        Catch ex As Exception
        End Try

        Dim vCommand2 As Command = Me.DataService.CreateCommand(Me.Database.SessionID, Me.DataService, _
            _connectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, _
            250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0

        Dim objCellSet2 As ADOMD.CellSet

        mvarQueryStartTime = Now.Ticks
        objCellSet2 = CType(vCommand2.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), ADOMD.CellSet)
        mvarQueryEndTime = Now.Ticks

        ' Same seconds conversion as above; whichever path ran leaves its timing in the shared
        ' fields.
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#

        HasErrors = vCommand2.HasErrors
        ErrorInfo = vCommand2.LastError

        Return objCellSet2

    End Function

End Class
