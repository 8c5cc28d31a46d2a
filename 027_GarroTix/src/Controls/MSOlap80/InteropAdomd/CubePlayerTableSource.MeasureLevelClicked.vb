' Handles a click on a measure level in the cube player table by letting the user pick a dimension
' in a dialog and then re-running the grid's query with that dimension added. The dialog is seeded
' from the current result's query strings, dimensions and slicer, and reports the chosen axis, MDX
' fragment, filter objects and hierarchy. A page-axis choice rebuilds the whole statement around
' the existing axis clauses with a merged WHERE slicer. A row or column choice is delegated to
' GetAddDimensionMdx after working out whether the new hierarchy goes first or second on that
' axis. Either way a new history entry is prepared and the finished MDX is run through
' ExecuteInternalQuery.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ControlBase
Imports System.Runtime.InteropServices
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdSolutions
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region "Members"
#End Region

#Region "Properties"
        ''' <summary>
        ''' Private accessor that reads and writes mvarMDXSearchCommandCPTS with no extra logic.
        ''' </summary>
        Private Property MDXSearchCommandCPTS() As String
            Get
                Return mvarMDXSearchCommandCPTS
            End Get
            Set(ByVal value As String)
                mvarMDXSearchCommandCPTS = value
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' MyLevel supplies the dimension offered to the dialog and the hierarchy passed to
        ''' GetAddDimensionMdx. MyIndex is the axis handed to AddMeasure. MyNonEmpty is not read in
        ''' this method.
        ''' </summary>
        Private Sub OnMeasureLevelClicked(ByRef MyLevel As Level, ByVal MyIndex As TableAxisIndexEnum, Optional ByVal MyNonEmpty As Boolean = False)
            Dim Axis As TableAxisIndexEnum
            Dim QueryStrings As QueryStrings
            Dim ParserObjects As Parser.ParserObjects
            Dim frm As DialogSelectDimension
            Dim MdxString As String
            Dim Mdx As String = ""
            MdxString = ""
            Dim SqlFilter As String = ""
            Dim WithMemberExpression As String = ""
            Dim ParserFilterMember As Parser.ParserFilterMember
            Dim ParserFilterMembers As Parser.ParserFilterMembers
            Dim Where As String
            Dim FilterWithCommand As String
            Dim ParserDesigner As Parser.ParserDesigner
            Dim DimensionStrings As QueryStrings
            Dim Heirarchy As Heirarchy
            Dim Heir As Heirarchy
            Dim OptionPosition As Integer
            Dim MemberDone As Boolean
            Dim ADOMDMember As ADOMD.Member
            ' Without a result, a cube or a cell set there is no current query to extend, so the
            ' method does nothing.
            If QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            ' These locals are reset to Nothing before GetDimensions receives them, so the dialog
            ' is seeded only with what the current result supplies.
            QueryStrings = Nothing
            DimensionStrings = Nothing
            ParserObjects = Nothing
            Heirarchy = Nothing
            QueryTableResult.GetDimensions(QueryStrings, DimensionStrings)
            frm = New DialogSelectDimension(mvarCurrentCube, False)
            frm.TreeViewDimensions.ImageList = ImageList16Olap
            frm.TreeViewControl.ImageList = ImageList16Olap
            frm.TreeViewLevel.ImageList = ImageList16Olap
            frm.ImageList16 = ImageList16
            frm.ImageList16Olap = ImageList16Olap
            frm.InitialiseControlState(QueryStrings, DimensionStrings)
            ' Existing filter members are loaded into the dialog only when the current query
            ' already has a WHERE clause.
            If QueryTableResult.WhereClause <> "" Then
                frm.InitialiseFilterMembers(QueryTableResult.CellSet.FilterAxis)
            End If
            frm.AddMeasure(MyLevel.Dimension, MyIndex)
            frm.ShowDialog(Me)
            ' Every output is read only on OK. After a cancel, Mdx stays empty and ParserObjects
            ' stays Nothing, so neither branch below builds any MDX.
            If frm.DialogOk = True Then
                Mdx = frm.MdxCommand
                Axis = frm.TableAxisIndex
                ' SqlFilter keeps the existing slicer so the page-axis branch can combine it with
                ' the new filter.
                If QueryTableResult.WhereClause <> "" Then SqlFilter = frm.GetWhereClause(QueryTableResult)
                If Axis = TableAxisIndexEnum.PageAxis Then
                    ParserObjects = frm.FilterParserObjects
                End If
                WithMemberExpression = frm.WithMemberExpression
                Heirarchy = frm.Heirarchy
            End If
            ' The dialog is closed and disposed here, before any query work, so its outputs must
            ' already be copied into locals.
            frm.Close()
            frm.Dispose()
            frm = Nothing
            ' A page-axis choice adds to the slicer rather than to an axis. With no parsed filter
            ' objects there is nothing to add, and the method exits without running a query.
            If Axis = TableAxisIndexEnum.PageAxis Then
                If ParserObjects Is Nothing Then Exit Sub
                If ParserObjects.Count <= 0 Then Exit Sub
                Where = String.Empty
                FilterWithCommand = String.Empty
                ' ParserDesigner turns the dialog's parser objects into a WHERE fragment and
                ' collects any filter members that need calculated-member definitions.
                ParserDesigner = New Parser.ParserDesigner(True, True)
                ParserDesigner.measuresHUN = measuresHUn
                Where = ParserDesigner.WhereClause(ParserObjects, False)
                ' The designer's filter members are copied into a fresh collection, and a WITH
                ' command is generated only when at least one exists.
                ParserFilterMembers = New Parser.ParserFilterMembers
                If ParserDesigner.ParserFilterMembers Is Nothing = False AndAlso ParserDesigner.ParserFilterMembers.Count > 0 Then
                    For Each ParserFilterMember In ParserDesigner.ParserFilterMembers
                        ParserFilterMembers.Add(ParserFilterMember)
                    Next
                End If
                If ParserFilterMembers Is Nothing = False AndAlso ParserFilterMembers.Count > 0 Then
                    FilterWithCommand = ParserDesigner.GetFilterWithCommand(ParserFilterMembers)
                End If
                ' Tokens are joined with "|" and passed to OptimizeMdxCommand afterwards. With
                ' existing WITH text A and filter command B this gives "WITH|A|B|". With no
                ' existing WITH text and only B it gives "WITH|B|".
                If QueryTableResult.WithClause <> "" Then
                    MdxString = MdxString & "WITH|" & QueryTableResult.WithClause & "|"
                    If FilterWithCommand <> "" Then
                        MdxString = MdxString & FilterWithCommand & "|"
                    End If
                Else
                    If FilterWithCommand <> "" Then
                        MdxString = MdxString & "WITH|" & FilterWithCommand & "|"
                    End If
                End If
                MdxString &= "SELECT|"
                ' Without at least one axis clause no valid SELECT can be formed, so the method
                ' stops and runs no query.
                If QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Sub
                MdxString = MdxString & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                MdxString &= "ON AXIS(0)|"
                ' Axis 1 is included only when the current result has a second axis object.
                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    MdxString &= ",|"
                    MdxString = MdxString & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                    MdxString &= "ON AXIS(1)|"
                End If
                MdxString &= "FROM|"
                MdxString = MdxString & QueryTableResult.CubeName & "|"
                ' With existing slicer S and new fragment W, the result is "WHERE|(|S,|W||)". With
                ' only one of them, the tuple holds just that one. With neither, no WHERE is
                ' emitted.
                If SqlFilter <> "" Then
                    MdxString = MdxString & "WHERE|" & "(|" & SqlFilter
                    If Where <> "" Then
                        MdxString &= ",|"
                        MdxString = MdxString & Where & "|"
                    End If
                    MdxString &= "|" & ")"
                Else
                    If Where <> "" Then
                        MdxString = MdxString & "WHERE|" & "(|" & Where
                        MdxString &= "|" & ")"
                    End If
                End If
                MdxString = CommonRoutines.OptimizeMdxCommand(MdxString)
            ElseIf Mdx <> "" Then
                Heir = Nothing
                ' OptionPosition 1 is the default slot handed to GetAddDimensionMdx. It becomes 0
                ' only through the checks below.
                OptionPosition = 1
                ' The hierarchy to compare comes from menuAddDimension.Tag, which may hold a
                ' QueryTableParserMember or an ADOMD member. GetType Is requires an exact type, so
                ' subclasses of either type are not matched.
                If menuAddDimension.Tag Is Nothing = False Then
                    MemberDone = True
                    If MemberDone = (menuAddDimension.Tag.GetType Is GetType(QueryTableParserMember)) Then
                        Heir = CType(menuAddDimension.Tag, QueryTableParserMember).Level.Heirarchy
                    ElseIf MemberDone = (menuAddDimension.Tag.GetType Is GetType(ADOMD.Member)) Then
                        ADOMDMember = CType(menuAddDimension.Tag, ADOMD.Member)
                        Heir = mvarCurrentCube.HeirarchyFromUniqueName(mvarCurrentCube.GetParentHeirarchyUniqueName(ADOMDMember))
                    End If
                    If Heir Is Nothing = False Then
                        Select Case Axis
                            Case TableAxisIndexEnum.RowAxis
                                ' With two or more row hierarchies, position 0 is chosen only if
                                ' the first one is Heir, and no prompt appears. With exactly one,
                                ' the user chooses the left or right side. With none, the default
                                ' is kept.
                                If QueryTableResult.CPRowQueryHierarchies.Count > 1 Then
                                    If QueryTableResult.CPRowQueryHierarchies(0).UniqueName.Equals(Heir.UniqueName) Then
                                        OptionPosition = 0
                                    End If
                                ElseIf QueryTableResult.CPRowQueryHierarchies.Count = 1 Then
                                    Using FrmSelectOption As New FrmSelectOption("CubePlayer", "R", My.Resources.Resources.AddToRowsLeft, My.Resources.Resources.AddRowsRight)
                                        ' Cancelling the choice abandons the whole add, and no
                                        ' query runs.
                                        If FrmSelectOption.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                            Exit Sub
                                        End If
                                        If FrmSelectOption.FirstSelected = True Then OptionPosition = 0
                                    End Using
                                End If
                            Case TableAxisIndexEnum.ColumnAxis
                                ' Same rule as for rows, using the column hierarchies and a top or
                                ' bottom choice.
                                If QueryTableResult.CPColumnQueryHierarchies.Count > 1 Then
                                    If QueryTableResult.CPColumnQueryHierarchies(0).UniqueName.Equals(Heir.UniqueName) Then
                                        OptionPosition = 0
                                    End If
                                ElseIf QueryTableResult.CPColumnQueryHierarchies.Count = 1 Then
                                    Using FrmSelectOption As New FrmSelectOption("CubePlayer", "C", My.Resources.Resources.AddToColumnsTop, My.Resources.Resources.AddToColumnsBottom)
                                        If FrmSelectOption.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
                                        If FrmSelectOption.FirstSelected = True Then OptionPosition = 0
                                    End Using
                                End If
                        End Select
                    End If
                End If

                ' The dimension added is MyLevel's hierarchy, combined with the dialog's MDX
                ' fragment, WITH expression and target axis at OptionPosition.
                MdxString = QueryTableResult.GetAddDimensionMdx(MyLevel.Heirarchy, _
                    Mdx, WithMemberExpression, Axis, False, OptionPosition)
                MdxString = CommonRoutines.OptimizeMdxCommand(MdxString)
            End If
            ' The history entry is tagged as an add-measure drill and receives a name only when
            ' the dialog returned a hierarchy.
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.DrillQueryAddMeasure)
            If Heirarchy Is Nothing = False Then
                ' When the hierarchy differs from its dimension, both names are joined. For
                ' example, dimension Time with hierarchy Fiscal gives ShortName "Time.Fiscal" and
                ' a friendly name of the localized add-dimension text followed by "(Time.Fiscal)".
                If Heirarchy.Dimension.UniqueName <> Heirarchy.UniqueName Then
                    mvarQueryInternalBase.ShortName = Heirarchy.Dimension.Name & "." & Heirarchy.Name
                    mvarQueryInternalBase.ItemUniqueName = Heirarchy.Dimension.UniqueName & "." & Heirarchy.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & mvarQueryInternalBase.ShortName & ")"
                Else
                    mvarQueryInternalBase.ShortName = Heirarchy.Dimension.Name
                    mvarQueryInternalBase.ItemUniqueName = Heirarchy.Dimension.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & mvarQueryInternalBase.ShortName & ")"
                End If
            End If
            ' The query runs only when one of the branches produced MDX. An empty string skips
            ' execution.
            If MdxString <> "" Then ExecuteInternalQuery(MdxString, False)
        End Sub
#End Region
    End Class

End Namespace
