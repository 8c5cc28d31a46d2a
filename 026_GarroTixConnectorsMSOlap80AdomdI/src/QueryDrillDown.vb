' Turns a click on a pivot table into a new MDX SELECT statement by rereading the text pieces of
' the current QueryResult and putting them back together with one axis rewritten. Each public
' method takes the same path. It splits the column and row axis objects into a bare set string and
' a DIMENSION PROPERTIES list, then picks a branch from the axis the clicked member or cell sits
' on. It wraps that axis set in an MDX set function such as Filter, DrilldownMember,
' DrilldownLevel, TopCount or Order, and restates the other axis as it was. It then adds FROM and
' WHERE, runs the pipe-separated text through OptimizeMdxCommand, and adds an optional CELL
' PROPERTIES tail. The methods read the QueryResult given to the constructor and no other instance
' state, so no order of calls is needed. For servers reported as MSOLAPServer_2005, the two ranked
' level drills hand off to private helpers that ask the axis object for a ranked descendant set
' and insert it through QueryResult.GetInsertDimensionMdx.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Ui.Components
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Extensions
Imports System.Text


''' <summary>
''' Builds a new MDX statement for one pivot action from the current QueryResult. Every method
''' rereads WithClause, the axis sets, CubeName, WhereClause and CellPropertiesClause at call time,
''' so nothing is cached between calls.
''' </summary>
Public Class QueryDrillDown
    Inherits BaseObject

#Region "New and Initialize"
    ''' <summary>
    ''' Keeps the caller's QueryResult object itself. Changes made to it later show up in every
    ''' query built afterwards.
    ''' </summary>
    Public Sub New(ByRef MyQueryResult As QueryResult)
        ' ByRef only allows this constructor to reassign the caller's variable, and it never does.
        ' The field ends up pointing at the same QueryResult object that a ByVal parameter would
        ' have given, so the caller and this builder share one instance.
        mvarQueryResult = MyQueryResult
    End Sub
#End Region
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            ' A fixed tag that is the same for every instance, whichever QueryResult it wraps.
            ' Code that switches on ObjectTypeEnum uses it to tell this builder apart from other
            ' BaseObject types.
            Return ObjectTypeEnum.QueryDrillDown
        End Get
    End Property
    ''' <summary>
    ''' GetType returns the runtime type, so a derived class reports its own name here.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return MyClass.GetType.Name
        End Get
    End Property

#Region "Private variables"
    Private mvarDrillDownSetColumnMembers() As String
    Private mvarDrillDownSetRowMembers() As String
    Private mvarDrillDownSetColumnMenuItems() As String
    Private mvarDrillDownSetRowMenuItems() As String
    Private mvarDrillDownLevelColumnMembers() As String
    Private mvarDrillDownLevelRowMembers() As String
    Private mvarDrillDownLevelColumnMenuItems() As String
    Private mvarDrillDownLevelRowMenuItems() As String
    Private mvarDrillDownMemberColumnMembers() As String
    Private mvarDrillDownMemberRowMembers() As String
    Private mvarDrillDownMemberColumnMenuItems() As String
    Private mvarDrillDownMemberRowMenuItems() As String
#End Region

#Region "Properties"
#Region "Drill Down Isolate"
    ''' <summary>
    ''' Set only in the constructor. Every Me.QueryResult read in the builders below goes through
    ''' this field, so if Nothing was passed in, the first QueryAxisObjects access in any method
    ''' raises a NullReferenceException.
    ''' </summary>
    Private mvarQueryResult As QueryResult
    Public ReadOnly Property QueryResult() As QueryResult
        Get
            QueryResult = mvarQueryResult
        End Get
    End Property
#End Region
#End Region


