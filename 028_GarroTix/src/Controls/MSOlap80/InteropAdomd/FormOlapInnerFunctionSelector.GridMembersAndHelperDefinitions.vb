' Fills the members grid of the inner-function selector from a list of member expressions,
' resolving each one against the current cube into a level, a calculated set, a server member, a
' calculated member or a plain cube member. The calculated items come from the parser function's
' helper expression, a text of records that the three Extract functions parse. The older format
' uses fixed positional fields, while the newer one uses KEY|=|;VALUE pairs. PrepareGridMembers
' tries the newer-format parsers first, then the cube's own lookups, then the older format, and
' stores each resolved object in its row's UserData. Cube must be set before filling, or nothing
' is added.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Runtime


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
#Region " Prepare Grid Members Private Method "
    ''' <summary>
    ''' Each input string adds at most one row: column 0 holds the row index, column 1 a display
    ''' text and UserData the resolved object. Strings that resolve to nothing are dropped silently.
    ''' Lookups run in a fixed order and the first hit wins. An exception from a cube lookup ends
    ''' the loop but keeps the rows already added, and the grid update is still closed and
    ''' CheckValues still runs.
    ''' </summary>
    Private Sub PrepareGridMembers(ByRef MyMembers As StringCollection)
        Dim Memb As Member
        Dim LCM As LocalCalculatedMember
        Dim TempString As String
        Dim TempList As Level
        Dim LCS As LocalCalculatedSet

        ' Sanity check
        If Cube Is Nothing Then Return

        With GridMembers
            .BeginUpdate()
            Try
                For i = 0 To MyMembers.Count - 1
                    ' The test ignores case, so "[Time].[Year].members" is treated as a level
                    ' expression just like ".Members" or ".AllMembers".
                    If MyMembers.Item(i).ToString.ToUpper.EndsWith(".AllMembers".ToUpper) Or _
                        MyMembers.Item(i).ToString.ToUpper.EndsWith(".Members".ToUpper) Then

                        ' Build the name of the level
                        TempList = Nothing
                        TempString = ""
                        ' Replace with CompareMethod.Text removes every occurrence regardless of
                        ' case, so "[Time].[Year].AllMembers" becomes "[Time].[Year]" before the
                        ' level lookup.
                        TempString = Replace(MyMembers.Item(i), ".AllMembers", "", 1, -1, CompareMethod.Text)
                        TempString = Replace(TempString, ".ALLMEMBERS", "")
                        TempString = Replace(TempString, ".Members", "", 1, -1, CompareMethod.Text)
                        TempString = Replace(TempString, ".MEMBERS", "")

                        TempList = Cube.LevelFromUniqueName(TempString)
                        ' A level expression whose level is not found adds no row and is not
                        ' retried as a member.
                        If TempList Is Nothing Then Continue For
                        ' Add row's member
                        .Rows.Count += 1
                        ' Column 0 gets the new row's index: when the count grows from 3 to 4, the
                        ' new row is index 3 and shows 3.
                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                        .Item(.Rows.Count - 1, 1) = TempList.Name
                        .Rows(.Rows.Count - 1).UserData = TempList
                    Else ' If these are not Members expressions then check for calculated stuff

                        If True Then
                            ' Newer-format helper records are checked before the cube's own
                            ' members, so a helper definition shadows a cube member with the same
                            ' unique name.
                            LCS = ExtractDefinitionFromHelperString_Newversion_LCS(MyMembers.Item(i), Cube)

                            If Not LCS Is Nothing Then
                                .Rows.Count += 1
                                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                .Item(.Rows.Count - 1, 1) = LCS.Caption
                                .Rows(.Rows.Count - 1).UserData = LCS
                                Continue For
                            End If

                            'check for a server defined member
                            Dim tttR As Member
                            ' Server-defined records are resolved through the cube, so the row
                            ' holds a real cube member rather than a locally built one.
                            tttR = ExtractDefinitionFromHelperString_Newversion_ServerMember(MyMembers.Item(i), Cube)
                            If Not tttR Is Nothing Then
                                .Rows.Count += 1
                                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                .Item(.Rows.Count - 1, 1) = tttR.Caption
                                .Rows(.Rows.Count - 1).UserData = tttR
                                Continue For

                            End If


                            LCM = ExtractDefinitionFromHelperString_Newversion(MyMembers.Item(i), Cube)

                            If Not LCM Is Nothing Then
                                .Rows.Count += 1
                                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                ' Calculated members without a name are shown by caption instead.
                                If String.IsNullOrEmpty(LCM.Name) = True Then

                                    .Item(.Rows.Count - 1, 1) = LCM.Caption
                                Else

                                    .Item(.Rows.Count - 1, 1) = LCM.Name
                                End If
                                .Rows(.Rows.Count - 1).UserData = LCM
                                Continue For
                            End If
                        End If

                        Memb = Nothing
                        ' Only strings not claimed by any newer-format record reach the cube
                        ' lookups below.
                        Memb = Cube.MemberFromUniqueName(MyMembers.Item(i))

                        If Not Memb Is Nothing Then
                            .Rows.Count += 1
                            .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                            .Item(.Rows.Count - 1, 1) = Memb.MemberCaption
                            .Rows(.Rows.Count - 1).UserData = Memb
                        Else
                            LCM = Nothing
                            ' A local calculated member already known to the cube comes next,
                            ' before any older-format parsing.
                            LCM = Cube.LocalCalculatedMemberFromUniqueName(MyMembers.Item(i))
                            If Not LCM Is Nothing Then
                                .Rows.Count += 1
                                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                .Item(.Rows.Count - 1, 1) = LCM.Name
                                .Rows(.Rows.Count - 1).UserData = LCM
                            Else
                                ' Older positional helper records are the last parse attempt
                                ' before asking the cube to create the item.
                                LCM = ExtractDefinitionFromHelperString(MyMembers.Item(i), Cube)

                                If Not LCM Is Nothing Then
                                    .Rows.Count += 1
                                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                    .Item(.Rows.Count - 1, 1) = LCM.Name
                                    .Rows(.Rows.Count - 1).UserData = LCM
                                Else
                                    'If LCM Newer Version aborted search invoke Previous version search
                                    LCS = Nothing
                                    ' The result is typed as a calculated set and is shown by its
                                    ' Name.
                                    LCS = Cube.LocalCalculatedMemberFromUniqueName_Create(MyMembers.Item(i))
                                    If Not LCS Is Nothing Then
                                        .Rows.Count += 1
                                        .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                        .Item(.Rows.Count - 1, 1) = LCS.Name
                                        .Rows(.Rows.Count - 1).UserData = LCS
                                    End If

                                End If
                            End If
                        End If

                    End If
                Next
            Catch ex As Exception
            End Try
            ' Selects the last row, also when an exception cut the loop short.
            .Row = .Rows.Count - 1
            .EndUpdate()
        End With
        ' Runs after EndUpdate, so it sees the finished grid.
        CheckValues()
    End Sub
#End Region

#Region " Inner calculated member handler "
    ''' <summary>
    ''' Parses the older helper format, where each record must have exactly eight positional fields.
    ''' Field 0 is matched against NameString ignoring case. The first record whose hierarchy and
    ''' base member both resolve becomes a new local calculated member, and records that fail either
    ''' lookup are skipped.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString(ByVal NameString As String, ByVal MyCube As Connectors.MSOlap80.AdomdInterop.Server.Cube) As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
        Dim MyString As String = mvarParserFunction.FunctionHelperExpression
        Dim MyArray() As String
        Dim ReturnValue As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing

        ' Records are separated by one delimiter and fields inside a record by another; both are
        ' literal strings.
        MyArray = Split(MyString, "€$€$€$€$€")

        If MyArray.Length < 1 Then
            Return Nothing
        End If

        Try
            For Each MyString In MyArray
                Dim TempSplit() As String = Split(MyString, "€€||€€||€€")

                ' Records with any other field count are ignored rather than treated as errors.
                If Not TempSplit.Length = 8 Then Continue For

                If TempSplit(0).ToUpper = NameString.ToUpper Then
                    Dim Hierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    Dim ME1 As Connectors.MSOlap80.AdomdInterop.Server.Member
                    Dim Tempstring As String = ""

                    ' Field 4 must name an existing hierarchy or the record is skipped.
                    Hierarchy = MyCube.HeirarchyFromUniqueName(TempSplit(4))
                    If Hierarchy Is Nothing Then Continue For

                    ' Field 5 gives the member the new calculated member is built on.
                    ME1 = MyCube.MemberFromUniqueName(TempSplit(5))
                    If ME1 Is Nothing Then Continue For

                    ' Field mapping: 0 is the unique name, 6 the name, 7 the caption and 1 the
                    ' expression; fields 2 and 3 are not read.
                    ReturnValue = New Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember(ME1)
                    ReturnValue.UniqueName = TempSplit(0)
                    ReturnValue.Name = TempSplit(6)
                    ReturnValue.Caption = TempSplit(7)
                    ReturnValue.Expression = TempSplit(1)
                    Return ReturnValue
                End If

                If TempSplit(0).ToUpper = NameString.ToUpper Then
                    Dim Hierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    Dim ME1 As Connectors.MSOlap80.AdomdInterop.Server.Member
                    Dim Tempstring As String = ""

                    Hierarchy = MyCube.HeirarchyFromUniqueName(TempSplit(4))
                    If Hierarchy Is Nothing Then Continue For

                    ME1 = MyCube.MemberFromUniqueName(TempSplit(5))
                    If ME1 Is Nothing Then Continue For

                    ReturnValue = New Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember(ME1)
                    ReturnValue.UniqueName = TempSplit(0)
                    ReturnValue.Name = TempSplit(6)
                    ReturnValue.Caption = TempSplit(7)
                    ReturnValue.Expression = TempSplit(1)
                    Return ReturnValue
                End If

            Next

        Catch exString As Exception
            ' Any exception stops the scan of the remaining records and the function returns
            ' whatever ReturnValue holds, normally Nothing.
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Parses the newer KEY|=|;VALUE format for calculated sets. A record qualifies only if it is
    ''' not server-defined, its HIERARCHY resolves, that hierarchy's first level has a resolvable
    ''' default member, and its TYPE is LCS. The match is made on UNIQUENAMETOCOMPARE, ignoring
    ''' case.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion_LCS(ByVal NameString As String, ByVal MyCube As Connectors.MSOlap80.AdomdInterop.Server.Cube) As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
        Dim Hierarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        Dim ME1 As Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim MyString As String = mvarParserFunction.FunctionHelperExpression
        Dim MyArray() As String
        Dim ReturnValue As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing
        Dim ReturnSetType As String
        Dim ReturnUniqueNameToCompare As String = ""
        ReturnSetType = ""

        ' These case-sensitive checks on the whole text skip all parsing when neither marker can
        ' occur.
        If Not MyString.Contains("ISSERVERDEFINED") Then Return Nothing
        If Not MyString.Contains("TYPE|=|;LCS") Then Return Nothing

        MyArray = Split(MyString, "€$€$€$€$€")

        If MyArray.Length < 1 Then
            Return Nothing
        End If

        Try
            For Each MyString In MyArray
                Dim TempSplit() As String = Split(MyString, "€€||€€||€€")
                Dim TempHieUniqueName As String = ""
                Dim TempIsServerDefined As Boolean = False
                Hierarchy = Nothing
                ReturnSetType = ""
                ReturnUniqueNameToCompare = ""
                ' The first ISSERVERDEFINED pair with a non-empty value decides; only "YES" marks
                ' the record, and a record without the key counts as not server-defined.
                For Each MyCouple In TempSplit
                    Dim TempSplStr() As String = Split(MyCouple, "|=|;")
                    If TempSplStr.Length = 2 Then
                        If Not String.IsNullOrEmpty(TempSplStr(1)) Then
                            If TempSplStr(0) = "ISSERVERDEFINED" Then
                                If TempSplStr(1) = "YES" Then
                                    TempIsServerDefined = True
                                End If
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' Server-defined records are left to
                ' ExtractDefinitionFromHelperString_Newversion_ServerMember.
                If TempIsServerDefined = True Then
                    Continue For
                End If

                ' Takes the first non-empty HIERARCHY value; without one, Hierarchy stays Nothing
                ' and the record is skipped.
                For Each MyCouple In TempSplit
                    Dim TempSplStr() As String = Split(MyCouple, "|=|;")
                    If TempSplStr.Length = 2 Then
                        If Not String.IsNullOrEmpty(TempSplStr(1)) Then
                            If TempSplStr(0) = "HIERARCHY" Then
                                TempHieUniqueName = TempSplStr(1)
                                Exit For
                            End If
                        End If
                    End If
                Next

                If Not TempHieUniqueName = "" Then
                    Hierarchy = MyCube.HeirarchyFromUniqueName(TempHieUniqueName)
                End If
                If Hierarchy Is Nothing Then Continue For

                ' A hierarchy with no levels throws here, and the catch then ends the whole search
                ' with Nothing.
                ME1 = MyCube.MemberFromUniqueName(Hierarchy.Levels.Item(0).HierarchyDefaultMember)
                If ME1 Is Nothing Then Continue For

                ' The set is built before its TYPE is known and is dropped if the type turns out
                ' not to be LCS.
                ReturnValue = New Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet(Hierarchy)

                ' Later pairs with the same key overwrite earlier ones. Pairs with an empty value,
                ' or that do not split into exactly two parts (for example a value containing
                ' "|=|;"), are ignored.
                For Each MyCouple In TempSplit

                    Dim TempSplStr() As String = Split(MyCouple, "|=|;")
                    If TempSplStr.Length = 2 Then
                        If Not String.IsNullOrEmpty(TempSplStr(1)) Then
                            If TempSplStr(0) = "UNIQUENAME" Then
                                ReturnValue.UniqueName = TempSplStr(1)
                            ElseIf TempSplStr(0) = "CAPTION" Then
                                ReturnValue.Caption = TempSplStr(1)
                            ElseIf TempSplStr(0) = "NAME" Then
                                ReturnValue.Name = TempSplStr(1)
                            ElseIf TempSplStr(0) = "EXPRESSION" Then
                                ReturnValue.Expression = TempSplStr(1)
                            ElseIf TempSplStr(0) = "UNIQUENAMETOCOMPARE" Then
                                ReturnUniqueNameToCompare = TempSplStr(1)
                            ElseIf TempSplStr(0) = "TYPE" Then
                                ReturnSetType = TempSplStr(1)
                            End If
                        End If
                    End If

                Next

                If Not ReturnSetType = "LCS" Then Continue For

                ' The comparison uses UNIQUENAMETOCOMPARE, not the UNIQUENAME that was set on the
                ' set.
                If ReturnUniqueNameToCompare.ToUpper = NameString.ToUpper Then
                    Return ReturnValue
                End If

            Next

        Catch exString As Exception
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds a server-defined record in the newer format whose UNIQUENAME equals NameString
    ''' ignoring case, and returns the cube's own member for that name instead of building a local
    ''' one.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion_ServerMember(ByVal NameString As String, ByVal MyCube As Connectors.MSOlap80.AdomdInterop.Server.Cube) As Connectors.MSOlap80.AdomdInterop.Server.Member

        Dim MyString As String = mvarParserFunction.FunctionHelperExpression
        Dim MyArray() As String
        Dim ReturnValue As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
        If Not MyString.Contains("ISSERVERDEFINED") Then Return Nothing

        MyArray = Split(MyString, "€$€$€$€$€")

        If MyArray.Length < 1 Then
            Return Nothing
        End If

        Try
            ' Reset for each record, so a missing ISSERVERDEFINED key means "NO".
            Dim IsServerDefined As String = "NO"
            For Each MyString In MyArray
                Dim TempSplit() As String = Split(MyString, "€€||€€||€€")
                IsServerDefined = "NO"
                For Each MyCouple In TempSplit
                    Dim TempSplStr() As String = Split(MyCouple, "|=|;")
                    If TempSplStr.Length = 2 Then
                        If Not String.IsNullOrEmpty(TempSplStr(1)) Then
                            If TempSplStr(0) = "ISSERVERDEFINED" Then
                                IsServerDefined = TempSplStr(1)
                                Exit For
                            End If
                        End If
                    End If

                Next
                ' Only the exact value "NO" skips the record; "YES" or any other non-empty value,
                ' such as "no", counts as server-defined.
                If IsServerDefined = "NO" Then Continue For

                Dim TempUniqueName As String = ""
                For Each MyCouple In TempSplit
                    Dim TempSplStr() As String = Split(MyCouple, "|=|;")
                    If TempSplStr.Length = 2 Then
                        If Not String.IsNullOrEmpty(TempSplStr(1)) Then
                            If TempSplStr(0) = "UNIQUENAME" Then
                                TempUniqueName = TempSplStr(1)
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' A server-defined record without a UNIQUENAME ends the whole search with Nothing,
                ' so later records are never checked.
                If String.IsNullOrEmpty(TempUniqueName) Then Return Nothing

                If TempUniqueName.ToUpper = NameString.ToUpper Then
                    ' The cube lookup is returned as is, so a matching record whose member is not
                    ' in the cube yields Nothing without trying later records.
                    Return MyCube.MemberFromUniqueName(TempUniqueName)
                End If

            Next

        Catch exString As Exception
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached when no record matches or after the error message; both cases give Nothing.
        Return Nothing


    End Function

#End Region

End Class
End Namespace
