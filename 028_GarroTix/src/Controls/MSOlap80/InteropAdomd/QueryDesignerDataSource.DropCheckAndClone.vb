' Validates hierarchies dropped onto one of the query designer's four lists (rows, columns,
' measures, filter) and makes independent copies of dragged cube objects. The drop check reads the
' sibling lists from the parent FormQueryDesignerSource and refuses a hierarchy that any list
' other than this control's own DataType already holds, telling the user why. The copy routine
' dispatches on the object's exact runtime type. It either calls that type's own Clone or, for
' time and range members, rebuilds the member and its period-to-date and parallel-period settings.
' Unrecognised types are handed back as the same reference.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Forms.MSOlap80.AdomdInterop.REg
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.constants
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView


#Region "Functions"
        ''' <summary>
        ''' Returns True when IH may be added to this list. Sibling lists are scanned in the order
        ''' rows, filter, columns, measures, and the first one that already holds a hierarchy with
        ''' the same UniqueName decides the message shown. The list whose DataType matches this
        ''' control is skipped, so re-dropping within the same list passes. MyDataObject and
        ''' MyFireEvent do not affect the result. Example: dragging a hierarchy onto the column list
        ''' while the row list holds it shows the rows text and returns False.
        ''' </summary>
        Private Function CheckDropedItemOnListView_External(ByVal IH As IHierarchy, ByVal MyDataObject As Object, Optional ByVal MyFireEvent As Boolean = True) As Boolean
            Dim MyObject As System.Type
            MyObject = MyDataObject.GetType
            Dim MyServerName As String = Server.NetworkName
            Dim MyCubeName As String = Cube.Name
            Dim MyDatabaseName As String = Database.Name
            Dim x As String = ""
            Dim d As String = ""
            Dim MyTableName As String = ""


            ' Without a parent form nothing is checked and execution reaches End Function with no
            ' Return, so the Boolean default False is returned and the drop is refused.
            If CPParentForm Is Nothing = False Then
                Try
                    ' The parent is treated as a FormQueryDesignerSource; if that conversion
                    ' throws, the Catch below swallows it and the drop is allowed.
                    Dim c As FormQueryDesignerSource = CPParentForm

                    Dim Row_CDS As QueryDesignerDataSource
                    ' Each sibling reference stays Nothing when the form has no such list, and the
                    ' matching scan below is then skipped.
                    If c.RowDataSource Is Nothing = False Then Row_CDS = c.RowDataSource

                    Dim Column_CDS As QueryDesignerDataSource
                    If c.ColumnDataSource Is Nothing = False Then Column_CDS = c.ColumnDataSource

                    Dim Measure_CDS As QueryDesignerDataSource
                    If c.MeasureDataSource Is Nothing = False Then Measure_CDS = c.MeasureDataSource

                    Dim Filter_CDS As QueryDesignerDataSource
                    If c.FilterDataSource Is Nothing = False Then Filter_CDS = c.FilterDataSource


                    If Row_CDS Is Nothing = False AndAlso DataType <> DataTypeEnum.RowData Then
                        For Each CPHH As CPHeirarchy In Row_CDS.CPHeirarchies
                            ' Matching is plain string equality of unique names, so names
                            ' differing only in case count as different hierarchies.
                            If CPHH.UniqueName = IH.Heirarchy.UniqueName Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD & ":" + vbCrLf + vbCrLf + "          " + IH.Heirarchy.UniqueName + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_CAUSE + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_ROWS + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        Next
                    End If
                    If Filter_CDS Is Nothing = False AndAlso DataType <> DataTypeEnum.FilterData Then
                        For Each CPHH As CPHeirarchy In Filter_CDS.CPHeirarchies
                            If CPHH.UniqueName = IH.Heirarchy.UniqueName Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD & ":" + vbCrLf + vbCrLf + "          " + IH.Heirarchy.UniqueName + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_CAUSE + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_FILTER + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        Next
                    End If
                    If Column_CDS Is Nothing = False AndAlso DataType <> DataTypeEnum.ColumnData Then
                        For Each CPHH As CPHeirarchy In Column_CDS.CPHeirarchies
                            If CPHH.UniqueName = IH.Heirarchy.UniqueName Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD & ":" + vbCrLf + vbCrLf + "          " + IH.Heirarchy.UniqueName + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_CAUSE + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_COLS + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        Next
                    End If
                    If Measure_CDS Is Nothing = False AndAlso DataType <> DataTypeEnum.MeasureData Then
                        For Each CPHH As CPHeirarchy In Measure_CDS.CPHeirarchies
                            If CPHH.UniqueName = IH.Heirarchy.UniqueName Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD & ":" + vbCrLf + vbCrLf + "          " + IH.Heirarchy.UniqueName + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_CAUSE + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_MEAUSRE + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        Next
                    End If

                    ' A measure hierarchy is rejected outside the measure list whenever that list
                    ' has any items at all, even if none has this unique name. When Measure_CDS is
                    ' Nothing this line throws and the Catch lets the method return True.
                    If IH.Heirarchy.IsMeasureHierarchy = True AndAlso DataType <> DataTypeEnum.MeasureData AndAlso Measure_CDS.ListViewControl.Items.Count > 0 Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD & ":" + vbCrLf + vbCrLf + "          " + IH.Heirarchy.UniqueName + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_CAUSE + vbCrLf + My.Resources.CubePlayerLocalization.Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_MEAUSRE + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                Catch ex As Exception
                End Try
                ' Reached when no check rejected the hierarchy or when any step above threw.
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns a copy of oo for use in another list, Nothing when a time member cannot be
        ''' rebuilt, or oo itself when it is Nothing or of an unhandled type. Each Case compares
        ''' with Is against an exact Type, so a subclass of a listed type falls to Case Else and is
        ''' returned uncopied.
        ''' </summary>
        Private Function CloneObject(ByVal oo As Object) As Object
            Dim o As Object = oo
            If o Is Nothing = True Then Return oo
            Dim t As System.Type = o.GetType
            Dim x As String
            Select Case True

                Case t Is GetType(Heirarchy)
                    ' Heirarchy, Level and Member, like CPMeasureGroup below, copy themselves
                    ' through a Clone that takes the source object as its argument.
                    o = DirectCast(o, Heirarchy).Clone(o)
                Case t Is GetType(Level)
                    o = DirectCast(o, Level).Clone(o)
                    x = ""
                Case t Is GetType(Member)
                    o = DirectCast(o, Member).Clone(o)
                ' Time members are rebuilt rather than cloned, so the copy is a fresh TimeMember
                ' bound to a complete member with new period-to-date entries.
                Case t Is GetType(TimeMember)
                    Try
                        Dim TM As TimeMember = o
                        If TM Is Nothing = True Then Return o
                        Dim co As CPMember
                        Dim CompleteMember As Member
                        Dim CubeMember As Member
                        Dim CompleteTimeMember As TimeMember
                        Dim CompleteLevel As Level = TM.Level


                        ' This branch applies only when the base element's exact type is CPMember;
                        ' otherwise the member is re-resolved from the cube by unique name.
                        If TM.MCPBaseElement Is Nothing = False AndAlso TM.MCPBaseElement.GetType Is GetType(CPMember) Then
                            ' The member stored on the base element takes precedence over
                            ' TM.Member; with neither present there is nothing to rebuild and
                            ' Nothing is returned.
                            If TM.MCPBaseElement.TimeMember_Member Is Nothing = True Then
                                If TM.Member Is Nothing = True Then Return Nothing
                                CompleteMember = TM.Member
                            Else
                                CompleteMember = TM.MCPBaseElement.TimeMember_Member
                            End If

                            Dim cop As CPMember = TM.MCPBaseElement
                            Dim Format As String = ""
                            Dim Pomak As String = ""
                            Dim ff As Boolean = False
                            If cop.CPMemberOption = CPMember.CPOption.Format Then
                                Format = cop.MojFormat
                                Pomak = cop.MojPomak
                                co = cop
                                ff = True
                            End If
                            If cop.ParentCPMember Is Nothing = False Then
                                co = cop
                                ' Walks up the parent chain and stops at the first ancestor whose
                                ' option is Format, taking its MojFormat and MojPomak; a Format
                                ' option on cop itself is captured first and then replaced by such
                                ' an ancestor's values.
                                Do Until co.ParentCPMember Is Nothing = True
                                    If co.ParentCPMember.CPMemberOption = CPMember.CPOption.Format Then
                                        Format = co.ParentCPMember.MojFormat
                                        Pomak = co.ParentCPMember.MojPomak
                                        ff = True
                                        Exit Do
                                    End If
                                    co = co.ParentCPMember
                                Loop
                            End If

                            Dim MCPMemberBase = DirectCast(TM.MCPBaseElement, CPMember)

                            If MCPMemberBase.TimeMember_Member Is Nothing = True Then
                                Dim cptd As New CPPeriodsToDate(CompleteMember, CompleteLevel)
                            Else
                                Dim cptd As New CPPeriodsToDate(CompleteMember, CompleteLevel)
                            End If
                            ' The copy shares the same CPMember base element as the source rather
                            ' than a copy of it.
                            CompleteTimeMember = New TimeMember(CompleteMember, MCPMemberBase)
                            CompleteTimeMember.MCPBaseElement = cop
                        Else
                            ' Re-resolving through Me.Cube ties the copy to this control's cube;
                            ' any exception here, as elsewhere in this Case, makes the method
                            ' return Nothing.
                            CubeMember = Me.Cube.MemberFromUniqueName(TM.Member.UniqueName)
                            CompleteTimeMember = New TimeMember(CubeMember, Nothing)
                        End If

                        ' Each period-to-date entry is recreated against the rebuilt member, so
                        ' only its Level is carried over and the entry count matches the source.
                        For Each cps As CPPeriodsToDate In TM.CPPeriodsToDates
                            Dim cpPTD As CPPeriodsToDate
                            If TM.MCPBaseElement Is Nothing = False AndAlso TM.MCPBaseElement.GetType Is GetType(CPMember) Then
                                cpPTD = New CPPeriodsToDate(CompleteMember, CompleteLevel)
                            Else
                                Dim CompleteLevel_null As Level = Nothing
                                cpPTD = New CPPeriodsToDate(CubeMember, CompleteLevel_null)
                            End If
                            cpPTD.Level = cps.Level
                            CompleteTimeMember.CPPeriodsToDates.Add(cpPTD)
                        Next

                        ' Parallel periods are copied through their collection's Clone, unlike the
                        ' period-to-date entries, which are rebuilt one by one.
                        CompleteTimeMember.CPParallelPeriods = TM.CPParallelPeriods.Clone
                        CompleteTimeMember.DefaultAction = TM.DefaultAction
                        CompleteTimeMember.IsIncluded = DirectCast(o, TimeMember).IsIncluded
                        Dim Results = CompleteTimeMember.PTDWithMemberExpression

                        o = CompleteTimeMember
                    Catch ex As Exception
                        ' Any failure while rebuilding yields Nothing instead of a partial copy,
                        ' so callers must handle a Nothing result.
                        Return Nothing
                    End Try
                Case t Is GetType(RangeMember)
                    Dim r As RangeMember = o
                    Dim r1 = r.StartMember
                    Dim r2 = r.EndMember
                    ' The new range references the same start and end members as the source; only
                    ' the range object and its period collections are new.
                    Dim rr As New RangeMember(r1, r2)
                    For Each rcp As CPPeriodsToDate In r.CPPeriodsToDates
                        ' Period-to-date entries on a range are anchored on the end member with no
                        ' level passed in, then given the source entry's Level.
                        Dim nrcp As New CPPeriodsToDate(r.EndMember, Nothing)
                        nrcp.Level = rcp.Level
                        rr.CPPeriodsToDates.Add(nrcp)
                    Next
                    For Each cps As CPParallelPeriod In r.CPParallelPeriods
                        With cps
                            Dim PeriodLevel As Level
                            PeriodLevel = .Level
                            ' Each parallel period is recreated with the new range as its owner,
                            ' keeping the source's level, lag and option, so the copy does not
                            ' point back at the original range.
                            Dim ncs As New CPParallelPeriod(rr, PeriodLevel, cps.Lag, cps.CPParallelPeriodOption)
                            .Level = PeriodLevel
                            rr.CPParallelPeriods.Add(ncs)
                        End With
                    Next
                    rr.DefaultAction = r.DefaultAction
                    rr.IsIncluded = DirectCast(o, RangeMember).IsIncluded
                    o = rr

                Case t Is GetType(Measure)
                    Dim pomM As CPMeasureGroup = DirectCast(o, Measure).MeasureGroup
                    ' A fresh Local-scope measure in the source's measure group takes the source's
                    ' settings through Clone, with the three string arguments left empty.
                    Dim newM As New Measure(pomM, MeasureScopeEnum.Local)
                    o = newM.Clone(DirectCast(o, Measure), "", "", "")
                Case t Is GetType(CPMeasureGroup)
                    o = DirectCast(o, CPMeasureGroup).Clone(o)
                Case t Is GetType(LocalCalculatedMember)
                    ' Calculated members, calculated sets and named sets are cloned under their
                    ' existing Name.
                    o = DirectCast(o, LocalCalculatedMember).Clone(o, DirectCast(o, LocalCalculatedMember).Name)
                Case t Is GetType(LocalCalculatedSet)
                    o = DirectCast(o, LocalCalculatedSet).Clone(o, DirectCast(o, LocalCalculatedSet).Name)
                Case t Is GetType(NamedSet)
                    o = DirectCast(o, NamedSet).Clone(o, DirectCast(o, NamedSet).Name)
                Case t Is GetType(CPInnerQuery)
                    o = DirectCast(o, CPInnerQuery).Clone
                Case Else
                    ' Unrecognised types come back as the original reference, so the caller then
                    ' shares that object with the drag source.
                    Return oo
            End Select
            Return o
        End Function
#End Region

    End Class
End Namespace
