' Builds MDX queries that isolate a chosen table cell or member. Each GetIsolateMdx overload asks
' a QueryTableResult for the isolating set or sets, prunes calculated members from the WITH
' clause, and rebuilds WITH/SELECT/FROM/WHERE from the original query's parts, with "|" between
' pieces, before passing the text to OptimizeMdxCommand. OnIsolateCell is the menu handler. It
' picks either the live QueryTableResult or one rebuilt from stored table-operations base MDX, and
' dispatches on the menu item's Tag type to the matching overload. It then names the new
' query-history entry and runs the result through ExecuteInternalQuery. The pruning removes
' entries from qtr.QueryWithMembers, so it changes the result object passed in, which defaults to
' Me.QueryTableResult.
#Region " Imports statements "


Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Chart
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Dimensions
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Dimensions.Resources
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parsers
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsers

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Members Variables "

#Region " Source Events "

#End Region 'Source Events

#Region " Cube Player Table Management Operations "

#Region " Isolate Cell "

        ''' <summary>
        ''' Wraps an ADOMD member into a TableMember, with its parent level from the current cube
        ''' and its table axis, and lets the drill-down helper of the current QueryTableResult build
        ''' the isolating MDX; the GetIsolateMdx overloads below are not used on this path.
        ''' </summary>
        Friend Function GetIsolateMdxForExternalSource(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
            Return Me.QueryTableResult.QueryDrillDown.GetIsolateMdx(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMember, Me.mvarCurrentCube.GetParentLevel(MyMember), GetTableAxisIndex(MyMember)))
        End Function
        ''' <summary>
        ''' Same route for a parsed table member; here only the member itself is given to the
        ''' TableMember constructor.
        ''' </summary>
        Friend Function GetIsolateMdxForExternalSource(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) As String
            Return Me.QueryTableResult.QueryDrillDown.GetIsolateMdx(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMember))
        End Function

        ''' <summary>
        ''' Builds a query isolating a multi-member cell. It returns an empty string when no column
        ''' set comes back or the result has no axes. Otherwise the text has the shape
        ''' WITH|...|SELECT|[NON EMPTY|]set|ON AXIS(0)|[,|...|ON AXIS(1)|]FROM|cube|[WHERE|slicer]
        ''' before OptimizeMdxCommand.
        ''' </summary>
        Friend Function GetIsolateMdx(ByVal MyMdxTableCellMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers, ByVal qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult) As String
            Dim ResultMDX As String = String.Empty
            Dim TableHorizontalAxisMDX As String = String.Empty
            Dim WithClause As String = String.Empty
            Dim IsolateCellMDX As String = String.Empty
            Dim MyQueryWithMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
            Dim i As Integer

            ' A Nothing qtr means the table's current result is used, and the WITH pruning below
            ' then edits that shared object.
            If qtr Is Nothing Then
                qtr = Me.QueryTableResult
            End If

            ' ResultMDX and TableHorizontalAxisMDX are read back after this call as the
            ' column-axis set and the optional row-axis set; an empty column set aborts the whole
            ' build.
            qtr.GetIsolateMdxCommand(MyMdxTableCellMembers, ResultMDX, TableHorizontalAxisMDX)
            If ResultMDX = "" Then
                Return String.Empty
            End If
            ' If the original query has no WITH text, no pruning is tried and no WITH section is
            ' written.
            If qtr.WithClause <> "" Then
                WithClause = qtr.WithClause
            End If
            ' Checked before axis 0 is read below, so QueryAxisObjects(0) exists from here on.
            If qtr.QueryAxisObjects.Count = 0 Then
                Return String.Empty
            End If


            If WithClause <> "" Then
                Dim ExpressionContent As String = String.Empty
                Try

                    ' Fills qtr.QueryWithMembers from the WITH clause so calculated members can be
                    ' looked up by unique name.
                    qtr.ExtractWithMembers()
                    If qtr.QueryWithMembers.Count <= 0 Then Exit Try
                    If MyMdxTableCellMembers Is Nothing Then Exit Try
                    If MyMdxTableCellMembers.Count <= 0 Then Exit Try
                    Dim SpCps As New GarroTix.Strings.CPStrings
                    ' Splits the cell members: calculated ones add their expression text to
                    ' ExpressionContent, and the rest go into SpCps.
                    For i = 0 To MyMdxTableCellMembers.Count - 1
                        If Not qtr.QueryWithMembers(MyMdxTableCellMembers(i).UniqueName) Is Nothing Then
                            ExpressionContent = ExpressionContent & " " & qtr.QueryWithMembers(MyMdxTableCellMembers(i).UniqueName).Expression
                        Else
                            SpCps.Add(MyMdxTableCellMembers(i).UniqueName)
                        End If
                    Next
                    If SpCps.Count = 0 Then Exit Try

                    ' Walks SpCps in order. The first name found inside ExpressionContent ends the
                    ' walk, and each earlier name is removed from QueryWithMembers if present
                    ' there.
                    For i = 0 To SpCps.Count - 1

                        ' Reset on every pass; it only matters on the pass that sets it, because
                        ' that pass also leaves the loop.
                        Dim rMessageBox As Boolean = False
                        If ExpressionContent.Contains(SpCps(i)) Then
                            rMessageBox = True
                            Exit For
                        End If


                        If rMessageBox = False Then
                            If Not qtr.QueryWithMembers(SpCps(i)) Is Nothing Then
                                qtr.QueryWithMembers.Remove(qtr.QueryWithMembers(SpCps(i)))
                            End If
                        End If

                    Next

                    ' Rebuilds the WITH text from the remaining members, each expression led by a
                    ' space and followed by the | marker; an early Exit Try skips this and keeps
                    ' qtr.WithClause as it was.
                    WithClause = String.Empty
                    If qtr.QueryWithMembers.Count > 0 Then
                        For Each MyQueryWithMember In qtr.QueryWithMembers
                            WithClause = WithClause & " " & MyQueryWithMember.Expression & "|"
                        Next
                    End If

                Catch ex As Exception
                End Try
            End If
            ' Construct MDX command
            If WithClause <> "" Then
                ' Exceptions in the pruning are swallowed, so the WITH text used here is whatever
                ' WithClause held at that moment, possibly only part of the rebuilt list.
                IsolateCellMDX = IsolateCellMDX & "WITH" & "|" & WithClause & "|"
            End If
            IsolateCellMDX = IsolateCellMDX & "SELECT" & "|"
            ' NON EMPTY is kept only if the original axis 0 clause starts with it. The trimmed
            ' clause's first nine characters are upper-cased and compared, so " non empty
            ' {[Time].Members}" matches while "{[Time].Members}" does not.
            If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
            End If
            IsolateCellMDX = IsolateCellMDX & ResultMDX & "|" & "ON AXIS(0)" & "|"
            ' The row axis is written only when GetIsolateMdxCommand produced a row set; its NON
            ' EMPTY flag comes from the original axis 1, which is checked only when that axis
            ' exists.
            If TableHorizontalAxisMDX <> "" Then
                IsolateCellMDX = IsolateCellMDX & "," & "|"
                If qtr.QueryAxisObjects.Count > 1 Then
                    If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                        IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
                    End If
                End If
                IsolateCellMDX = IsolateCellMDX & TableHorizontalAxisMDX & "|"
                IsolateCellMDX = IsolateCellMDX & "ON AXIS(1)" & "|"
            End If

            IsolateCellMDX = IsolateCellMDX & "FROM" & "|"

            ' Cube name and WHERE slicer are copied from qtr unchanged, so the isolated query
            ' keeps the original cube and filter context.
            IsolateCellMDX = IsolateCellMDX & qtr.CubeName & "|"
            If qtr.WhereClause <> "" Then
                IsolateCellMDX = IsolateCellMDX & "WHERE" & "|" & qtr.WhereClause
            End If
            ' The assembled text, still carrying the | markers, goes through OptimizeMdxCommand,
            ' and that output is returned.
            IsolateCellMDX = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(IsolateCellMDX)
            Return IsolateCellMDX
        End Function

        ''' <summary>
        ''' Same algorithm as the QueryTableParserMembers overload, applied to cell members from an
        ''' ADOMD cellset; GetIsolateMdxCommand resolves to the overload for this collection type.
        ''' </summary>
        Friend Function GetIsolateMdx(ByVal MyMdxTableCellMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers, ByVal qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult) As String
            Dim ResultMDX As String = ""
            Dim TableHorizontalAxisMDX As String = ""
            Dim WithClause As String = ""
            Dim IsolateCellMDX As String = ""
            Dim MyQueryWithMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
            Dim i As Integer

            If qtr Is Nothing Then
                qtr = Me.QueryTableResult
            End If

            ' Outputs are read back as in the other collection overload, and an empty column set
            ' returns an empty string.
            qtr.GetIsolateMdxCommand(MyMdxTableCellMembers, ResultMDX, TableHorizontalAxisMDX)
            If ResultMDX = "" Then
                Return ""
            End If
            If qtr.WithClause <> "" Then
                WithClause = qtr.WithClause
            End If
            ' Axis 0 is indexed without a further check later, so a result with no axes returns
            ' early.
            If qtr.QueryAxisObjects.Count = 0 Then
                Return ""
            End If

            If WithClause <> "" Then
                Dim ExpressionContent As String = ""
                Try

                    qtr.ExtractWithMembers()
                    If qtr.QueryWithMembers.Count <= 0 Then Exit Try
                    If MyMdxTableCellMembers Is Nothing Then Exit Try
                    If MyMdxTableCellMembers.Count <= 0 Then Exit Try
                    Dim SpCps As New GarroTix.Strings.CPStrings
                    For i = 0 To MyMdxTableCellMembers.Count - 1
                        If Not qtr.QueryWithMembers(MyMdxTableCellMembers(i).UniqueName) Is Nothing Then
                            ExpressionContent = ExpressionContent & " " & qtr.QueryWithMembers(MyMdxTableCellMembers(i).UniqueName).Expression
                        Else
                            SpCps.Add(MyMdxTableCellMembers(i).UniqueName)
                        End If
                    Next
                    If SpCps.Count = 0 Then Exit Try

                    ' Pruning walk identical to the other overload; it stops at the first name
                    ' that appears in the collected calculated expressions.
                    For i = 0 To SpCps.Count - 1

                        Dim rMessageBox As Boolean = False

                        If ExpressionContent.Contains(SpCps(i)) Then
                            rMessageBox = True
                            Exit For
                        End If

                        If rMessageBox = False Then
                            If Not qtr.QueryWithMembers(SpCps(i)) Is Nothing Then
                                qtr.QueryWithMembers.Remove(qtr.QueryWithMembers(SpCps(i)))
                            End If
                        End If

                    Next

                    WithClause = ""
                    If qtr.QueryWithMembers.Count > 0 Then
                        For Each MyQueryWithMember In qtr.QueryWithMembers
                            WithClause = WithClause & " " & MyQueryWithMember.Expression & "|"
                        Next
                    End If

                Catch ex As Exception
                End Try
            End If
            ' Construct MDX command
            If WithClause <> "" Then
                IsolateCellMDX = IsolateCellMDX & "WITH" & "|" & WithClause & "|"
            End If
            IsolateCellMDX = IsolateCellMDX & "SELECT" & "|"
            ' Nine-character, case-insensitive prefix test on the original axis 0 clause, as in
            ' the other overload.
            If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
            End If
            IsolateCellMDX = IsolateCellMDX & ResultMDX & "|" & "ON AXIS(0)" & "|"
            If TableHorizontalAxisMDX <> "" Then
                IsolateCellMDX = IsolateCellMDX & "," & "|"
                If qtr.QueryAxisObjects.Count > 1 Then
                    If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                        IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
                    End If
                End If
                IsolateCellMDX = IsolateCellMDX & TableHorizontalAxisMDX & "|"
                IsolateCellMDX = IsolateCellMDX & "ON AXIS(1)" & "|"
            End If

            IsolateCellMDX = IsolateCellMDX & "FROM" & "|"

            IsolateCellMDX = IsolateCellMDX & qtr.CubeName & "|"
            If qtr.WhereClause <> "" Then
                IsolateCellMDX = IsolateCellMDX & "WHERE" & "|" & qtr.WhereClause
            End If
            IsolateCellMDX = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(IsolateCellMDX)
            Return IsolateCellMDX
        End Function
        ''' <summary>
        ''' Isolates one member rather than a cell. Unlike the collection overloads, it keeps the
        ''' original query's other axis untouched and carries over the dimension properties string
        ''' of the axis it replaces. Which axis is replaced depends on the member's TableAxisIndex.
        ''' It returns an empty string when GetIsolateMdxCommand gives no set.
        ''' </summary>
        Friend Function GetIsolateMdx(ByVal MyMdxTableCellMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByVal qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult) As String
            Dim IsolateCellMDX As String
            Dim IsolateMdx As String = ""
            IsolateCellMDX = ""
            Dim WithClause As String = ""
            Dim MyQueryWithMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
            Dim i As Integer

            If qtr Is Nothing Then
                qtr = Me.QueryTableResult
            End If


            ' Here the set comes back as the return value instead of through parameters.
            IsolateMdx = qtr.GetIsolateMdxCommand(MyMdxTableCellMember)
            If IsolateMdx <> "" Then

                If qtr.WithClause <> "" Then
                    WithClause = qtr.WithClause
                End If

                If WithClause <> "" Then
                    Dim ExpressionContent As String = ""
                    Try

                        Dim MyMdxTableCellMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = Nothing
                        qtr.ExtractWithMembers()
                        If qtr.QueryWithMembers.Count <= 0 Then Exit Try
                        ' The members returned for the isolated member are the candidates for
                        ' pruning; an empty or missing list leaves the WITH clause as it was.
                        MyMdxTableCellMembers = qtr.GetDimensionMembers(MyMdxTableCellMember, True)
                        If MyMdxTableCellMembers Is Nothing Then Exit Try
                        If MyMdxTableCellMembers.Count <= 0 Then Exit Try
                        Dim SpCps As New GarroTix.Strings.CPStrings
                        ' Only the isolated member's own expression is searched, so only
                        ' calculated members it names directly by unique name can stop the
                        ' pruning.
                        If Not qtr.QueryWithMembers(MyMdxTableCellMember.UniqueName) Is Nothing Then
                            ExpressionContent = qtr.QueryWithMembers(MyMdxTableCellMember.UniqueName).Expression
                        End If

                        ' Collects the calculated members other than the isolated one; the
                        ' self-check compares unique names case-insensitively, so "[M].[a]" and
                        ' "[M].[A]" count as the same member.
                        For i = 0 To MyMdxTableCellMembers.Count - 1
                            If Not MyMdxTableCellMembers(i).UniqueName.ToUpper.Equals(MyMdxTableCellMember.UniqueName.ToUpper) Then
                                If Not (qtr.QueryWithMembers(MyMdxTableCellMembers(i).UniqueName) Is Nothing) Then
                                    SpCps.Add(MyMdxTableCellMembers(i).UniqueName)
                                End If
                            End If
                        Next
                        If SpCps.Count = 0 Then Exit Try

                        ' Worked case: the isolated member's expression mentions [M].[B], and
                        ' SpCps holds [M].[C], [M].[B], [M].[D]. [M].[C] is removed, then [M].[B]
                        ' is found and ends the loop, so [M].[D] stays in the WITH clause; with
                        ' [M].[B] first, nothing is removed.
                        For i = 0 To SpCps.Count - 1

                            Dim rMessageBox As Boolean = False

                            If ExpressionContent.Contains(SpCps(i)) Then
                                rMessageBox = True
                                Exit For
                            End If

                            If rMessageBox = False Then
                                If Not qtr.QueryWithMembers(SpCps(i)) Is Nothing Then
                                    qtr.QueryWithMembers.Remove(qtr.QueryWithMembers(SpCps(i)))
                                End If
                            End If

                        Next

                        WithClause = ""
                        If qtr.QueryWithMembers.Count > 0 Then
                            For Each MyQueryWithMember In qtr.QueryWithMembers
                                WithClause = WithClause & " " & MyQueryWithMember.Expression & "|"
                            Next
                        End If

                    Catch ex As Exception
                    End Try
                End If
                ' Construct MDX command
                If WithClause <> "" Then
                    IsolateCellMDX = IsolateCellMDX & "WITH" & "|" & WithClause & "|"
                End If
                IsolateCellMDX = IsolateCellMDX & "SELECT" & "|"

                ' For Columns, the isolated set replaces axis 0 and axis 1 is copied verbatim. For
                ' Rows, axis 0 is copied verbatim and the set replaces axis 1, which is written
                ' only when the original has a second axis. Any other TableAxisIndex writes no
                ' axes after SELECT.
                Select Case MyMdxTableCellMember.TableAxisIndex

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.ColumnsAxis
                        If qtr.QueryAxisObjects.Count > 0 Then
                            If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                                IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
                            End If
                            IsolateCellMDX = IsolateCellMDX & IsolateMdx & "|"

                            ' The dimension properties string found in the original axis 0 clause
                            ' is appended after the isolated set, before ON AXIS(0).
                            Dim lDimensionProperties As String = GetDimensionPropertiesString(qtr.QueryAxisObjects(0).AxisClause)
                            If lDimensionProperties <> "" Then
                                IsolateCellMDX = IsolateCellMDX & lDimensionProperties & "|"
                            End If

                            IsolateCellMDX = IsolateCellMDX & "ON AXIS(0)" & "|"
                        End If

                        If qtr.QueryAxisObjects.Count > 1 Then
                            IsolateCellMDX = IsolateCellMDX & "," & "|"
                            IsolateCellMDX = IsolateCellMDX & qtr.QueryAxisObjects(1).AxisClause & "|"
                            IsolateCellMDX = IsolateCellMDX & "ON AXIS(1)" & "|"
                        End If

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.RowsAxis
                        ' The original axis 0 clause goes in whole, including any NON EMPTY of its
                        ' own.
                        IsolateCellMDX = IsolateCellMDX & qtr.QueryAxisObjects(0).AxisClause & "|"
                        IsolateCellMDX = IsolateCellMDX & "ON AXIS(0)" & "|"

                        If qtr.QueryAxisObjects.Count > 1 Then

                            IsolateCellMDX = IsolateCellMDX & "," & "|"

                            If Microsoft.VisualBasic.Left(Trim(qtr.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                                IsolateCellMDX = IsolateCellMDX & "NON EMPTY" & "|"
                            End If

                            IsolateCellMDX = IsolateCellMDX & IsolateMdx & "|"

                            ' Same carry-over as for columns, taken from the original axis 1
                            ' clause.
                            Dim lDimensionProperties As String = GetDimensionPropertiesString(qtr.QueryAxisObjects(1).AxisClause)
                            If lDimensionProperties <> "" Then
                                IsolateCellMDX = IsolateCellMDX & lDimensionProperties & "|"
                            End If
                            IsolateCellMDX = IsolateCellMDX & "ON AXIS(1)" & "|"
                        End If

                End Select

                IsolateCellMDX = IsolateCellMDX & "FROM" & "|"

                IsolateCellMDX = IsolateCellMDX & qtr.CubeName & "|"
                If qtr.WhereClause <> "" Then
                    IsolateCellMDX = IsolateCellMDX & "WHERE" & "|" & qtr.WhereClause
                End If
                ' Only reached with a non-empty set; otherwise IsolateCellMDX stays empty and is
                ' returned as such.
                IsolateCellMDX = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(IsolateCellMDX)
            End If
            Return IsolateCellMDX
        End Function


        ''' <summary>
        ''' Context-menu handler for isolating a cell. A Nothing sender jumps straight to DCell and
        ''' does nothing. Any sender that is not a ToolStripMenuItem carrying a Tag also returns
        ''' without effect.
        ''' </summary>
        Private Sub OnIsolateCell(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim IsolateMdx As String = String.Empty
            Dim mi As System.Windows.Forms.ToolStripMenuItem
            Dim FinalTableResultBase_MDX As String

            If sender Is Nothing Then
                GoTo DCell
            End If
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
            mi = CType(sender, System.Windows.Forms.ToolStripMenuItem)
            If mi Is Nothing Then Exit Sub
            If mi.Tag Is Nothing Then Exit Sub
            If Not Me.mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing
            End If

            ' A fresh history entry is created for every isolate request before any MDX is built;
            ' its names are filled in per Tag type below.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(Me.mvarQueryHistories.Parent, 21)
            Dim lqtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

            ' When table operations are active and a base MDX was stored under
            ' TableOperationsBaseMDX, a new QueryTableResult is parsed from that base MDX. It gets
            ' the current cube, hierarchies, display mode and operations list. Otherwise the live
            ' result and its original MDX are used.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                FinalTableResultBase_MDX = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                lqtr = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, FinalTableResultBase_MDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                lqtr.DisplayMode = QueryTableResult.DisplayMode
                lqtr.TableOperationsList = QueryTableResult.TableOperationsList

                'Re-Add requested calculations
                Try

                    Dim tableOperationsRequest As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")

                    Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                    ' Copies the current measures except those whose caption contains SUMA_STRING
                    ' or AVG_STRING; any exception here is swallowed, leaving the measures added
                    ' so far.
                    For Each m In QueryTableResult.QueryMeasures
                        If Not m.MeasureCaption.Contains(SUMA_STRING) AndAlso Not m.MeasureCaption.Contains(AVG_STRING) Then
                            lqtr.QueryMeasures.Add(m)
                        End If
                    Next

                Catch omeex As Exception

                End Try

            Else
                lqtr = QueryTableResult
                FinalTableResultBase_MDX = QueryTableResult.OrginalMdx
            End If


            ' Select Case True dispatches on the exact runtime type of the Tag; a Tag of any other
            ' type leaves IsolateMdx empty, so no query runs.
            Select Case True

                Case mi.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                    Dim MyMdxTableCellMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = DirectCast(mi.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                    If MyMdxTableCellMembers Is Nothing Then Exit Sub
                    IsolateMdx = GetIsolateMdx(MyMdxTableCellMembers, lqtr)
                    mvarQueryInternalBase.ShortName = "Cell"
                    mvarQueryInternalBase.ItemUniqueName = "Cell"
                    mvarQueryInternalBase.FriendlyName = "Isolate (Cell)"
                    ' When the collection carries a Tag, its string form becomes part of the
                    ' friendly name, e.g. Tag "Sales" gives "Isolate Cell(Sales)"; if CStr throws,
                    ' the default name is kept.
                    If Not MyMdxTableCellMembers.Tag Is Nothing Then
                        Try
                            mvarQueryInternalBase.FriendlyName = "Isolate Cell" & "(" & CStr(MyMdxTableCellMembers.Tag) & ")"
                        Catch exNoMore As Exception

                        End Try
                    End If

                Case mi.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                    Dim MyMdxTableCellMembers_Adomd As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers = DirectCast(mi.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                    If MyMdxTableCellMembers_Adomd Is Nothing Then Exit Sub
                    IsolateMdx = GetIsolateMdx(MyMdxTableCellMembers_Adomd, lqtr)
                    mvarQueryInternalBase.ShortName = "Cell"
                    mvarQueryInternalBase.ItemUniqueName = "Cell"
                    mvarQueryInternalBase.FriendlyName = "Isolate ( Cell )"
                    ' Same naming rule as the other branch, starting from the default "Isolate (
                    ' Cell )".
                    If Not MyMdxTableCellMembers_Adomd.Tag Is Nothing Then
                        Try
                            mvarQueryInternalBase.FriendlyName = "Isolate Cell" & "(" & CStr(MyMdxTableCellMembers_Adomd.Tag) & ")"
                        Catch exNoMore As Exception

                        End Try
                    End If

            End Select

            ' With TestingMod_SumAndAverage on, the base MDX chosen above is stored both in the
            ' style values and in TableOperationsBaseMDX, then handed with lqtr to
            ' AdditionalRowsAndColumnsCalculation; this runs even when no isolate MDX was built.
            If Me.TestingMod_SumAndAverage Then
                Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", FinalTableResultBase_MDX)
                TableOperationsBaseMDX = FinalTableResultBase_MDX

                FinalTableResultBase_MDX = Me.AdditionalRowsAndColumnsCalculation(sender, e, lqtr, FinalTableResultBase_MDX)
            End If

            ' The isolate query runs only when one was built, and mvarQueryInternalBase is already
            ' named by this point.
            If Not IsolateMdx = "" Then
                Me.ExecuteInternalQuery(IsolateMdx, False)
            End If
' Target of the early jump for a Nothing sender.
DCell:
        End Sub

#End Region

#Region " Electre Fact "

#End Region

#End Region

#End Region

    End Class

End Namespace
