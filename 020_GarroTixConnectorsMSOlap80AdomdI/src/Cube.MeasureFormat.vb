' Builds MDX queries against the cube named by Me.Name and reads back either members or measure
' metadata through ExecuteCellSet, GetOlapConnection and the ADOMD measure collections. The two
' navigation methods put a member expression on an axis and read the first member of the first
' position. The measure lookups scan a MeasureCollection by exact UniqueName, first a cached one
' on the cube and then the one on the connection. The format lookup tries, in order, the cube's
' default measure format, a format written inside the calculated-member expression, and the
' FORMAT_STRING cell property. On MS OLAP 2000 or Oracle servers it also records the result in
' MjereStringovi as "name || format".
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.UserInfo
Imports GarroTix.Connectors.OracleOLAP.UserInfo
Imports GarroTix.Strings

Imports GarroTix.Orion
Imports GarroTix.Orion.AdomdInterop.Server
Imports GarroTix.Orion.Data.Collections

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization


#Region "Level & Member Recognition - request from Data"

    ''' <summary>
    ''' Vraca slijedeci clan, na osnovu UniqueName
    ''' </summary>
    ''' <param name="MemberUniqueName">UniqueName clana</param>
    ''' <returns>Member</returns>
    Public Function FromUniqueNameNextMember(ByVal MemberUniqueName As String) As Member
        ' Runs "SELECT {<member>.NextMember} ON AXIS(0) FROM [cube]" and turns the first returned
        ' member into a local Member. Returns Nothing when the query fails, returns no position,
        ' or the member's level is not known to this cube.
        Dim olapCellSet As CellSet = Nothing
        Dim strSQL As String = String.Empty
        Dim objLevel As Level = Nothing
        Dim objErr As VirtualErrorInfoBase

        ' Doubled quotes are collapsed, so a name that arrives escaped still names the member:
        ' "a''b" and "a'b" both become "a'b". Only the upper-case ".CHILDREN"
        ' is removed, which leaves a single member rather than a set.
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        strSQL = ""
        strSQL &= "SELECT" & vbNewLine
        strSQL &= "{" & vbNewLine
        ' Example: "[Time].[2004].[Q1]" becomes "[Time].[2004].[Q1].NextMember", the next member
        ' on the same level (Q2). The name is inserted verbatim, so it must already be valid MDX.
        strSQL &= MemberUniqueName & ".NextMember" & vbNewLine
        strSQL &= "}" & vbNewLine
        strSQL &= "ON AXIS(0)" & vbNewLine
        strSQL &= "FROM" & vbNewLine
        strSQL &= "[" & Me.Name & "]"
        objErr = Nothing
        ' objErr is not read after the call; a failed query is detected only through a Nothing
        ' cell set.
        olapCellSet = ExecuteCellSet(strSQL, objErr)
        If Not olapCellSet Is Nothing Then
            ' The axis is empty, for example, when the member is the last on its level and
            ' NextMember yields nothing.
            If olapCellSet.Axes(0).Positions.Count > 0 Then
                Dim Pos As Position = olapCellSet.Axes(0).Positions(0)
                If Pos.Members.Count > 0 Then
                    Dim MemAdo As Microsoft.AnalysisServices.AdomdClient.Member = Pos.Members(0)
                    objLevel = Nothing
                    If Not MemAdo Is Nothing Then
                        ' The ADOMD member's LevelName is resolved to this cube's own Level
                        ' object; a name it cannot resolve makes the method return Nothing.
                        objLevel = Me.LevelFromUniqueName(MemAdo.LevelName)
                    End If
                    If Not objLevel Is Nothing Then
                        Dim objMember As Member
                        ' For Oracle the Member is built from the level alone without the ADOMD
                        ' member; other servers hand MemAdo to the constructor. The property
                        ' assignments that follow run in both cases.
                        If Me.ServerType = OlapServerType.ORACLE Then
                            objMember = New Member(objLevel)
                            objMember.UniqueName = MemAdo.UniqueName
                        Else
                            objMember = New Member(objLevel, MemAdo)
                        End If
                        objMember.OlapType = OlapType.Member
                        objMember.Name = MemAdo.Name
                        objMember.UniqueName = MemAdo.UniqueName
                        objMember.MemberCaption = MemAdo.Caption
                        ' ChildCount is a Long in ADOMD.NET; CInt throws an OverflowException for
                        ' counts above Int32.MaxValue.
                        objMember.MemberChildrenCardinality = CInt(MemAdo.ChildCount)
                        ' The parent is looked up from the unique name returned by the server, not
                        ' from the name passed in.
                        objMember.MembersParent = Me.FromUniqueNameParent(objMember.UniqueName)

                        ' Exact string comparison with the hierarchy's DefaultMember, so any
                        ' difference in quoting or case gives False.
                        If objMember.UniqueName = objLevel.Heirarchy.DefaultMember Then
                            objMember.MemberDefault = True
                        Else
                            objMember.MemberDefault = False
                        End If
                        Return objMember
                    End If
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Member dvije vremenske dimenzije. Vrsi se drill-by od jednog to drugog.
    ''' </summary>
    Public Function FromUniqueTimeMemberLag(ByVal MemberUniqueName As String, ByVal LevelDeep As Integer, ByVal LevelDestination As Level, ByVal Distance0 As String, ByVal Distance1 As String, ByVal Direction As String) As String

        ' Chooses an MDX navigation expression by Direction, puts it on AXIS(1) with an empty set
        ' on AXIS(0), and returns the Caption of the first member found. Returns "" when the query
        ' fails or finds nothing.
        Dim olapCellSet As CellSet
        Dim strSQL As String = String.Empty
        Dim MemAdo As Microsoft.AnalysisServices.AdomdClient.Member
        Dim Pos As Position
        Dim Additional As String = ""
        Dim strAxis As String = ""
        Dim objErr As VirtualErrorInfoBase

        ' Shared tail "ON AXIS(1) FROM [cube]". Every branch except PP appends it; PP writes the
        ' same text inline.
        strAxis = ""
        strAxis &= "ON AXIS(1)" & vbNewLine
        strAxis &= "FROM" & vbNewLine
        strAxis &= "[" & Me.Name & "]"

        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        strSQL = ""

        ' PP: Lag(Distance0) steps back on the same level. For example, Distance0 "1" on
        ' "[Time].[2004].[Q2]" gives "[Time].[2004].[Q2].Lag(1)", which is Q1. The distance
        ' strings are inserted verbatim, so they must be MDX numeric expressions.
        If Direction = "PP" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= MemberUniqueName & ".Lag(" & Distance0 & ")" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(1)" & vbNewLine
            strSQL &= "FROM" & vbNewLine
            strSQL &= "[" & Me.Name & "]"

        ElseIf Direction = "PPX" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "ParallelPeriod(" & vbNewLine
            strSQL &= MemberUniqueName & ".Hierarchy.Levels(" & Distance0 & ")" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance1 & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= ")" & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "PYX" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "ParallelPeriod(" & vbNewLine
            strSQL &= MemberUniqueName & ".Hierarchy.Levels(" & Distance0 & ")" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance1 & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= ")" & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "NP" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= MemberUniqueName & ".Lag(" & Distance0 & "*(-1))" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "NPX" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "ParallelPeriod(" & vbNewLine
            strSQL &= MemberUniqueName & ".Hierarchy.Levels(" & Distance0 & ")" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance1 & "*(-1)" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= ")" & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "NYX" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "ParallelPeriod(" & vbNewLine
            strSQL &= MemberUniqueName & ".Hierarchy.Levels(" & Distance0 & ")" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance1 & "*(-1)" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= ")" & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "APX" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "ParallelPeriod(" & vbNewLine
            strSQL &= MemberUniqueName & ".Hierarchy.Levels(" & Distance0 & ")" & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance1 & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= ")" & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        ElseIf Direction = "AP" Then
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine

            strSQL &= "Ancestor(" & vbNewLine
            strSQL &= MemberUniqueName & vbNewLine
            strSQL &= "," & vbNewLine
            strSQL &= Distance0 & "-1" & vbNewLine
            strSQL &= ") " & vbNewLine

            strSQL &= "}" & vbNewLine
            strSQL &= strAxis

        Else
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)," & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= strAxis
        End If

        objErr = Nothing
        olapCellSet = ExecuteCellSet(strSQL, objErr)
        If Not (olapCellSet Is Nothing) Then
            ' Axis 1 is read because axis 0 is deliberately an empty set in every branch.
            If olapCellSet.Axes(1).Positions.Count > 0 Then

                Pos = olapCellSet.Axes(1).Positions(0)
                If Pos.Members.Count > 0 Then
                    MemAdo = Pos.Members(0)
                    olapCellSet = Nothing
                    Return MemAdo.Caption
                End If
            End If
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Formatiranje mjere
    ''' </summary>
    ''' <param name="MemberUniqueName">Mjera</param>
    Public Function MeasureFormatFromUniqueName(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As String
        Return ""
    End Function

    ''' <summary>
    ''' AdoMjera (metapodataci o mjeri) za olapToolBar Action
    ''' </summary>
    ''' <param name="MemberUniqueName">UniqueName mjere</param>
    ''' <returns>Nothing</returns>
    Public Function MeasureAboutFromUniqueName(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As Microsoft.AnalysisServices.AdomdClient.Measure

        Return Nothing

    End Function

    ''' <summary>
    ''' AdoMjera (metapodataci o mjeri) za olapToolBar Action
    ''' </summary>
    ''' <param name="MemberUniqueName">UniqueName mjere</param>
    ''' <returns>AdoMjera ili Nothing</returns>
    Public Function MeasureAboutFromUniqueNameDrillThrough(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As Microsoft.AnalysisServices.AdomdClient.Measure
        ' Looks the measure up in AdomdCube.Measures first, then in the same-named cube on a
        ' connection from GetOlapConnection. UniqueName is compared exactly.
        Try
            If Me Is Nothing Then
                Return Nothing
            End If

            ' When AdomdCube and its Measures exist, the search ends here and a miss returns
            ' Nothing without touching the connection. An exception inside this block is swallowed
            ' and falls through to the connection search.
            Try
                If Not Me.AdomdCube Is Nothing Then
                    If Not Me.AdomdCube.Measures Is Nothing Then

                        Dim amMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection = Me.AdomdCube.Measures
                        For Each amMjera As Microsoft.AnalysisServices.AdomdClient.Measure In amMjere
                            If amMjera.UniqueName = MemberUniqueName Then
                                Return amMjera
                            End If
                        Next
                        Return Nothing

                    End If
                End If

            Catch ex As Exception
            End Try

            Dim objAdoCon As AdomdConnection = Nothing
            objAdoCon = GetOlapConnection()


            If objAdoCon Is Nothing Then Return Nothing
            If objAdoCon.Cubes Is Nothing Then Return Nothing
            If objAdoCon.Cubes.Count <= 0 Then Return Nothing

            ' Each cube whose Name equals Me.Name is scanned in turn; a matching cube with Nothing
            ' Measures stops the search with Nothing.
            For i As Integer = 0 To objAdoCon.Cubes.Count - 1
                If objAdoCon.Cubes(i).Name = Me.Name Then

                    If objAdoCon.Cubes(i).Measures Is Nothing Then Return Nothing

                    Dim amMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection = objAdoCon.Cubes(i).Measures

                    For Each amMjera As Microsoft.AnalysisServices.AdomdClient.Measure In amMjere
                        If amMjera.UniqueName = MemberUniqueName Then
                            Return amMjera
                        End If
                    Next

                End If
            Next

            Return Nothing

        Catch ex As Exception
            ' Errors from the connection search are shown in a message box, and the function then
            ' returns Nothing.
            MessageBox.Show("Mjere About - Step 1" & vbNewLine & ex.Message, "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Formatiranje mjere (preko CellSet-a)
    ''' </summary>
    ''' <param name="MemberUniqueName">Mjera</param>
    Public Function MeasureFormatFromUniqueName_CellSetStart(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As String
        Dim olapCellSet As CellSet
        Dim objErr As VirtualErrorInfoBase
        Dim strSQL As String = String.Empty
        Dim strFormat As String = ""
        Dim Pos As Position

        ' For the cube's default measure, a non-empty DefaultMeasureFormat on its cube is returned
        ' without any query.
        If Not Me.DefaultMeasure Is Nothing Then
            If MemberUniqueName = Me.DefaultMeasure.UniqueName Then
                If Not String.IsNullOrEmpty(Me.DefaultMeasure.Cube.DefaultMeasureFormat) AndAlso Me.DefaultMeasure.Cube.DefaultMeasureFormat <> "" Then
                    Return Me.DefaultMeasure.Cube.DefaultMeasureFormat
                End If
            End If
        End If

        Try
            ' A non-empty QWMExpression settles the result from its text alone. VB compares
            ' Nothing as equal to "", so a Nothing expression falls through to the server query
            ' without an exception.
            If QWMExpression <> "" Then
                strFormat = ProvjeriFormat(FormatFromExpression(QWMExpression))
                Return strFormat
            End If

            ' Doubled quotes are collapsed and then every quote is doubled again, so "a'b" and
            ' "a''b" both become "a''b". That escaped form is the key stored in MjereStringovi,
            ' while the query text below collapses it back to single quotes.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            strSQL = ""
            If Not QWMExpression Is Nothing AndAlso QWMExpression <> "" Then
                strSQL &= "WITH" & vbNewLine
                strSQL &= QWMExpression & vbNewLine
            End If
            strSQL &= "SELECT" & vbNewLine
            strSQL &= "{" & vbNewLine
            strSQL &= Replace(MemberUniqueName, "''", "'") & vbNewLine
            strSQL &= "}" & vbNewLine
            strSQL &= "ON AXIS(0)" & vbNewLine
            strSQL &= "FROM" & vbNewLine
            strSQL &= "[" & Me.Name & "]" & vbNewLine
            ' The format is read later by position 3 of the cell's properties, so this list and
            ' its order must stay in step with that index.
            strSQL &= "CELL PROPERTIES VALUE, FORMATTED_VALUE, FORMAT_STRING, FORE_COLOR, BACK_COLOR"
            objErr = Nothing
        Catch ex As Exception
            MessageBox.Show("Mjere Format - Step 1" & vbNewLine & ex.Message, "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try

        Try
            ' Every "|" in the query text, whether in names or in the expression, becomes a line
            ' break before execution.
            strSQL = Replace(strSQL, "|", vbNewLine)
            olapCellSet = ExecuteCellSet(strSQL, objErr)
            If Not olapCellSet Is Nothing Then
                If olapCellSet.Axes(0).Positions.Count > 0 Then
                    Pos = olapCellSet.Axes(0).Positions(0)
                    ' With one member on axis 0 and no other axis, cell 0 is the measure's only
                    ' cell.
                    If Not olapCellSet(0) Is Nothing Then
                        strFormat = CStr(olapCellSet(0).CellProperties(3).Value)
                        ' A missing FORMAT_STRING gives Nothing here; the method then returns ""
                        ' and records nothing.
                        If strFormat Is Nothing Then
                            olapCellSet = Nothing
                            Return ""
                        End If
                        strFormat = ProvjeriFormat(strFormat)
                        olapCellSet = Nothing
                        ' Only for MS OLAP 2000 and Oracle is a non-empty format recorded. The
                        ' first entry starting with the escaped name is removed before the new
                        ' "<name> || <format>" is added, so a repeated call replaces that entry
                        ' instead of adding a second one.
                        If Me.ServerType = OlapServerType.MSOLAPServer_2000 Or Me.ServerType = OlapServerType.ORACLE Then
                            If strFormat <> "" Then
                                Dim strMjera As String = ""
                                Dim bNadjena As Boolean = False
                                If MjereStringovi.StringsCount() > 0 Then
                                    For i As Integer = 0 To MjereStringovi.StringsCount() - 1
                                        strMjera = MjereStringovi(i)
                                        If strMjera.StartsWith(MemberUniqueName) Then
                                            bNadjena = True
                                            Exit For
                                        End If
                                    Next
                                    If bNadjena Then
                                        MjereStringovi.Remove(strMjera)
                                        MjereStringovi.Add(MemberUniqueName & " || " & strFormat)
                                    Else
                                        MjereStringovi.Add(MemberUniqueName & " || " & strFormat)
                                    End If
                                Else
                                    MjereStringovi.Add(MemberUniqueName & " || " & strFormat)
                                End If
                            End If
                        End If
                    End If
                    ' Reached whenever axis 0 has a position. If cell 0 was Nothing, strFormat is
                    ' still "".
                    Return strFormat
                End If
            Else
                If olapCellSet Is Nothing AndAlso Not QWMExpression Is Nothing AndAlso QWMExpression <> "" Then
                    strFormat = ProvjeriFormat(FormatFromExpression(QWMExpression))
                    Return strFormat
                End If
            End If
        Catch ex As Exception
            ' Errors raised while executing or reading the query are shown in a message box, and
            ' the method returns "".
            MessageBox.Show("Mjere - VRATI ME NAZAD" & vbNewLine & ex.Message, "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Format mjere iz izraza (FORMAT_STRING)
    ''' </summary>
    ''' <param name="QWMExpression">Izraz mjere</param>
    Public Function FormatFromExpression(ByVal QWMExpression As String) As String
        ' Extracts a format value from the text that follows the first FORMAT_STRING keyword,
        ' which is found case-insensitively. Returns "" when the keyword is absent, the value is
        ' empty, or parsing throws.
        Dim strTemp As String = ""
        Dim strResult As String = ""
        Dim arrDijelovi() As String
        Dim arrApostrofi() As String
        Dim arrNavodnici() As String
        Dim strOstatak As String = ""

        strResult = ""
        arrDijelovi = Split(QWMExpression.ToUpper(), "FORMAT_STRING")
        Try
            If arrDijelovi.Length > 1 Then
                ' The split runs on an upper-cased copy, but the rest is cut from the original so
                ' the value keeps its case; 13 is the length of "FORMAT_STRING". For example, "...
                ' AS '1', FORMAT_STRING = 'Percent'" leaves " = 'Percent'".
                strOstatak = QWMExpression.Substring(arrDijelovi(0).Length + 13, QWMExpression.Length - arrDijelovi(0).Length - 13)
                strTemp = strOstatak
                ' Single quotes are checked first: the text between the first and second
                ' apostrophe is used, so " = 'Percent'" gives "Percent". An empty quoted value
                ' falls through and the method returns "".
                arrApostrofi = Split(strTemp, "'")
                If arrApostrofi.Length > 1 Then
                    strTemp = arrApostrofi(1)
                    If Not String.IsNullOrEmpty(strTemp) Then
                        strResult = ProvjeriFormat(strTemp)
                        Return strResult
                    End If
                ElseIf arrApostrofi.Length = 1 Then
                    ' With no apostrophe, double quotes are handled the same way, so ' = "#,##0"'
                    ' gives "#,##0".
                    arrNavodnici = Split(strTemp, """")
                    If arrNavodnici.Length > 1 Then
                        strTemp = arrNavodnici(1)
                        If Not String.IsNullOrEmpty(strTemp) Then
                            strResult = ProvjeriFormat(strTemp)
                            Return strResult
                        End If
                    Else
                        ' With neither kind of quote, an unquoted word is read: leading spaces and
                        ' '=' are skipped, and characters are taken up to a comma, period or
                        ' space. For example, " = Currency, VISIBLE=1" gives "Currency". This
                        ' value is returned without ProvjeriFormat.
                        Dim bPocetak As Boolean = True
                        Dim strFormat As String = ""
                        ' A rest that references "[Measures]." (case-sensitive) is answered with
                        ' the fixed format "n" instead of being parsed.
                        If arrNavodnici(0).Contains("[Measures].") Then Return "n"
                        For i As Integer = 0 To arrNavodnici(0).Length - 1
                            Dim c As Char = arrNavodnici(0)(i)
                            If bPocetak Then
                                If c = " "c Or c = "="c Then Continue For
                                bPocetak = False
                                strFormat &= c
                            Else
                                If c = ","c Or c = "."c Or c = " "c Then Exit For
                                strFormat &= c
                            End If
                        Next
                        Return strFormat
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return strResult

    End Function

    ''' <summary>
    ''' AdoMjera (metapodataci o mjeri) za olapToolBar Action
    ''' </summary>
    ''' <param name="MemberUniqueName">UniqueName mjere</param>
    ''' <returns>AdoMjera ili Nothing</returns>
    Public Function MeasureAboutFromUniqueName_CellSetStart(ByVal MemberUniqueName As String, ByVal QWMExpression As String) As Microsoft.AnalysisServices.AdomdClient.Measure
        ' Same two-stage lookup as the DrillThrough variant, but the first source is AdoMDMjere. A
        ' non-Nothing AdoMDMjere is the only collection searched unless iterating it throws.
        Try
            If Me Is Nothing Then
                Return Nothing
            End If

            Try
                If Not Me.AdoMDMjere Is Nothing Then
                    Dim amMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection = Me.AdoMDMjere
                    For Each amMjera As Microsoft.AnalysisServices.AdomdClient.Measure In amMjere
                        If amMjera.UniqueName = MemberUniqueName Then
                            Dim AmMjera2 As Microsoft.AnalysisServices.AdomdClient.Measure = amMjera
                            amMjere = Nothing
                            Return AmMjera2
                        End If
                    Next
                    Return Nothing
                End If

            Catch ex As Exception
            End Try

            ' Fallback used when AdoMDMjere is Nothing or reading it threw.
            Dim objAdoCon As AdomdConnection = GetOlapConnection()

            If objAdoCon Is Nothing Then Return Nothing
            If objAdoCon.Cubes Is Nothing Then Return Nothing
            If objAdoCon.Cubes.Count <= 0 Then Return Nothing

            For i As Integer = 0 To objAdoCon.Cubes.Count - 1
                If objAdoCon.Cubes(i).Name = Me.Name Then

                    If objAdoCon.Cubes(i).Measures Is Nothing Then Return Nothing

                    Dim amMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection = objAdoCon.Cubes(i).Measures

                    For Each amMjera As Microsoft.AnalysisServices.AdomdClient.Measure In amMjere
                        If amMjera.UniqueName = MemberUniqueName Then
                            Dim AmMjera2 As Microsoft.AnalysisServices.AdomdClient.Measure = amMjera
                            amMjere = Nothing
                            Return AmMjera2
                        End If
                    Next

                End If
            Next

            Return Nothing

        Catch ex As Exception
            ' Errors from the connection search are shown in a message box, and the function
            ' returns Nothing.
            MessageBox.Show("Mjere About - Step 1" & vbNewLine & ex.Message, "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Kolekcija mjera kocke
    ''' </summary>
    ''' <returns>MeasureCollection ili Nothing</returns>
    Public Function AdoMjere_2005() As Microsoft.AnalysisServices.AdomdClient.MeasureCollection
        ' Returns the Measures of the cube named Me.Name on the connection from GetOlapConnection.
        ' Returns Nothing when the connection, its cube list, the cube or its measures are
        ' missing.
        Dim objAdoCon As AdomdConnection
        Dim amMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection
        Dim objCubeDef As CubeDef

        amMjere = Nothing
        Try
            objAdoCon = GetOlapConnection()
            If objAdoCon Is Nothing Then Return Nothing
            If objAdoCon.Cubes Is Nothing Then Return Nothing
            If objAdoCon.Cubes.Count <= 0 Then Return Nothing

            ' Indexed by name. If the name is unknown, either an exception (caught below, shown in
            ' a message box) or Nothing results, and both end with Nothing returned.
            objCubeDef = objAdoCon.Cubes(Me.Name)
            If Not objCubeDef Is Nothing Then
                If objCubeDef.Measures Is Nothing Then Return Nothing
                amMjere = objCubeDef.Measures
            Else
                amMjere = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Mjere About - Step 1" & vbNewLine & ex.Message, "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            amMjere = Nothing
        End Try
        Return amMjere

    End Function

#End Region

End Class