#Region "Methods"
    ''' <summary>
    ''' Restricts the clicked member's axis to the descendants of MySuffix applied to that member.
    ''' The other axis is restated unchanged. An empty string comes back when the needed axes are
    ''' missing.
    ''' </summary>
    Public Function GetIsolateParentMdx(ByVal MyMdxTableCellMember As QueryTableParserMember, Optional ByVal MySuffix As String = ".Parent") As String
        ' Each call creates its own StringBuilder, so two calls never share partial text. Each
        ' Append below adds a fragment that usually ends in the pipe separator, and ToString is
        ' taken only once, just before OptimizeMdxCommand.
        Dim mvarBuilder As New System.Text.StringBuilder(String.Empty)
        Dim mvarMdxCommand As String

        ' All four axis strings start empty. The Select below treats an empty members string as a
        ' missing axis, which is how a query with one axis, or none, makes the row branch (or both
        ' branches) fall through to String.Empty.
        Dim mvarAxis1Members As String = String.Empty
        Dim mvarAxis0Properties As String = String.Empty
        Dim mvarAxis0Members As String = String.Empty
        Dim mvarAxis1Properties As String = String.Empty

        ' Count > 0 is taken to mean the column axis exists, and Count > 1 that the row axis
        ' exists as well. An empty collection leaves both strings empty, and no query is built.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            ' Each axis is split into its bare set and its DIMENSION PROPERTIES list, so the set
            ' can be wrapped in a function and the properties reattached after it.
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            ' The property list is read with DimensionPropertiesString(True) and kept apart from
            ' the set. The builder writes the DIMENSION PROPERTIES keyword itself, just before
            ' this text. The += acts as plain assignment because the variable is still empty at
            ' this point.
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        ' This test stands on its own and is not nested. With exactly one axis object, the row
        ' strings stay empty. The row branch then returns String.Empty, and the column branch
        ' leaves out the ON AXIS(1) clause.
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' A column action needs only axis 0. A row action needs both axes, because axis 0 must be
        ' restated before axis 1.
        Select Case MyMdxTableCellMember.TableAxisIndex
            ' A column click rewrites axis 0 only. A TableAxisIndex value that matches neither
            ' Case skips both branches, so the method returns String.Empty.
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    ' The WITH clause goes first so that calculated members it defines can be
                    ' referenced in the axis sets.
                    If Me.QueryResult.WithClause <> "" Then
                        ' The WITH text is copied unchanged and followed by a separator, so SELECT
                        ' starts a fresh fragment after any calculated members or named sets.
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    ' Every fragment ends with "|" as a separator, and the whole string goes
                    ' through OptimizeMdxCommand before use. New fragments must follow the same
                    ' convention.
                    mvarBuilder.Append("SELECT|")

                    ' NON EMPTY is placed in front of the rewritten set, so empty tuples are
                    ' removed after the Filter has run.
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' Filter(set, condition) goes through the axis tuples in their current order
                    ' and keeps those for which the condition is true. The columns that survive
                    ' therefore keep their original left-to-right order.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    ' The set text is appended exactly as read, with no separator after it. The
                    ' next fragment starts with its own pipe, which keeps the comma apart from the
                    ' set's closing brace.
                    mvarBuilder.Append(mvarAxis0Members)
                    mvarBuilder.Append("|, |")
                    ' IsAncestor does not count a member as its own ancestor. With the default
                    ' ".Parent" suffix and a click on [Geo].[Europe].[France], the axis keeps
                    ' France, its siblings and everything below them. Europe itself and members
                    ' outside Europe are dropped. An empty MySuffix keeps only the members below
                    ' France.
                    mvarBuilder.Append("IsAncestor( " & MyMdxTableCellMember.UniqueName & MySuffix & "," & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember ) |")
                    ' Closes the Filter call. The property list and ON AXIS(0) must follow this
                    ' parenthesis. Written before it, they would land inside the function's
                    ' argument list.
                    mvarBuilder.Append(")|")
                    ' DIMENSION PROPERTIES follows the whole rewritten set, so the axis keeps the
                    ' properties the original query asked for.
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    ' The leading "|" separates the ON AXIS clause from the preceding set or
                    ' property list.
                    mvarBuilder.Append("|ON AXIS(0)|")
                    ' When the query has no row axis, the ON AXIS(1) clause is left out entirely.
                    If mvarAxis1Members <> "" Then
                        ' The comma between the two axis specifications is written only when a row
                        ' set exists, so a query with one axis ends its SELECT list at ON AXIS(0).
                        mvarBuilder.Append(",|")
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarBuilder.Append("NON EMPTY|")
                        End If
                        ' Axis 1 is restated with no wrapper. Its NON EMPTY flag comes from
                        ' IsNonEmptyDefinedOnRow, separately from the column flag used above.
                        mvarBuilder.Append(mvarAxis1Members)
                        If mvarAxis1Properties <> "" Then
                            mvarBuilder.Append("DIMENSION PROPERTIES|")
                            mvarBuilder.Append(mvarAxis1Properties & "|")
                        End If
                        ' Uses the same leading-pipe form as ON AXIS(0), so ON AXIS(1) stays apart
                        ' from the last set or property fragment.
                        mvarBuilder.Append("|ON AXIS(1)|")
                    End If
                    ' FROM always follows the last axis, and WHERE comes after it with no trailing
                    ' separator.
                    mvarBuilder.Append("FROM|")
                    ' CubeName is inserted verbatim between FROM and the optional WHERE, followed
                    ' by a separator.
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        ' The slicer text is appended with no closing pipe, so it is the last
                        ' fragment passed to OptimizeMdxCommand. Any fragment added after this one
                        ' would need its own leading separator.
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    ' CELL PROPERTIES is appended after OptimizeMdxCommand, using line breaks
                    ' instead of "|", so it never passes through that step.
                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        ' Example: with CellPropertiesClause set to "VALUE, FORMATTED_VALUE", the
                        ' optimized statement is followed by a blank line, then the line CELL
                        ' PROPERTIES, then the line VALUE, FORMATTED_VALUE.
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If

                    ' Returning from inside the Case means the String.Empty at the end is reached
                    ' only when the axis check failed.
                    Return mvarMdxCommand
                End If

            ' A row click rewrites axis 1. Axis 0 is written out in full before it, so both axes
            ' are needed.
            Case TableAxisIndexEnum.AxisIndexRow
                ' Row mirror: axis 0 is restated as it was, and only axis 1 is filtered.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    mvarBuilder.Append("SELECT|")

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' Axis 0 is copied as read, with its own NON EMPTY flag and properties, so the
                    ' columns of the new query match the current one exactly.
                    mvarBuilder.Append(mvarAxis0Members)
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(0)|")
                    ' Separator between the ON AXIS(0) clause and the row specification that
                    ' follows.
                    mvarBuilder.Append(",|")

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If

                    ' Only the row set is wrapped here. When the row axis crosses several
                    ' hierarchies, the condition reads only the clicked member's hierarchy through
                    ' HierarchyUniqueName. Each tuple is judged by that one member and keeps its
                    ' other members with it.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    mvarBuilder.Append(mvarAxis1Members)
                    mvarBuilder.Append("|, |")
                    ' The same IsAncestor test as on the columns, applied to the row set.
                    mvarBuilder.Append("IsAncestor( " & MyMdxTableCellMember.UniqueName & MySuffix & "," & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember ) |")

                    ' Closes the row Filter before the row property list and ON AXIS(1) are
                    ' written.
                    mvarBuilder.Append(")|")

                    If mvarAxis1Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis1Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(1)|")

                    mvarBuilder.Append("FROM|")
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If
                    ' Return point of the row branch. Together with the column return above, these
                    ' are the only exits that carry a query.
                    Return mvarMdxCommand
                End If
        End Select
        ' Reached when the required axis is missing. No CELL PROPERTIES text is returned on its
        ' own.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Keeps only the clicked member on its axis, across all other hierarchies crossed on that
    ''' axis. An empty string comes back when the needed axes are missing.
    ''' </summary>
    Public Function GetIsolateMdx(ByVal MyTableMember As ITableMember) As String
        ' Builds the same structure as GetIsolateParentMdx, but the condition is an IS comparison
        ' against the clicked member itself instead of IsAncestor on a member derived with a
        ' suffix.
        Dim mvarBuilder As New System.Text.StringBuilder(String.Empty)
        Dim mvarMdxCommand As String

        Dim mvarAxis1Members As String = String.Empty
        Dim mvarAxis0Properties As String = String.Empty
        Dim mvarAxis0Members As String = String.Empty
        Dim mvarAxis1Properties As String = String.Empty

        ' Each method reads the axis strings itself at call time, and the same four reads appear
        ' in every builder below. A change to how the axes are split has to be made in each
        ' method.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on ITableMember.TableAxis. GetIsolateParentMdx reads TableAxisIndex from a
        ' QueryTableParserMember instead, and both compare against the same two enum values.
        Select Case MyTableMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    mvarBuilder.Append("SELECT|")

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' Worked example: take axis 0 set {[Geo].[France],[Geo].[Spain]}, a click on
                    ' [Geo].[France], and SelectedCube resolving [Geo] as the hierarchy. The
                    ' result is Filter( {[Geo].[France],[Geo].[Spain]}, [Geo].CurrentMember IS
                    ' [Geo].[France] ), which leaves France as the only column.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    mvarBuilder.Append(mvarAxis0Members)
                    mvarBuilder.Append("|, |")
                    ' Only tuples whose hierarchy's CurrentMember IS the clicked member survive.
                    ' The hierarchy comes from SelectedCube.GetParentHeirarchyUniqueName.
                    mvarBuilder.Append(Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyTableMember.Member) & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|")
                    ' Closes the Filter before the column property list and the ON AXIS(0) clause.
                    mvarBuilder.Append(")|")
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(0)|")
                    If mvarAxis1Members <> "" Then
                        mvarBuilder.Append(",|")
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarBuilder.Append("NON EMPTY|")
                        End If
                        ' Rows are restated unchanged, so isolating a column keeps every row the
                        ' current query asks for.
                        mvarBuilder.Append(mvarAxis1Members)
                        If mvarAxis1Properties <> "" Then
                            mvarBuilder.Append("DIMENSION PROPERTIES|")
                            mvarBuilder.Append(mvarAxis1Properties & "|")
                        End If
                        mvarBuilder.Append("|ON AXIS(1)|")
                    End If
                    mvarBuilder.Append("FROM|")
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If

                    ' Return point of the column branch. When mvarAxis0Members was empty, control
                    ' skips this and falls through to the final String.Empty.
                    Return mvarMdxCommand
                End If

            ' A row click puts the IS filter on axis 1 and copies axis 0 unchanged.
            Case TableAxisIndexEnum.AxisIndexRow
                ' A row isolate requires both axes, because the column set is written before the
                ' filtered rows.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    mvarBuilder.Append("SELECT|")

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' The column set is written bare. The only separator after it is the leading
                    ' pipe of the ON AXIS(0) fragment, or the pipe that ends the property list.
                    mvarBuilder.Append(mvarAxis0Members)
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(0)|")
                    mvarBuilder.Append(",|")

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If

                    ' Worked example: rows {[Time].[2003],[Time].[2004]}, with [Time].[2004]
                    ' clicked and SelectedCube resolving [Time] as its hierarchy, give Filter(
                    ' {[Time].[2003],[Time].[2004]}, [Time].CurrentMember IS [Time].[2004] ),
                    ' which leaves one row.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    mvarBuilder.Append(mvarAxis1Members)
                    mvarBuilder.Append("|, |")
                    ' The same IS test as on the columns, here narrowing the row set to the
                    ' clicked member.
                    mvarBuilder.Append(Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyTableMember.Member) & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|")

                    ' Closes the row Filter. The IS condition inside it is the only change to the
                    ' row specification.
                    mvarBuilder.Append(")|")

                    If mvarAxis1Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis1Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(1)|")

                    mvarBuilder.Append("FROM|")
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    ' Only the pipe-separated text from WITH to WHERE goes through
                    ' OptimizeMdxCommand in this branch.
                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If
                    Return mvarMdxCommand

                End If

        End Select

        ' Reached when the Case matched but a needed axis string was empty, or when TableAxis held
        ' neither enum value. No CELL PROPERTIES text is attached on this path.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Removes the descendants of MySuffix applied to the clicked member from its axis. It is the
    ''' inverse of GetIsolateParentMdx.
    ''' </summary>
    Public Function GetFilterParentMdx(ByVal MyMdxTableCellMember As QueryTableParserMember, Optional ByVal MySuffix As String = ".Parent") As String
        ' Built by repeated string concatenation rather than a StringBuilder. It starts as ""
        ' because the CELL PROPERTIES step after the Select reads it whether or not a branch
        ' filled it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""


        ' The same axis split as the other builders: the bare set goes into the members string and
        ' the property list into the properties string.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        Select Case MyMdxTableCellMember.TableAxisIndex
            ' A column click rewrites axis 0 with the NOT IsAncestor condition. The rest of the
            ' statement is laid out as in GetIsolateParentMdx.
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Example with the default ".Parent" suffix, on an axis holding
                    ' [Geo].[Europe], [Geo].[Europe].[France], [Geo].[Europe].[Spain] and
                    ' [Geo].[Asia], with France clicked: France and Spain lie below Europe and are
                    ' dropped. Europe is not its own ancestor and Asia lies elsewhere, so both
                    ' stay.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    ' Appended as ", |" with no leading pipe, unlike the StringBuilder methods, so
                    ' the comma comes straight after the set text.
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' NOT IsAncestor drops every member below the clicked member's parent, which
                    ' takes the clicked member and all its siblings off the axis. The parent
                    ' itself remains.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsAncestor( " & MyMdxTableCellMember.UniqueName & MySuffix & "," & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember ) |"
                    ' Closes the Filter. With MySuffix set to "", the condition reads NOT
                    ' IsAncestor([Geo].[Europe].[France], ...). That removes only the members
                    ' below France and leaves France and its siblings in place.
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Axis 1 is restated unchanged, with its own NON EMPTY flag and property
                        ' list.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Only a branch that passed its axis check reaches OptimizeMdxCommand. A
                    ' skipped branch leaves mvarMdxCommand as "".
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If


            ' A row click applies the same NOT IsAncestor condition to axis 1 and restates axis 0
            ' first.
            Case TableAxisIndexEnum.AxisIndexRow
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is copied as read, so excluding rows never changes the
                    ' columns.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' Example: with ".Parent" and the row [Time].[2004].[Q2] clicked, every
                    ' quarter under 2004 leaves the rows, while [Time].[2004] itself and the other
                    ' years stay.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' Row version of the same exclusion. Only axis 1 is rewritten.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsAncestor( " & MyMdxTableCellMember.UniqueName & MySuffix & "," & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember ) |"
                    ' Closes the row Filter before the row properties and ON AXIS(1).
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch ends with the same single optimize pass as the column branch.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        ' Here CELL PROPERTIES is appended after the Select, whatever the branch outcome.
        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' This method has no early return. Both branches and the skipped case all leave through
        ' this line with the value held in mvarMdxCommand.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Removes the clicked member from its axis and keeps everything else. It is the inverse of
    ''' GetIsolateMdx.
    ''' </summary>
    Public Function GetFilterMdx(ByVal MyMdxTableCellMember As ITableMember) As String
        ' Uses a StringBuilder again, like GetIsolateMdx. The condition here is that method's IS
        ' test, negated.
        Dim mvarBuilder As New System.Text.StringBuilder(String.Empty)
        Dim mvarMdxCommand As String

        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' The parameter is named like a table-cell member but typed ITableMember, and dispatch
        ' reads its TableAxis.
        Select Case MyMdxTableCellMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    mvarBuilder.Append("SELECT|")

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' Example: take column set {[Time].[2003],[Time].[2004],[Time].[2004].[Q1]}, a
                    ' click on [Time].[2004], and [Time] as the resolved hierarchy. 2003 and
                    ' 2004's Q1 are kept and only 2004 is removed.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    mvarBuilder.Append(mvarAxis0Members)
                    mvarBuilder.Append("|, |")
                    ' NOT ... IS drops only tuples carrying the clicked member on that hierarchy.
                    ' Its children stay if they are on the axis.
                    mvarBuilder.Append("NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMdxTableCellMember.Member) & ".CurrentMember IS " & MyMdxTableCellMember.Member.UniqueName & "|")
                    ' Closes the Filter. The properties and ON AXIS(0) follow outside it.
                    mvarBuilder.Append(")|")

                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(0)|")
                    If mvarAxis1Members <> "" Then
                        mvarBuilder.Append(",|")
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarBuilder.Append("NON EMPTY|")
                        End If
                        ' Rows are copied unchanged when a row axis exists. Without one, the
                        ' SELECT list ends after ON AXIS(0).
                        mvarBuilder.Append(mvarAxis1Members)
                        If mvarAxis1Properties <> "" Then
                            mvarBuilder.Append("DIMENSION PROPERTIES|")
                            mvarBuilder.Append(mvarAxis1Properties & "|")
                        End If
                        mvarBuilder.Append("|ON AXIS(1)|")
                    End If
                    mvarBuilder.Append("FROM|")
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    ' The StringBuilder text is read once and optimized. CELL PROPERTIES is added
                    ' to the result afterwards.
                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If

                    ' Column exit. When the column set is empty, control falls out of the Select
                    ' to the final String.Empty.
                    Return mvarMdxCommand

                End If

            ' A row click rewrites axis 1 and copies axis 0.
            Case TableAxisIndexEnum.AxisIndexRow
                ' Row exclusion needs both axes. Otherwise an empty string is returned.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder.Append("WITH|" & Me.QueryResult.WithClause & "|")
                    End If

                    mvarBuilder.Append("SELECT|")
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If
                    ' The column set is restated exactly, including its NON EMPTY flag and
                    ' property list.
                    mvarBuilder.Append(mvarAxis0Members)
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis0Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(0)|")
                    mvarBuilder.Append(",|")

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarBuilder.Append("NON EMPTY|")
                    End If

                    ' Row example: with [Geo].[Spain] clicked on rows
                    ' {[Geo].[France],[Geo].[Spain],[Geo].[Italy]}, the new row axis is France
                    ' then Italy, in their original order.
                    mvarBuilder.Append("Filter|")
                    mvarBuilder.Append("(|")
                    mvarBuilder.Append(mvarAxis1Members)
                    mvarBuilder.Append("|, |")
                    ' The same exclusion on the row axis, with the hierarchy resolved through
                    ' SelectedCube.
                    mvarBuilder.Append("NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMdxTableCellMember.Member) & ".CurrentMember IS " & MyMdxTableCellMember.Member.UniqueName & "|")

                    ' Closes the row Filter.
                    mvarBuilder.Append(")|")

                    If mvarAxis1Properties <> "" Then
                        mvarBuilder.Append("DIMENSION PROPERTIES|")
                        mvarBuilder.Append(mvarAxis1Properties & "|")
                    End If
                    mvarBuilder.Append("|ON AXIS(1)|")

                    mvarBuilder.Append("FROM|")
                    mvarBuilder.Append(Me.QueryResult.CubeName & "|")

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder.Append("WHERE|" & Me.QueryResult.WhereClause)
                    End If

                    mvarMdxCommand = OptimizeMdxCommand(mvarBuilder.ToString)

                    If Me.QueryResult.CellPropertiesClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                    End If
                    ' Row exit. CELL PROPERTIES was already added inside this branch, so no step
                    ' after the Select is needed.
                    Return mvarMdxCommand
                End If
        End Select

        ' Returned when the clicked axis is not available in the current query.
        Return String.Empty

    End Function

    ''' <summary>
    ''' Replaces the clicked member on its axis with its children and leaves the other axis
    ''' unchanged. A row drill needs both axes present. A column drill needs only the column axis.
    ''' </summary>
    Public Function GetDrillDownMemberMDX(ByVal MyMember As ITableMember) As String
        ' A concatenated string that stays "" when no branch runs. The CELL PROPERTIES step after
        ' the Select and the final return both see that value.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""


        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis. Only the column and row values lead to a query.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' The column drill needs only axis 0. Axis 1 is copied when present.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Two functions nest here, Filter outside and DrilldownMember inside. The ")|"
                    ' fragments below close them in reverse order: DrilldownMember first, then
                    ' Filter.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' DrilldownMember inserts the clicked member's children directly after it in
                    ' the axis set. The outer Filter then removes the clicked member itself, so it
                    ' is replaced in place by its children and the rest of the axis keeps its
                    ' order.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    ' Example: axis {[Geo].[Europe],[Geo].[Asia]}, a click on [Geo].[Europe], and
                    ' children France and Spain. DrilldownMember gives Europe, France, Spain,
                    ' Asia, and the Filter then leaves France, Spain, Asia.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' The braces are required because the second DrilldownMember argument is a
                    ' set, even when it holds a single member.
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    ' Closes DrilldownMember. The comma fragment after it starts the Filter
                    ' condition.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' The hierarchy whose CurrentMember is tested comes from
                    ' SelectedCube.GetParentHeirarchyUniqueName. On an axis that crosses several
                    ' hierarchies, only tuples carrying the clicked member on that hierarchy are
                    ' dropped.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                    ' Closes the outer Filter. Only after this do the property list and ON AXIS(0)
                    ' follow.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated as read, so a column drill leaves the row layout
                        ' unchanged.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Runs only inside the column branch. Without a column set, the command stays
                    ' "".
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            ' A row click applies the same nesting to axis 1. Axis 0 is copied first.
            Case TableAxisIndexEnum.AxisIndexRow
                ' The row drill needs both axes present.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is written unchanged, followed by its properties and ON
                    ' AXIS(0).
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' Outer Filter for the row drill. It closes after the NOT ... IS condition
                    ' below, one ")|" fragment later than DrilldownMember.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' Row version: children replace the clicked row member in place.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    ' Row example: rows {[Time].[2003],[Time].[2004]}, with 2004 clicked and
                    ' quarters Q1 to Q4 under it, become 2003 followed by 2004's Q1 to Q4. 2004
                    ' itself is removed.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' If the clicked member is not in the row set, DrilldownMember adds nothing
                    ' and the Filter finds nothing to drop, so the rows come back as they were.
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' Drops the clicked row member once its children have been inserted.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                    ' Closes the outer row Filter.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch ends with the same optimize pass. CELL PROPERTIES follows
                    ' after the Select.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        ' CELL PROPERTIES is added after the Select in this method, outside both branches.
        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when neither branch ran and CellPropertiesClause is empty.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Expands the clicked member in place and keeps the member itself. Every other member of the
    ''' axis stays where it was.
    ''' </summary>
    Public Function GetDrillDownMemberExtendedMDX(ByVal MyMember As ITableMember) As String
        ' Same setup as GetDrillDownMemberMDX. The difference is in the axis expression, which has
        ' no Filter around it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""


        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis. The column case needs axis 0 and the row case
        ' needs both.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' The column drill keeps the member and adds its children.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' There is no outer Filter here, unlike GetDrillDownMemberMDX, so the clicked
                    ' member stays on the axis directly above its inserted children.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    ' Example: axis {[Geo].[Europe],[Geo].[Asia]}, with Europe clicked, becomes
                    ' Europe, France, Spain, Asia. Asia keeps its place after the inserted
                    ' children.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    ' Closes DrilldownMember. With no Filter around it, this one parenthesis ends
                    ' the rewritten column set.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged when present.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after a successful column build.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            ' A row click keeps the clicked row and adds its children. Both axes must be present.
            Case TableAxisIndexEnum.AxisIndexRow
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is copied as read before the drilled rows.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' Row version: no Filter, so the clicked row member stays above its children.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    ' Row example: {[Time].[2003],[Time].[2004]}, with 2003 clicked, becomes 2003,
                    ' its quarters, then 2004.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    ' Closes the row DrilldownMember. The row properties and ON AXIS(1) follow.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch is optimized in the same way as the column branch.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and there is no CELL PROPERTIES text.
        Return mvarMdxCommand

    End Function

    ''' <summary>
    ''' Drills one level down on the clicked member's axis. With preserveAncestors False, only the
    ''' new children are shown. With preserveAncestors True, the text matches
    ''' GetDrillDownLevelExtendedMDX, so the drilled-level members stay above their children. The
    ''' other axis is restated unchanged.
    ''' </summary>
    Public Function GetDrillDownLevelMDX(ByVal MyMember As ITableMember, Optional ByVal preserveAncestors As Boolean = False, Optional ByVal isHierarchicalDrill As Boolean = False) As String
        ' A concatenated command string, "" until a branch fills it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""
        Dim selfString As String = "SELF"

        If isHierarchicalDrill Then
            selfString = " SELF_AND_BEFORE"
        End If


        ' The axis split is the same as in the other builders. The level drill reads only the
        ' members string of the axis it rewrites, plus the full other axis.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis. Any other value leaves the command empty.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' The column drill needs only axis 0.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    ' SELECT is written only after the optional WITH text.
                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' With preserveAncestors False, the DrilldownLevel result is wrapped in
                    ' Filter. This opening "Filter(" and the two closing parentheses at the end of
                    ' the IsSibling block below must stay under the same condition, or the
                    ' brackets stop balancing.
                    If Not preserveAncestors Then
                        mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    End If

                    ' DrilldownLevel expands every member of the axis set that lies on the named
                    ' level, not only the clicked member. Clicking one quarter therefore opens all
                    ' quarters on the axis.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevel|(|"
                    ' A pipe follows the set text here. The level is the second argument, and no
                    ' member set is passed. Example: axis {[Time].[2003],[Time].[2004]} with
                    ' LevelName naming the Year level gives 2003, its quarters, 2004, its
                    ' quarters. With preserveAncestors False, the Filter then removes 2003 and
                    ' 2004 and leaves the eight quarters.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' LevelName is inserted verbatim as the level argument, so it must be text the
                    ' server can resolve as a level of the clicked member's hierarchy.
                    mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                    ' Closes DrilldownLevel. With preserveAncestors True, nothing more is written
                    ' for the set, and the next text is the property list or ON AXIS(0).
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If Not preserveAncestors Then
                        ' Comma after DrilldownLevel's closing parenthesis, which starts the
                        ' Filter condition.
                        mvarMdxCommand = mvarMdxCommand & ", |"
                        ' Each member is compared with its own ancestor at the drilled level. A
                        ' member sitting on that level is its own ancestor, so the test is true
                        ' for it and NOT removes it. The children that DrilldownLevel added have
                        ' their parent as that ancestor, so they pass. The effect is that the
                        ' drilled rows give way to their children.
                        mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                        mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                        ' Per-tuple example: for [Time].[2003].[Q1], the Ancestor at the Year
                        ' level is [Time].[2003], a member of another level. IsSibling is false,
                        ' so NOT keeps the quarter. For [Time].[2003] itself, the Ancestor is 2003
                        ' and the test removes it.
                        mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember,|"
                        ' LevelName is written here and inside DrilldownLevel above. Both places
                        ' must name the same level, or the Filter would test against a different
                        ' level from the one that was expanded.
                        mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                        mvarMdxCommand = mvarMdxCommand & "),|"
                        ' The second IsSibling argument is the tuple's own member on the resolved
                        ' hierarchy, the same CurrentMember expression used inside Ancestor.
                        mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember|"
                        ' Closes IsSibling. The fragment after it closes the Filter.
                        mvarMdxCommand = mvarMdxCommand & ")|"
                        mvarMdxCommand = mvarMdxCommand & ")|"
                    End If

                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are copied unchanged when a row axis exists.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Only a branch that passed its axis check gets optimized.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            ' A row click drills the level on axis 1 and restates axis 0 first.
            Case TableAxisIndexEnum.AxisIndexRow
                ' The row drill needs both axes.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is written as read, with its properties and ON AXIS(0).
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' Row mirror of the column branch. The "Filter(" opened here is closed by the
                    ' second ")" of the IsSibling block below, and both are controlled by the same
                    ' preserveAncestors test.
                    If Not preserveAncestors Then
                        mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    End If

                    ' The row DrilldownLevel uses the same argument layout as the column branch,
                    ' applied to the row set.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevel|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' Here LevelName has to name a level of the clicked row member's hierarchy.
                    ' The Ancestor call below reuses it unchanged.
                    mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    ' Same test as on the column axis: rows on the drilled level are removed and
                    ' only the children added by DrilldownLevel remain.
                    If Not preserveAncestors Then
                        mvarMdxCommand = mvarMdxCommand & ", |"
                        mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                        mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                        ' The row hierarchy for CurrentMember is resolved through SelectedCube, as
                        ' in the column branch.
                        mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember,|"
                        mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                        mvarMdxCommand = mvarMdxCommand & "),|"
                        mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember|"
                        mvarMdxCommand = mvarMdxCommand & ")|"
                        mvarMdxCommand = mvarMdxCommand & ")|"
                    End If

                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets its own optimize pass. CELL PROPERTIES comes after the
                    ' Select.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when the axis check failed and CellPropertiesClause is empty.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Drills the clicked member's level and keeps the parents visible. The text is the same as
    ''' GetDrillDownLevelMDX called with preserveAncestors True.
    ''' </summary>
    Public Function GetDrillDownLevelExtendedMDX(ByVal MyMember As ITableMember) As String
        ' Same setup as GetDrillDownLevelMDX, with no flags and no Filter wrapper.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""


        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' No Filter wraps this DrilldownLevel, so members of the drilled level stay on
                    ' the axis next to the children added beneath them.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevel|(|"
                    ' Example: axis {[Time].[2003],[Time].[2004]} with the Year level named gives
                    ' 2003, its quarters, 2004, its quarters, all of them shown.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' The level comes from the clicked member. Every member on that level anywhere
                    ' in the axis set is expanded, not only the one clicked.
                    mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only when the column branch ran.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            Case TableAxisIndexEnum.AxisIndexRow
                ' Row version without the sibling Filter. Drilled rows remain alongside their
                ' children.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Axis 0 is copied before the drilled rows.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevel|(|"
                    ' Example: rows {[Geo].[Europe],[Geo].[Asia]}, with the continent level named,
                    ' become Europe, its countries, Asia, its countries.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & MyMember.Member.LevelName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets the same single optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when neither branch ran and CELL PROPERTIES is empty.
        Return mvarMdxCommand
    End Function

    ''' <summary>
    ''' Narrows the axis to the clicked member's children. The inner Filter keeps only tuples whose
    ''' hierarchy sits on the clicked member. DrilldownMember then expands them, and the outer
    ''' Filter drops the member itself. Everything else on that axis disappears.
    ''' </summary>
    Public Function GetDrillDownSetMDX(ByVal MyMember As ITableMember, Optional ByVal preserveAncestors As Boolean = False) As String
        ' Despite its name, this holds a plain String, and every fragment is concatenated onto it.
        Dim mvarBuilder As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""
        Dim selfString As String = "SELF"

        If preserveAncestors Then
            selfString = "SELF_AND_BEFORE"
        End If


        ' Axis strings are read fresh on each call, as in every other builder here.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' The column narrowing needs only axis 0.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder = mvarBuilder & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarBuilder = mvarBuilder & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder = mvarBuilder & "NON EMPTY|"
                    End If

                    If preserveAncestors Then
                        ' Example: axis {[Geo].[Europe],[Geo].[Asia]} with Europe clicked. The
                        ' inner Filter keeps only Europe, DrilldownMember adds France and Spain
                        ' after it, and the outer Filter drops Europe. The axis ends up as France,
                        ' Spain, and Asia is gone.
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & "DrilldownMember|(|"
                        ' The inner Filter is evaluated first. Other members of the clicked
                        ' hierarchy are gone before the drill and never reach the result.
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & mvarAxis0Members
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        ' Second DrilldownMember argument: the clicked member in braces, naming
                        ' the member to expand.
                        mvarBuilder = mvarBuilder & "{" & MyMember.Member.UniqueName & "}|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        ' This outer test removes the clicked member after its children were
                        ' added. Only the children survive, crossed with whatever other
                        ' hierarchies share the axis.
                        mvarBuilder = mvarBuilder & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        ' Closes the outer Filter. This block opens three functions (outer Filter,
                        ' DrilldownMember, inner Filter), and the three ")|" fragments close them
                        ' in reverse order.
                        mvarBuilder = mvarBuilder & ")|"
                    Else
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & "DrilldownMember|(|"
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & mvarAxis0Members
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "{" & MyMember.Member.UniqueName & "}|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                    End If

                    If mvarAxis0Properties <> "" Then
                        mvarBuilder = mvarBuilder & "DIMENSION PROPERTIES|"
                        mvarBuilder = mvarBuilder & mvarAxis0Properties & "|"
                    End If
                    mvarBuilder = mvarBuilder & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarBuilder = mvarBuilder & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarBuilder = mvarBuilder & "NON EMPTY|"
                        End If
                        ' Rows are restated when present, so narrowing the columns leaves the rows
                        ' alone.
                        mvarBuilder = mvarBuilder & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarBuilder = mvarBuilder & "DIMENSION PROPERTIES|"
                            mvarBuilder = mvarBuilder & mvarAxis1Properties & "|"
                        End If
                        mvarBuilder = mvarBuilder & "|ON AXIS(1)|"
                    End If
                    mvarBuilder = mvarBuilder & "FROM|"
                    mvarBuilder = mvarBuilder & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder = mvarBuilder & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after the column branch built text.
                    mvarBuilder = OptimizeMdxCommand(mvarBuilder)
                End If

            Case TableAxisIndexEnum.AxisIndexRow
                ' The row narrowing needs both axes, because the column set is written first.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarBuilder = mvarBuilder & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarBuilder = mvarBuilder & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarBuilder = mvarBuilder & "NON EMPTY|"
                    End If
                    ' The column set is copied as read before the narrowed rows.
                    mvarBuilder = mvarBuilder & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarBuilder = mvarBuilder & "DIMENSION PROPERTIES|"
                        mvarBuilder = mvarBuilder & mvarAxis0Properties & "|"
                    End If
                    mvarBuilder = mvarBuilder & "|ON AXIS(0)|"
                    mvarBuilder = mvarBuilder & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarBuilder = mvarBuilder & "NON EMPTY|"
                    End If

                    If preserveAncestors Then
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & "DrilldownMember|(|"
                        ' Row mirror: the inner Filter cuts the row set down to the clicked
                        ' member, DrilldownMember opens it, and the outer Filter removes the
                        ' member again.
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        ' Row example: rows {[Geo].[Europe],[Geo].[Asia]} with Europe clicked. The
                        ' inner Filter keeps Europe, DrilldownMember adds France and Spain, and
                        ' the outer Filter removes Europe, which leaves France and Spain as the
                        ' only rows.
                        mvarBuilder = mvarBuilder & mvarAxis1Members
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "{" & MyMember.Member.UniqueName & "}|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                    Else
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & "DrilldownMember|(|"
                        mvarBuilder = mvarBuilder & "Filter|"
                        mvarBuilder = mvarBuilder & "(|"
                        mvarBuilder = mvarBuilder & mvarAxis1Members
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "{" & MyMember.Member.UniqueName & "}|"
                        mvarBuilder = mvarBuilder & ")|"
                        mvarBuilder = mvarBuilder & ", |"
                        mvarBuilder = mvarBuilder & "NOT " & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                        mvarBuilder = mvarBuilder & ")|"
                    End If

                    If mvarAxis1Properties <> "" Then
                        mvarBuilder = mvarBuilder & "DIMENSION PROPERTIES|"
                        mvarBuilder = mvarBuilder & mvarAxis1Properties & "|"
                    End If
                    mvarBuilder = mvarBuilder & "|ON AXIS(1)|"
                    mvarBuilder = mvarBuilder & "FROM|"
                    mvarBuilder = mvarBuilder & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarBuilder = mvarBuilder & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch is optimized before CELL PROPERTIES is added after the
                    ' Select.
                    mvarBuilder = OptimizeMdxCommand(mvarBuilder)
                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarBuilder = mvarBuilder & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Holds "" when neither branch ran, unless CELL PROPERTIES text was appended just above.
        Return mvarBuilder

    End Function
    ''' <summary>
    ''' Like GetDrillDownSetMDX but without the outer Filter. The axis ends up holding only the
    ''' clicked member followed by its children.
    ''' </summary>
    Public Function GetDrillDownSetExtendedMDX(ByVal MyMember As ITableMember) As String
        ' Same axis split as GetDrillDownSetMDX, with a single nesting level: DrilldownMember
        ' around a Filter.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""


        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' DrilldownMember wraps the restricting Filter directly. Nothing removes the
                    ' clicked member afterwards, so it stays as the first entry of the narrowed
                    ' axis.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    mvarMdxCommand = mvarMdxCommand & "Filter|"

                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' Example: axis {[Geo].[Europe],[Geo].[Asia]} with Europe clicked. The Filter
                    ' keeps Europe, and DrilldownMember adds France and Spain after it, so the
                    ' axis becomes Europe, France, Spain.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    ' Closes DrilldownMember. The Filter inside it was closed at the earlier ")|"
                    ' fragment.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are copied unchanged.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only when the column branch ran.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            Case TableAxisIndexEnum.AxisIndexRow
                ' The row variant needs both axes.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    ' The row set gets the same nesting, with the Filter inside DrilldownMember
                    ' and no outer Filter.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMember|(|"
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' Row example: rows {[Time].[2003],[Time].[2004]} with 2004 clicked become
                    ' 2004 followed by its quarters.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.SelectedCube.GetParentHeirarchyUniqueName(MyMember.Member) & ".CurrentMember IS " & MyMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets the same optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and there is no CELL PROPERTIES text.
        Return mvarMdxCommand

    End Function

    ''' <summary>
    ''' Drills the clicked member down to its MyCount largest children, measured at the clicked
    ''' cell. The member itself is removed and the opposite axis is restated unchanged.
    ''' </summary>
    Public Function GetDrillDownMemberBestMDX(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String

        ' A concatenated command string, "" until a branch fills it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        ' Holds the ranking tuple text. It is rebuilt inside each branch from the clicked cell and
        ' becomes the last DrilldownMemberTop argument.
        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis. That choice also decides which of the cell's
        ' members go into the ranking tuple.
        Select Case MyTableMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' Column drill: the tuple built below uses the cell's row members.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Outer Filter around DrilldownMemberTop. It removes the expanded member once
                    ' its ranked children are in place.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' DrilldownMemberTop takes the set, the member set to expand, the count, and
                    ' then the numeric expression used to rank the children. Only the MyCount
                    ' highest-ranked children are inserted.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMemberTop|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' The clicked member in braces is the set to expand. Other members of axis 0
                    ' are left as they are.
                    mvarMdxCommand = mvarMdxCommand & "{" & MyTableMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' MyCount is written with ToString and never range-checked here, so zero or a
                    ' negative value reaches the server as typed.
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    ' The tuple string is rebuilt from scratch for each call, from the clicked
                    ' cell only.
                    mvarMemberFilter = ""
                    ' A Nothing or empty CellMembers skips the loop, and the tuple then holds only
                    ' the measure, for example ([Measures].[Sales]).
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' For a column drill, the ranking tuple takes the clicked cell's
                                ' row members. Children are therefore ranked by their values in
                                ' the row of the clicked cell, not by their totals.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    ' A comma goes before every name except the first, so two row
                                    ' members give [Geo].[France],[Time].[2004] with no leading
                                    ' comma.
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    ' A trailing comma is added only when at least one member name was collected,
                    ' so the measure follows with exactly one separator.
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    ' The measure always closes the tuple. For a cell at row [Geo].[France] with
                    ' measure [Measures].[Sales], the expression becomes
                    ' "([Geo].[France],[Measures].[Sales])".
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' The tuple is wrapped in parentheses and becomes DrilldownMemberTop's ranking
                    ' expression.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    ' Closes DrilldownMemberTop. Example with MyCount 2 and children France 50,
                    ' Spain 30 and Italy 20 under the ranking tuple: France and Spain are inserted
                    ' after the clicked member, and Italy is left out.
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' The hierarchy here is read from MyTableMember.Level rather than from
                    ' SelectedCube, so the member must carry a Level object. The outer Filter
                    ' drops the clicked member and leaves only its top children.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged when present.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after the column branch built text.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            Case TableAxisIndexEnum.AxisIndexRow
                ' Row drill: ranking uses the cell's column members.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is copied as read before the ranked rows.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' Row mirror with the same argument order: set, member set, count, ranking
                    ' tuple.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMemberTop|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyTableMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    ' Column members and then the measure make up the ranking tuple for the row
                    ' children.
                    mvarMemberFilter = ""
                    ' The same null and empty handling as the column branch: with no cell members,
                    ' the tuple is the measure alone.
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' For a row drill the tuple takes the cell's column members
                                ' instead, so children are ranked by their values in the clicked
                                ' column.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)
                    ' Example: a cell in column [Product].[Bikes] with measure [Measures].[Sales]
                    ' gives ([Product].[Bikes],[Measures].[Sales]) as the ranking expression, so
                    ' the row children are ranked by their Bikes sales.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' Removes the clicked row member after its top children were inserted.
                    ' MyTableMember.Level must be set for this line.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets its own optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and CELL PROPERTIES is empty.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Mirror of GetDrillDownMemberBestMDX that keeps the MyCount smallest children by the clicked
    ''' cell's tuple.
    ''' </summary>
    Public Function GetDrillDownMemberWorstMDX(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String

        ' Same setup as the Best variant. Only the drill function name differs.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyTableMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Outer Filter, closed after the NOT ... IS condition, two ")|" fragments
                    ' after the tuple.
                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' DrilldownMemberBottom ranks in ascending order. The count and tuple
                    ' arguments are built exactly as for the Top variant.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMemberBottom|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyTableMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' Example: MyCount 1 with children France 50, Spain 30 and Italy 20 keeps only
                    ' Italy, the lowest under the ranking tuple.
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    ' The ranking tuple is rebuilt from scratch for this call.
                    mvarMemberFilter = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' For a column drill, children are ranked by their value in the
                                ' clicked cell's row.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' The wrapped tuple is DrilldownMemberBottom's last argument.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' As in the Top variant, the hierarchy comes from MyTableMember.Level. The
                    ' test drops the expanded member after its lowest children were inserted.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after the column branch built text.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            ' The row variant needs both axes, because axis 0 is written first.
            Case TableAxisIndexEnum.AxisIndexRow
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "Filter|"
                    mvarMdxCommand = mvarMdxCommand & "(|"
                    ' The row DrilldownMemberBottom inserts the clicked row member's lowest
                    ' children, ranked within the clicked column.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownMemberBottom|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    mvarMdxCommand = mvarMdxCommand & "{" & MyTableMember.Member.UniqueName & "}|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    ' The tuple starts empty and collects column-axis members only.
                    mvarMemberFilter = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' For a row drill, children are ranked by their value in the
                                ' clicked cell's column.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)
                    ' Example: column [Product].[Bikes] with measure [Measures].[Sales] gives
                    ' ([Product].[Bikes],[Measures].[Sales]).
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"
                    ' Drops the clicked row member after its lowest children were inserted.
                    ' MyTableMember.Level must be set here.
                    mvarMdxCommand = mvarMdxCommand & "NOT " & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember IS " & MyTableMember.Member.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets the same optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and CELL PROPERTIES is empty.
        Return mvarMdxCommand

    End Function

    ''' <summary>
    ''' Drills the clicked member's level, keeping for each parent only the MyCount largest children
    ''' by the clicked cell's tuple. The drilled-level rows themselves are removed afterwards.
    ''' </summary>
    Public Function GetDrillDownLevelBestMDX(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' Servers reported as MSOLAPServer_2005 take a separate path that builds a ranked descendant set
        ' and inserts it through QueryResult.GetInsertDimensionMdx. Everything below only runs for
        ' other server types.
        If Me.QueryResult.SelectedCube.ServerType = OlapServerType.MSOLAPServer_2005 Then
            ' The helper's result is returned unchanged. For these servers, none of the text below
            ' is built.
            Return GetDrillDownLevelBestMDX2005(MyTableMember, MyCount, MyTableCell)
        End If

        ' A concatenated command string for the path used by servers other than MSOLAPServer_2005.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyTableMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' This path needs only the column axis.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Opened as "Filter(|", with the parenthesis in the same fragment. The
                    ' matching close is the second ")|" after IsSibling.
                    mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    ' The argument order is set, count, level, then the ranking expression. Here
                    ' the level comes after the count, which differs from DrilldownMemberTop.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevelTop|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' Example: MyCount 3 on a Year level with 2003 and 2004 on the axis keeps at
                    ' most three quarters under each year, ranked by the clicked cell's tuple.
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' This path passes Level.UniqueName as the level argument, while
                    ' GetDrillDownLevelMDX passes Member.LevelName.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"

                    ' Comma before the ranking tuple, the last DrilldownLevelTop argument.
                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' The tuple is built from the cell's row members and ends with the measure.
                    mvarMemberFilter = ""
                    ' The tuple collects the cell's row members in this column branch. A Nothing
                    ' or empty collection leaves only the measure.
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' The wrapped tuple closes DrilldownLevelTop's argument list on the next
                    ' fragment.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' Same sibling test as GetDrillDownLevelMDX: members on the drilled level
                    ' compare equal to their own ancestor and are dropped, so only the ranked
                    ' children remain.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                    mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                    ' MyTableMember.Level must be set on this path. The 2005 helper checks it for
                    ' Nothing, but this branch reads it directly for the hierarchy, the level and
                    ' the CurrentMember.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember,|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & "),|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    ' This second ")" closes the "Filter(" opened before DrilldownLevelTop.
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged when present.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after the column branch built text.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            Case TableAxisIndexEnum.AxisIndexRow
                ' The row version needs both axes present.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is copied as read before the ranked rows.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Row mirror: the Filter wraps DrilldownLevelTop and is closed after the
                    ' IsSibling test.
                    mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    ' Row DrilldownLevelTop: set, count, level, ranking tuple, in the same order
                    ' as the column branch.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevelTop|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' The level unique name here must be the same level that the Ancestor call
                    ' below receives, or the Filter would test a different level from the one
                    ' expanded.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"

                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' The tuple starts empty for the row branch.
                    mvarMemberFilter = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' For a row drill, the ranking tuple comes from the cell's column
                                ' members.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' Example: column [Product].[Bikes] with [Measures].[Sales] gives
                    ' ([Product].[Bikes],[Measures].[Sales]), so each parent's children are ranked
                    ' within Bikes.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' Removes the drilled-level rows and leaves only their top children.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                    mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                    ' The hierarchy for CurrentMember comes from the Level object, as in the
                    ' column branch.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember,|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & "),|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets its own optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and CELL PROPERTIES is empty.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' MSOLAPServer_2005 path for ranked level drill. It finds the level below the clicked member and asks
    ''' the axis object for a ranked descendant string of that level. That string is then placed
    ''' into the axis through GetInsertDimensionMdx. An empty string comes back when there is no
    ''' measure, no level, no children or no next level.
    ''' </summary>
    Private Function GetDrillDownLevelBestMDX2005(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String

        ' Starts as Nothing and is set inside the Try to the clicked member's Level, then moved to
        ' that level's NextLevel.
        Dim mvarNewLevel As Level = Nothing
        Dim mvarMdxCommand As String = String.Empty
        Dim mvarMdxInsert As String = String.Empty
        Dim mvarCurrentMeasure As QueryMeasure = Nothing

        ' Any exception inside this block is passed on to the caller.
        Try
            ' Read once. The same measure object supplies MeasureName at the end of the ranking
            ' tuple in both branches.
            mvarCurrentMeasure = MyTableCell.QueryMeasure

            ' Ranking needs a measure to compare children by. Without one, nothing is built.
            If mvarCurrentMeasure Is Nothing Then
                ' Returns before the CELL PROPERTIES step, so a cell without a measure yields ""
                ' whatever CellPropertiesClause holds.
                Return String.Empty
            End If

            ' Exit Try skips the CELL PROPERTIES step as well, so each of these guards returns an
            ' empty string.
            If MyTableMember.Level Is Nothing Then
                Exit Try
            End If
            ' A leaf member has nothing to drill into, so zero or negative ChildCount stops here.
            If MyTableMember.Member.ChildCount <= 0 Then
                Exit Try
            End If
            ' Starts from the clicked member's own level. The step below moves one level down.
            mvarNewLevel = MyTableMember.Level
            If mvarNewLevel.NextLevel Is Nothing Then
                Exit Try
            End If
            ' The ranked set is built for the next level down, one step below the clicked member's
            ' level.
            mvarNewLevel = mvarNewLevel.NextLevel

            Dim mvarDimString As String
            Dim mvarSubMember As ITableMember
            ' Collection of hierarchy unique names that GetInsertDimensionMdx receives, filled per
            ' branch from the axis's hierarchy collection.
            Dim sortCol As GarroTix.Strings.CPStrings

            Select Case MyTableMember.TableAxis
                ' The row branch needs at least one row hierarchy in CPRowQueryHierarchies.
                ' Otherwise Exit Select leaves the command empty and only the CELL PROPERTIES text
                ' can be appended.
                Case TableAxisIndexEnum.AxisIndexRow
                    'Build the string of Measures for 2005 to use as filters
                    If Me.QueryResult.CPRowQueryHierarchies Is Nothing Then
                        Exit Select
                    End If
                    If Me.QueryResult.CPRowQueryHierarchies.Count <= 0 Then
                        Exit Select
                    End If

                    ' The ranking tuple text is rebuilt on each call from the clicked cell.
                    mvarDimString = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' Unlike the non-2005 path, this tuple is built from the cell's
                                ' members on the clicked member's own axis.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    If mvarDimString <> "" Then
                                        mvarDimString = mvarDimString & ","
                                    End If
                                    ' The names are joined with commas and no leading comma, so
                                    ' two row members give [Geo].[France],[Time].[2004].
                                    mvarDimString = mvarDimString & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarDimString <> "" Then
                        ' This trailing comma is why the measure name below follows with a single
                        ' separator.
                        mvarDimString = mvarDimString & ","
                    End If
                    ' With axis members present, the result is a parenthesised tuple such as
                    ' "([Geo].[France],[Measures].[Sales])". With none, it is the bare measure
                    ' name "[Measures].[Sales]".
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                        mvarDimString = "(" & mvarDimString & ")"
                    Else
                        ' With no axis members, the measure name is used bare, without
                        ' parentheses.
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                    End If
                    ' sortCol lists the unique names of every hierarchy on the row axis, in
                    ' collection order, for GetInsertDimensionMdx.
                    sortCol = New GarroTix.Strings.CPStrings
                    ' aHier is declared inside each Case block, so each branch has its own. The
                    ' loop copies names in the order the collection enumerates them.
                    Dim aHier As Heirarchy
                    For Each aHier In Me.QueryResult.CPRowQueryHierarchies
                        sortCol.Add(aHier.UniqueName)
                    Next
                    ' Passes the hierarchy and level unique names of the next level, MyCount and
                    ' the ranking tuple, followed by two fixed values that both helpers pass
                    ' unchanged.
                    mvarMdxInsert = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).GetDescendantLevelBestString(mvarNewLevel.Heirarchy.UniqueName, mvarNewLevel.UniqueName, MyCount, mvarDimString, 2, False)
                    ' The target hierarchy is looked up in CPRowQueryHierarchies by the next
                    ' level's hierarchy unique name.
                    mvarMdxCommand = Me.QueryResult.GetInsertDimensionMdx(Me.QueryResult.CPRowQueryHierarchies(mvarNewLevel.Heirarchy.UniqueName), sortCol, mvarMdxInsert, "", TableAxisIndexEnum.AxisIndexRow, True, True)
                ' The column branch mirrors the row branch, using CPColumnQueryHierarchies and the
                ' column axis object.
                Case TableAxisIndexEnum.AxisIndexColumn
                    'Build the string of Measures for 2005 to use as filters
                    If Me.QueryResult.CPColumnQueryHierarchies Is Nothing Then
                        Exit Select
                    End If
                    If Me.QueryResult.CPColumnQueryHierarchies.Count <= 0 Then
                        Exit Select
                    End If

                    ' The column branch builds its tuple from the column-axis members of the cell.
                    mvarDimString = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                ' As on the row branch, the tuple uses the cell's members on the
                                ' clicked member's own axis, here the column axis.
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarDimString <> "" Then
                                        mvarDimString = mvarDimString & ","
                                    End If
                                    mvarDimString = mvarDimString & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & ","
                    End If
                    ' Same rule as the row branch: parentheses only when axis members were
                    ' collected, otherwise the bare measure name.
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                        mvarDimString = "(" & mvarDimString & ")"
                    Else
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                    End If
                    ' Hierarchy names of the column axis, in collection order, for the insert
                    ' call.
                    sortCol = New GarroTix.Strings.CPStrings
                    Dim aHier As Heirarchy
                    For Each aHier In Me.QueryResult.CPColumnQueryHierarchies
                        sortCol.Add(aHier.UniqueName)
                    Next
                    ' Same arguments as the row call, taken from the column axis object.
                    mvarMdxInsert = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).GetDescendantLevelBestString(mvarNewLevel.Heirarchy.UniqueName, mvarNewLevel.UniqueName, MyCount, mvarDimString, 2, False)
                    ' The ranked column set is inserted into the column axis of the current query
                    ' through GetInsertDimensionMdx.
                    mvarMdxCommand = Me.QueryResult.GetInsertDimensionMdx(Me.QueryResult.CPColumnQueryHierarchies(mvarNewLevel.Heirarchy.UniqueName), sortCol, mvarMdxInsert, "", TableAxisIndexEnum.AxisIndexColumn, True, True)
            End Select
            ' CELL PROPERTIES is added only when the Select built something without an exception.
            ' An early Exit Try skips it.
            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Catch ex As Exception
            ' Throw with no operand rethrows the same exception with its original stack trace.
            Throw
        End Try
        ' Exit Try lands here and returns whatever mvarMdxCommand holds, which is String.Empty on
        ' the guard paths.
        Return mvarMdxCommand

    End Function

    ''' <summary>
    ''' Mirror of GetDrillDownLevelBestMDX that keeps the MyCount smallest children per parent.
    ''' MSOLAPServer_2005 servers again take their own path.
    ''' </summary>
    Public Function GetDrillDownLevelWorstMDX(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' Same server check as the Best variant. Servers reported as MSOLAPServer_2005 go to the
        ' Worst helper.
        If Me.QueryResult.SelectedCube.ServerType = OlapServerType.MSOLAPServer_2005 Then
            Return GetDrillDownLevelWorstMDX2005(MyTableMember, MyCount, MyTableCell)
        End If

        ' A concatenated command string for the path used by servers other than MSOLAPServer_2005.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Dispatches on the clicked member's axis.
        Select Case MyTableMember.TableAxis
            Case TableAxisIndexEnum.AxisIndexColumn
                ' This path needs only the column axis.
                If mvarAxis0Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"

                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' Opened with its parenthesis in the same fragment. The matching close is the
                    ' second ")|" after IsSibling.
                    mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    ' DrilldownLevelBottom uses the same argument order as DrilldownLevelTop: set,
                    ' count, level, ranking tuple.
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevelBottom|(|"
                    ' Example: MyCount 2 on the Year level keeps the two lowest quarters under
                    ' each year on the axis, ranked by the clicked cell's tuple.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' Level.UniqueName is the level whose members are expanded, and the Ancestor
                    ' call below receives it again.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"

                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' The tuple starts empty and collects the cell's row-axis members in this
                    ' column branch.
                    mvarMemberFilter = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' The wrapped tuple is DrilldownLevelBottom's last argument.
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' Drops the drilled-level members, leaving only the bottom-ranked children.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                    mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember,|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & "),|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    ' Closes the Filter opened before DrilldownLevelBottom.
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    If mvarAxis1Members <> "" Then
                        mvarMdxCommand = mvarMdxCommand & ",|"
                        If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                            mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                        End If
                        ' Rows are restated unchanged when present.
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Members
                        If mvarAxis1Properties <> "" Then
                            mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                            mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                        End If
                        mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' Optimized only after the column branch built text.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)
                End If

            ' Dispatches the row case, which needs both axes.
            Case TableAxisIndexEnum.AxisIndexRow
                ' The row version needs both axes.
                If mvarAxis0Members <> "" AndAlso mvarAxis1Members <> "" Then
                    If Me.QueryResult.WithClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                    End If

                    mvarMdxCommand = mvarMdxCommand & "SELECT|"
                    If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The column set is copied as read before the ranked rows.
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Members
                    If mvarAxis0Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(0)|"
                    mvarMdxCommand = mvarMdxCommand & ",|"

                    If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                        mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                    End If
                    ' The Filter wraps DrilldownLevelBottom and closes after the IsSibling test.
                    mvarMdxCommand = mvarMdxCommand & "Filter(|"
                    mvarMdxCommand = mvarMdxCommand & "DrilldownLevelBottom|(|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
                    mvarMdxCommand = mvarMdxCommand & ",|"
                    ' The level unique name comes from the Level object, the same one used for
                    ' Ancestor.
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"

                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' The tuple collects column-axis members for a row drill.
                    mvarMemberFilter = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarMemberFilter <> "" Then
                                        mvarMemberFilter = mvarMemberFilter & ","
                                    End If
                                    mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarMemberFilter <> "" Then
                        mvarMemberFilter = mvarMemberFilter & ","
                    End If
                    mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                    ' Example: column [Product].[Bikes] with [Measures].[Sales] gives
                    ' ([Product].[Bikes],[Measures].[Sales]).
                    mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ", |"

                    ' Removes the drilled-level rows, leaving their bottom children.
                    mvarMdxCommand = mvarMdxCommand & "NOT IsSibling(|"
                    mvarMdxCommand = mvarMdxCommand & "Ancestor(|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember,|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.UniqueName & "|"
                    mvarMdxCommand = mvarMdxCommand & "),|"
                    mvarMdxCommand = mvarMdxCommand & MyTableMember.Level.Heirarchy.UniqueName & ".CurrentMember|"
                    mvarMdxCommand = mvarMdxCommand & ")|"
                    mvarMdxCommand = mvarMdxCommand & ")|"

                    If mvarAxis1Properties <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                        mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
                    End If
                    mvarMdxCommand = mvarMdxCommand & "|ON AXIS(1)|"
                    mvarMdxCommand = mvarMdxCommand & "FROM|"
                    mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                    If Me.QueryResult.WhereClause <> "" Then
                        mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                    End If

                    ' The row branch gets its own optimize pass.
                    mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                End If
        End Select

        If Me.QueryResult.CellPropertiesClause <> "" Then
            mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
        End If

        ' Returns "" when no branch ran and CELL PROPERTIES is empty.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' MSOLAPServer_2005 path for the bottom-ranked level drill. It follows the same guards and tuple rules
    ''' as GetDrillDownLevelBestMDX2005 but calls GetDescendantLevelWorstString.
    ''' </summary>
    Private Function GetDrillDownLevelWorstMDX2005(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String

        ' Starts as Nothing and is moved from the clicked member's level to its NextLevel inside
        ' the Try.
        Dim mvarNewLevel As Level = Nothing
        Dim mvarMdxCommand As String = String.Empty
        Dim mvarMdxInsert As String = String.Empty
        Dim mvarCurrentMeasure As QueryMeasure = Nothing

        ' Exceptions are passed on to the caller as in the Best variant.
        Try
            ' The measure is read once and later closes the ranking tuple.
            mvarCurrentMeasure = MyTableCell.QueryMeasure

            If mvarCurrentMeasure Is Nothing Then
                ' Returns before the CELL PROPERTIES step, so a cell without a measure gives "".
                Return String.Empty
            End If

            If MyTableMember.Level Is Nothing Then
                Exit Try
            End If
            ' A member without children cannot be drilled, so the method returns an empty string.
            If MyTableMember.Member.ChildCount <= 0 Then
                Exit Try
            End If
            mvarNewLevel = MyTableMember.Level
            If mvarNewLevel.NextLevel Is Nothing Then
                Exit Try
            End If
            ' The bottom-ranked set is requested for this next level, one step below the clicked
            ' member's level.
            mvarNewLevel = mvarNewLevel.NextLevel

            Dim mvarDimString As String
            Dim mvarSubMember As ITableMember
            Dim sortCol As GarroTix.Strings.CPStrings

            ' Row and column branches differ only in the hierarchy collection and axis object they
            ' use.
            Select Case MyTableMember.TableAxis
                Case TableAxisIndexEnum.AxisIndexRow
                    'Build the string of Measures for 2005 to use as filters
                    If Me.QueryResult.CPRowQueryHierarchies Is Nothing Then
                        Exit Select
                    End If
                    If Me.QueryResult.CPRowQueryHierarchies.Count <= 0 Then
                        Exit Select
                    End If

                    ' The tuple text is rebuilt from the clicked cell for this call.
                    mvarDimString = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                    If mvarDimString <> "" Then
                                        mvarDimString = mvarDimString & ","
                                    End If
                                    ' The names are joined with commas and no leading comma.
                                    mvarDimString = mvarDimString & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & ","
                    End If
                    ' The tuple is parenthesised only when axis members were collected. Otherwise
                    ' the measure name stands alone.
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                        mvarDimString = "(" & mvarDimString & ")"
                    Else
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                    End If
                    ' Row hierarchy names, in collection order, for GetInsertDimensionMdx.
                    sortCol = New GarroTix.Strings.CPStrings
                    Dim aHier As Heirarchy
                    For Each aHier In Me.QueryResult.CPRowQueryHierarchies
                        sortCol.Add(aHier.UniqueName)
                    Next
                    ' The axis object builds the bottom-ranked descendant set for the next level
                    ' of the clicked hierarchy.
                    mvarMdxInsert = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).GetDescendantLevelWorstString(mvarNewLevel.Heirarchy.UniqueName, mvarNewLevel.UniqueName, MyCount, mvarDimString, 2, False)
                    ' The row hierarchy is looked up by the next level's hierarchy name, and the
                    ' same two True flags are passed as in the Best helper.
                    mvarMdxCommand = Me.QueryResult.GetInsertDimensionMdx(Me.QueryResult.CPRowQueryHierarchies(mvarNewLevel.Heirarchy.UniqueName), sortCol, mvarMdxInsert, "", TableAxisIndexEnum.AxisIndexRow, True, True)
                Case TableAxisIndexEnum.AxisIndexColumn
                    'Build the string of Measures for 2005 to use as filters
                    If Me.QueryResult.CPColumnQueryHierarchies Is Nothing Then
                        Exit Select
                    End If
                    If Me.QueryResult.CPColumnQueryHierarchies.Count <= 0 Then
                        Exit Select
                    End If

                    ' The column tuple collects the cell's column-axis members.
                    mvarDimString = ""
                    If Not MyTableCell.CellMembers Is Nothing Then
                        If MyTableCell.CellMembers.Count > 0 Then
                            For Each mvarSubMember In MyTableCell.CellMembers
                                If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                    If mvarDimString <> "" Then
                                        mvarDimString = mvarDimString & ","
                                    End If
                                    mvarDimString = mvarDimString & mvarSubMember.Member.UniqueName
                                End If
                            Next
                        End If
                    End If
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & ","
                    End If
                    ' Parentheses are added only when axis members were collected. Otherwise the
                    ' measure name stands alone.
                    If mvarDimString <> "" Then
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                        mvarDimString = "(" & mvarDimString & ")"
                    Else
                        mvarDimString = mvarDimString & mvarCurrentMeasure.MeasureName
                    End If
                    ' Column hierarchy names for the insert call.
                    sortCol = New GarroTix.Strings.CPStrings
                    Dim aHier As Heirarchy
                    For Each aHier In Me.QueryResult.CPColumnQueryHierarchies
                        sortCol.Add(aHier.UniqueName)
                    Next
                    ' The bottom-ranked column set is inserted into the column axis through
                    ' GetInsertDimensionMdx.
                    mvarMdxInsert = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).GetDescendantLevelWorstString(mvarNewLevel.Heirarchy.UniqueName, mvarNewLevel.UniqueName, MyCount, mvarDimString, 2, False)
                    mvarMdxCommand = Me.QueryResult.GetInsertDimensionMdx(Me.QueryResult.CPColumnQueryHierarchies(mvarNewLevel.Heirarchy.UniqueName), sortCol, mvarMdxInsert, "", TableAxisIndexEnum.AxisIndexColumn, True, True)
            End Select
            ' Reached only when no guard left the Try early.
            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Catch ex As Exception
            ' Rethrows with the original stack trace, as in the Best helper.
            Throw
        End Try
        ' Exit Try lands here, returning String.Empty on the guard paths.
        Return mvarMdxCommand

    End Function

    ''' <summary>
    ''' Keeps only the rows whose value in the clicked cell's column is at least MyValue. With no
    ''' row axis, it filters the column axis instead.
    ''' </summary>
    Public Function GetIsolateCellMax(ByVal MyTableMember As ITableMember, ByRef MyTableCell As ITableCell, ByVal MyValue As Object) As String

        ' A concatenated command string, "" until one of the two branches fills it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        ' The axis split decides between the two layouts below: filter the rows when both axes
        ' exist, otherwise filter the columns.
        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' The row filter needs both axes, because axis 0 must be restated before the filtered axis
        ' 1.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' Unlike the drill builders, a pipe follows the set, and ON AXIS(0) is written without
            ' a leading pipe.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' Filter over the row set. For each row, the column tuple below is evaluated with that
            ' row as context, so the comparison reads the value of that row in the clicked column.
            mvarMdxCommand = mvarMdxCommand & "Filter|"
            mvarMdxCommand = mvarMdxCommand & "(|"
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            ' The tuple starts from the cell's column members and ends with the measure.
            mvarMemberFilter = ""
            ' A Nothing or empty CellMembers leaves the tuple as the measure alone.
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    For Each mvarSubMember In MyTableCell.CellMembers
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            ' With a QueryMeasure present, its name closes the tuple. With column member
            ' [Product].[Bikes], the text becomes [Product].[Bikes],[Measures].[Sales].
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

            ' CDbl throws for text that is not numeric, so MyValue must already be a number or a
            ' numeric string. For a cell at column [Product].[Bikes] with measure
            ' [Measures].[Sales], the condition reads "([Product].[Bikes],[Measures].[Sales]) >= "
            ' followed by GetStringFromDouble1 of the value.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ") >= " & GetStringFromDouble1(CDbl(MyValue)) & "|"
            ' Worked numbers: MyValue "1500" becomes 1500 through CDbl. A row worth 2000 in the
            ' clicked column passes >= 1500 and stays, and a row worth 900 is removed.
            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            ' ON AXIS(1) follows the properties with no leading pipe, because the previous
            ' fragment already ended in one.
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            ' Optimized before CELL PROPERTIES is added inside this branch.
            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If

        Else
            ' With only a column axis, the column set itself is filtered. The tuple takes only the
            ' cell's row-axis members, so the measure is evaluated for each column in turn.
            If mvarAxis0Members <> "" Then
                If Me.QueryResult.WithClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                End If
                mvarMdxCommand = mvarMdxCommand & "SELECT|"
                If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                    mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                End If
                mvarMdxCommand = mvarMdxCommand & "Filter|"
                mvarMdxCommand = mvarMdxCommand & "(|"
                ' In this branch the column set itself is the Filter's first argument.
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                mvarMdxCommand = mvarMdxCommand & ",|"

                mvarMemberFilter = ""
                If Not MyTableCell.CellMembers Is Nothing Then
                    If MyTableCell.CellMembers.Count > 0 Then
                        For Each mvarSubMember In MyTableCell.CellMembers
                            ' Only the cell's row-axis members enter the tuple here. With none,
                            ' the tuple is the measure alone, for example ([Measures].[Sales]).
                            If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                If mvarMemberFilter <> "" Then
                                    mvarMemberFilter = mvarMemberFilter & ","
                                End If
                                mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                            End If
                        Next
                    End If
                End If
                If mvarMemberFilter <> "" Then
                    mvarMemberFilter = mvarMemberFilter & ","
                End If
                mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                ' Example: MyValue 100 keeps every column whose value for the tuple is 100 or
                ' more.
                mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ") >= " & GetStringFromDouble1(CDbl(MyValue)) & "|"
                mvarMdxCommand = mvarMdxCommand & ")|"
                If mvarAxis0Properties <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                End If
                mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
                mvarMdxCommand = mvarMdxCommand & "FROM|"
                mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                If Me.QueryResult.WhereClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                End If

                ' Optimized before the optional CELL PROPERTIES tail of this branch.
                mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                If Me.QueryResult.CellPropertiesClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                End If

            End If

        End If

        ' Returns "" when neither branch built a query. This method adds CELL PROPERTIES only
        ' inside the branches.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Keeps only the rows whose value in the clicked cell's column is at most MyValue. Axis
    ''' handling matches GetIsolateCellMax.
    ''' </summary>
    Public Function GetIsolateCellMin(ByVal MyTableMember As ITableMember, ByRef MyTableCell As ITableCell, ByVal MyValue As Object) As String

        ' A concatenated command string, "" until a branch fills it.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Both axes are present, so the row axis is filtered against the clicked column.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is written as read, followed by a pipe and its properties.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' Filter over the row set, with each row judged by its value in the clicked column.
            mvarMdxCommand = mvarMdxCommand & "Filter|"
            mvarMdxCommand = mvarMdxCommand & "(|"
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            mvarMemberFilter = ""
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    For Each mvarSubMember In MyTableCell.CellMembers
                        ' Only column-axis members of the cell go into the tuple in this branch.
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

            ' The same tuple is compared with "<=". A non-numeric MyValue makes CDbl throw before
            ' any text is returned.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ") <= " & GetStringFromDouble1(CDbl(MyValue)) & "|"
            ' Worked numbers: MyValue 500 keeps a row worth 300 in the clicked column and removes
            ' a row worth 800.
            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            ' Optimized before CELL PROPERTIES is added in this branch.
            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If

        Else
            ' Only a column axis exists, so the threshold is applied to the columns.
            If mvarAxis0Members <> "" Then
                If Me.QueryResult.WithClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
                End If
                mvarMdxCommand = mvarMdxCommand & "SELECT|"
                If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                    mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                End If
                ' In this branch the column set is filtered directly.
                mvarMdxCommand = mvarMdxCommand & "Filter|"
                mvarMdxCommand = mvarMdxCommand & "(|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
                mvarMdxCommand = mvarMdxCommand & ",|"

                mvarMemberFilter = ""
                If Not MyTableCell.CellMembers Is Nothing Then
                    If MyTableCell.CellMembers.Count > 0 Then
                        For Each mvarSubMember In MyTableCell.CellMembers
                            ' Only row-axis members of the cell go into the tuple here.
                            If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
                                If mvarMemberFilter <> "" Then
                                    mvarMemberFilter = mvarMemberFilter & ","
                                End If
                                mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                            End If
                        Next
                    End If
                End If
                If mvarMemberFilter <> "" Then
                    mvarMemberFilter = mvarMemberFilter & ","
                End If
                mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                ' On a query with only a column axis, the columns are filtered by the same "<="
                ' test.
                mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ") <= " & GetStringFromDouble1(CDbl(MyValue)) & "|"
                mvarMdxCommand = mvarMdxCommand & ")|"
                If mvarAxis0Properties <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                    mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
                End If
                mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
                mvarMdxCommand = mvarMdxCommand & "FROM|"
                mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

                If Me.QueryResult.WhereClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
                End If

                ' Optimized before the CELL PROPERTIES tail.
                mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

                If Me.QueryResult.CellPropertiesClause <> "" Then
                    mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
                End If
            End If
        End If

        ' Returns "" when no branch ran. CELL PROPERTIES is added only inside the branches.
        Return mvarMdxCommand

    End Function
    ''' <summary>
    ''' Replaces the row axis with its MyCount highest rows by the clicked cell's column value. Both
    ''' axes must exist. Otherwise the result is an empty string.
    ''' </summary>
    Public Function GetIsolateCellBest(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' A concatenated command string, returned only when both axes exist.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' TopCount here always targets the row axis, whichever member was clicked.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is copied as read and followed by a pipe.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' TopCount returns its rows sorted by value, highest first, so the hierarchy order of
            ' the row axis is lost.
            mvarMdxCommand = mvarMdxCommand & "TopCount|"
            ' TopCount(set, count, expression) is written with the row set first.
            mvarMdxCommand = mvarMdxCommand & "(|"
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            ' MyCount is written as given. TopCount with 3 over 10 rows returns the three highest,
            ' and a count above the number of rows returns every row.
            mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            mvarMemberFilter = ""
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    ' Goes through the cell's members in collection order. That order sets the
                    ' order of names inside the tuple.
                    For Each mvarSubMember In MyTableCell.CellMembers
                        ' Only column-axis members enter the tuple, so rows are ranked within the
                        ' clicked column.
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)
            ' The tuple is TopCount's third argument, the numeric expression the rows are ranked
            ' by.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"
            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            ' ON AXIS(1) comes directly after the row properties, with no leading pipe.
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            ' Optimized before the CELL PROPERTIES tail.
            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Else
            ' Without both axes there is no row set to rank, and the caller gets an empty string
            ' even when CELL PROPERTIES is defined.
            Return String.Empty
        End If

        ' Reached only after a successful build. The Else branch returned String.Empty.
        Return mvarMdxCommand
    End Function
    ''' <summary>
    ''' Keeps the MyCount lowest rows by the clicked cell's column value. An empty string is
    ''' returned unless both axes exist.
    ''' </summary>
    Public Function GetIsolateCellWorst(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' A concatenated command string, returned only when both axes exist.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' BottomCount always targets the row axis.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is copied as read before the ranked rows.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' BottomCount returns rows sorted by value, lowest first, and drops the hierarchy
            ' order of the axis.
            mvarMdxCommand = mvarMdxCommand & "BottomCount|"
            ' BottomCount(set, count, expression) takes the same arguments as TopCount.
            mvarMdxCommand = mvarMdxCommand & "(|"
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            ' Example: MyCount 2 over rows worth 40, 10 and 25 returns the row worth 10 and then
            ' the row worth 25.
            mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            mvarMemberFilter = ""
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    For Each mvarSubMember In MyTableCell.CellMembers
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

            ' The tuple of the cell's column members plus the measure is the ranking expression.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Else
            ' No query when an axis is missing, and no CELL PROPERTIES text on its own either.
            Return String.Empty
        End If

        ' Reached only after a successful build.
        Return mvarMdxCommand
    End Function
    ''' <summary>
    ''' Keeps the top rows by the clicked column's value until their running total reaches MyCount
    ''' percent of the column total.
    ''' </summary>
    Public Function GetIsolateCellBestPercent(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' A concatenated command string, returned only when both axes exist.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' The percentage filter needs both axes.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is copied as read before the ranked rows.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' TopPercent sorts descending and stops once the cumulative value reaches the
            ' percentage. With MyCount 20 and row values 50, 30 and 20 against a total of 100,
            ' only the first row is kept.
            mvarMdxCommand = mvarMdxCommand & "TopPercent|"
            mvarMdxCommand = mvarMdxCommand & "(|"
            ' The row set is TopPercent's first argument.
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            ' MyCount is read as a percentage here, not a row count. It is written as a plain
            ' integer.
            mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            mvarMemberFilter = ""
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    For Each mvarSubMember In MyTableCell.CellMembers
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)
            ' Same ranking tuple as GetIsolateCellBest: the cell's column members plus its
            ' measure.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"
            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Else
            ' No query when an axis is missing.
            Return String.Empty
        End If

        ' Reached only after a successful build.
        Return mvarMdxCommand
    End Function
    ''' <summary>
    ''' Keeps the bottom rows by the clicked column's value until their running total reaches
    ''' MyCount percent of the column total.
    ''' </summary>
    Public Function GetIsolateCellWorstPercent(ByVal MyTableMember As ITableMember, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell) As String
        ' A concatenated command string, returned only when both axes exist.
        Dim mvarMdxCommand As String = ""
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' The percentage filter needs both axes.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is copied as read before the ranked rows.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' BottomPercent sorts ascending and stops once the cumulative value reaches the
            ' MyCount percentage.
            mvarMdxCommand = mvarMdxCommand & "BottomPercent|"
            mvarMdxCommand = mvarMdxCommand & "(|"
            mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            ' Example: MyCount 30 with row values 5, 10, 25 and 60, total 100. The running total
            ' is 5, 15, then 40, which reaches 30 percent, so the first three rows come back.
            mvarMdxCommand = mvarMdxCommand & MyCount.ToString & "|"
            mvarMdxCommand = mvarMdxCommand & ",|"

            mvarMemberFilter = ""
            If Not MyTableCell.CellMembers Is Nothing Then
                If MyTableCell.CellMembers.Count > 0 Then
                    For Each mvarSubMember In MyTableCell.CellMembers
                        If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                            If mvarMemberFilter <> "" Then
                                mvarMemberFilter = mvarMemberFilter & ","
                            End If
                            mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                        End If
                    Next
                End If
            End If
            If mvarMemberFilter <> "" Then
                mvarMemberFilter = mvarMemberFilter & ","
            End If
            mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

            ' The tuple of the cell's column members plus the measure is the value each row is
            ' ranked by.
            mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

            mvarMdxCommand = mvarMdxCommand & ")|"
            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Else
            ' No query when an axis is missing.
            Return String.Empty
        End If

        Return mvarMdxCommand
    End Function

    ''' <summary>
    ''' Sorts the row axis by the clicked cell's column tuple. An empty MyPrefix restores the
    ''' hierarchy order instead. Both axes must exist. Otherwise an empty string is returned.
    ''' </summary>
    Public Function OnIsolateCellOrder(ByVal MyTableMember As ITableMember, ByRef MyTableCell As ITableCell, Optional ByVal MyPrefix As String = "ASC") As String
        ' A concatenated command string, returned only when both axes exist.
        Dim mvarAxis1Members As String = ""
        Dim mvarAxis0Properties As String = ""
        Dim mvarAxis0Members As String = ""
        Dim mvarAxis1Properties As String = ""
        Dim mvarMdxCommand As String = ""

        Dim mvarMemberFilter As String
        Dim mvarSubMember As ITableMember

        If Me.QueryResult.QueryAxisObjects.Count > 0 Then
            mvarAxis0Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).NoDimensionPropertiesString
            mvarAxis0Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).DimensionPropertiesString(True)
        End If
        If Me.QueryResult.QueryAxisObjects.Count > 1 Then
            mvarAxis1Members = Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).NoDimensionPropertiesString
            mvarAxis1Properties += Me.QueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).DimensionPropertiesString(True)
        End If

        ' Sorting needs both axes. The column set is restated before the ordered rows.
        If mvarAxis1Members <> "" AndAlso mvarAxis0Members <> "" Then
            If Me.QueryResult.WithClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryResult.WithClause & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            If Me.QueryResult.IsNonEmptyDefinedOnColumn Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' The column set is copied as read, so sorting never changes the columns.
            mvarMdxCommand = mvarMdxCommand & mvarAxis0Members & "|"
            If mvarAxis0Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis0Properties & "|"
            End If
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"
            mvarMdxCommand = mvarMdxCommand & ",|"
            If Me.QueryResult.IsNonEmptyDefinedOnRow Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If
            ' An empty MyPrefix is the signal to undo sorting. Any other text is treated as an
            ' Order direction.
            If MyPrefix <> "" Then
                ' Order(set, expression, flag) ranks the rows by the tuple below, with MyPrefix as
                ' the flag.
                mvarMdxCommand = mvarMdxCommand & "Order|"
                mvarMdxCommand = mvarMdxCommand & "(|"
                ' The row set is passed as read, including any wrapper an earlier action put
                ' around it.
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                mvarMdxCommand = mvarMdxCommand & ",|"

                ' The sort key is the tuple of the cell's column members plus its measure, so rows
                ' are ordered by their value in the clicked column.
                mvarMemberFilter = ""
                If Not MyTableCell.CellMembers Is Nothing Then
                    If MyTableCell.CellMembers.Count > 0 Then
                        For Each mvarSubMember In MyTableCell.CellMembers
                            If mvarSubMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
                                If mvarMemberFilter <> "" Then
                                    mvarMemberFilter = mvarMemberFilter & ","
                                End If
                                mvarMemberFilter = mvarMemberFilter & mvarSubMember.Member.UniqueName
                            End If
                        Next
                    End If
                End If
                If mvarMemberFilter <> "" Then
                    mvarMemberFilter = mvarMemberFilter & ","
                End If
                mvarMemberFilter = mvarMemberFilter & If(MyTableCell.QueryMeasure Is Nothing = False, MyTableCell.QueryMeasure.MeasureName, String.Empty)

                ' Example: a cell in column [Product].[Bikes] with [Measures].[Sales] and MyPrefix
                ' DESC gives Order(rows, ([Product].[Bikes],[Measures].[Sales]), DESC).
                mvarMdxCommand = mvarMdxCommand & "(" & mvarMemberFilter & ")|"

                mvarMdxCommand = mvarMdxCommand & ",|"
                ' MyPrefix is inserted verbatim as the Order flag. ASC and DESC sort within each
                ' parent, while BASC and BDESC break the hierarchy.
                mvarMdxCommand = mvarMdxCommand & MyPrefix & "|"
                ' Closes Order. The row properties and ON AXIS(1) follow.
                mvarMdxCommand = mvarMdxCommand & ")|"
            Else
                ' Hierarchize puts the row members back into natural hierarchy order, which
                ' removes an earlier Order.
                mvarMdxCommand = mvarMdxCommand & "Hierarchize|"
                mvarMdxCommand = mvarMdxCommand & "(|"
                ' Hierarchize wraps the row set exactly as read, so an Order already inside that
                ' text is undone by the hierarchy sort around it.
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Members & "|"
                mvarMdxCommand = mvarMdxCommand & ")|"
            End If

            If mvarAxis1Properties <> "" Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & mvarAxis1Properties & "|"
            End If
            ' ON AXIS(1) follows the row properties with no leading pipe.
            mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryResult.CubeName & "|"

            If Me.QueryResult.WhereClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & Me.QueryResult.WhereClause
            End If

            ' Optimized before the CELL PROPERTIES tail.
            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            If Me.QueryResult.CellPropertiesClause <> "" Then
                mvarMdxCommand = mvarMdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Me.QueryResult.CellPropertiesClause
            End If
        Else
            Return String.Empty
        End If

        ' Reached only after a successful build. The Else branch returned String.Empty.
        Return mvarMdxCommand
    End Function
#End Region

End Class
