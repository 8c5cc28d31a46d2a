' Adds a calculated "percent of parent" measure to the cube grid when a measure's context-menu
' item is clicked, then re-runs the query with that measure placed beside its source measure. Each
' handler reads the measure from the menu item's Tag and picks a working QueryTableResult. When
' table operations exist, that result is rebuilt from the stored base MDX; otherwise the live
' result is used. The handler then finds a caption that is not yet taken, writes a WITH MEMBER
' fragment, and has the result object build the full MDX before it goes to internal execution. The
' naming helpers try numeric suffixes until a name is free, and a separate routine runs internal
' queries on a fresh asynchronous query object.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle

#Region "Percent to Row"
    ''' <summary>
    ''' Row-axis handler. It returns silently when the sender is not a ToolStripMenuItem, when the
    ''' Tag is empty, or when the member is not on a measure level, and the outer Try swallows every
    ''' exception, so a failure shows nothing to the user.
    ''' </summary>
    Private Sub OnPercentToRowParent(sender As Object, e As EventArgs)
        Dim mvarMeasureCaption As String = ""
        Dim MyCaption As String = ""
        Dim MyHeirarchy As Heirarchy = Nothing
        Dim RowMenuItem As ToolStripMenuItem
        RowMenuItem = Nothing

        If sender Is Nothing Then Exit Sub

        ' This compares exact types, so a class derived from ToolStripMenuItem is rejected as
        ' well.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        RowMenuItem = sender
        If RowMenuItem Is Nothing Then Exit Sub
        If RowMenuItem.Tag Is Nothing Then Exit Sub

        Try

            ' Select Case True tests the cases in order. A Tag of any other type matches neither
            ' case, leaves the caption and hierarchy empty, and is stopped by the checks after the
            ' working result is chosen.
            Select Case True
                Case RowMenuItem.Tag.GetType Is GetType(QueryTableParserMember)
                    Dim Member As QueryTableParserMember = RowMenuItem.Tag
                    If Member Is Nothing Then Exit Sub
                    If Member.Level Is Nothing Then Exit Sub
                    If Member.Level.IsMeasureLevel = False Then Exit Sub
                    mvarMeasureCaption = Member.UniqueName
                    MyCaption = Member.Caption
                    MyHeirarchy = Member.Level.Heirarchy
                ' An ADOMD member carries only a level name, so its Level is looked up through
                ' LevelFromUniqueName. An unknown level ends the handler.
                Case RowMenuItem.Tag.GetType Is GetType(AdomdClient.Member)
                    Dim Member As AdomdClient.Member = RowMenuItem.Tag
                    If Member Is Nothing Then Exit Sub
                    Dim MyLevel As Level = Nothing
                    MyLevel = LevelFromUniqueName(Member.LevelName)
                    If MyLevel Is Nothing Then Exit Sub
                    If MyLevel.IsMeasureLevel = False Then Exit Sub
                    mvarMeasureCaption = Member.UniqueName
                    MyCaption = Member.Caption
                    MyHeirarchy = MyLevel.Heirarchy
            End Select

            Dim MyQueryTableResult As QueryTableResult

            ' With table operations active and a saved base MDX, a new result is built from that
            ' base. It copies the display mode and operations list and adds only the measures
            ' whose captions contain neither SUMA_STRING nor AVG_STRING. The inner Try lets a
            ' partly copied measure list go forward.
            If (QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                Dim MyBaseMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                MyQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, MyBaseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                MyQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                MyQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    For Each MyQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If (MyQueryMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso _
                            MyQueryMeasure.MeasureCaption.Contains(AVG_STRING) = False) Then
                            MyQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
                        End If

                    Next

                Catch ex As Exception
                End Try
            Else
                ' Without table operations the live result is used directly, so its measure list
                ' is not filtered and is the one read below.
                MyQueryTableResult = QueryTableResult
            End If

            If MyHeirarchy Is Nothing Then Exit Sub
            If mvarMeasureCaption = "" Then Exit Sub
            If MyCaption = "" Then Exit Sub

            ' Every MEASURE_| placeholder becomes the source measure's unique name. The expression
            ' divides the cell value by the value at the parent of the current member of the last
            ' hierarchy in the row axis's first tuple. IIF returns NULL when that parent value is
            ' 0, which avoids a division by zero. Example: Sales 25 under a parent of 100 gives
            ' 0.25, which the PERCENT format shows as 25%.
            Dim MyFunctionstringCaption As String = "IIF((MEASURE_|,Axis(1).Item(0).Item(Axis(1).Item(0).Count-1).Dimension.CurrentMember.Parent)=0,NULL,MEASURE_|/(MEASURE_|,Axis(1).Item(0).Item(Axis(1).Item(0).Count-1).Dimension.CurrentMember.Parent))"
            ' A start of 1 and a count of -1 make Replace change all three placeholders, not only
            ' the first.
            MyFunctionstringCaption = Replace(MyFunctionstringCaption, "MEASURE_|", mvarMeasureCaption, 1, -1)
            MyCaption = MyCaption & " % of Row Parent"
            ' If "Sales % of Row Parent" is already a measure, this returns "Sales % of Row Parent
            ' 1", so a second click adds a second member instead of clashing with the first.
            MyCaption = GetPercentToParentCaption(MyCaption, MyQueryTableResult)
            If MyCaption = "" Then Exit Sub

            Dim MyMeasureList As String = ""
            Dim MySetMDX As String = ""
            ' This joins the measures with ",|" and puts the new member straight after the measure
            ' whose MeasureName equals the source unique name. For measures A and B with B
            ' clicked, the list is "A,|B,|[Measures].[B % of Row Parent]". If no name matches, the
            ' new member is left out of the list.
            For Each MyQueryMeasure As QueryMeasure In MyQueryTableResult.QueryMeasures
                If MyMeasureList <> "" Then MyMeasureList &= ",|"
                MyMeasureList &= MyQueryMeasure.MeasureName
                If MyQueryMeasure.MeasureName.Equals(mvarMeasureCaption) = True Then MyMeasureList &= ",|[Measures].[" & MyCaption & "]"
            Next

            ' From here mvarMeasureCaption holds the new calculated member's name, not the source
            ' measure's name.
            mvarMeasureCaption = "[Measures].[" & MyCaption & "]"

            ' The fragment reads MEMBER name AS 'expression', FORMAT_STRING = 'PERCENT', with "|"
            ' separators kept in the same style as the measure list. It is handed unchanged to
            ' GetInsertDimensionMdx.
            MySetMDX &= "MEMBER|"
            MySetMDX &= mvarMeasureCaption & "|"

            MySetMDX &= "AS|"
            MySetMDX &= "'" & MyFunctionstringCaption & "|'|"

            MySetMDX &= "|"

            MySetMDX &= ","
            MySetMDX &= "FORMAT_STRING = 'PERCENT'|"

            Dim MyStrings As New CPStrings

            Dim MyMdx As String = ""
            ' The row variant takes the column dimensions and inserts on the columns axis, so the
            ' new measure becomes a column. The column handler mirrors this with rows and swaps
            ' the two Boolean flags.
            MyQueryTableResult.ExtractColumnDimensions(MyStrings, True)
            MyMdx = MyQueryTableResult.GetInsertDimensionMdx(MyHeirarchy, MyStrings, MyMeasureList, MySetMDX, TableAxisIndexEnum.ColumnsAxis, True, False)
            MyMdx = CommonRoutines.OptimizeMdxCommand(MyMdx)
            ' The CELL PROPERTIES clause is added after OptimizeMdxCommand has run, so the
            ' optimizer never sees it.
            If MyQueryTableResult.CellPropertiesClause <> "" Then MyMdx &= ControlChars.NewLine & ControlChars.NewLine & "CELL PROPERTIES" & ControlChars.NewLine & MyQueryTableResult.CellPropertiesClause
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            ' Any earlier internal history entry is replaced with a CustomFunction entry whose
            ' short name and unique name identify this operation.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.CustomFunction)
            mvarQueryInternalBase.ShortName = "Percent to Row Parent"
            mvarQueryInternalBase.ItemUniqueName = "Percent to Row Parent"
            mvarQueryInternalBase.FriendlyName = "AddRemove Members ( " & mvarQueryInternalBase.ShortName & " )"

            ' With TestingMod_SumAndAverage on and table operations present, the generated MDX is
            ' saved as the new base, both in the style store and in TableOperationsBaseMDX.
            ' AdditionalRowsAndColumnsCalculation then rewrites it, so the saved base is the MDX
            ' as it stood before that step.
            If TestingMod_SumAndAverage = True Then
                If MyQueryTableResult.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MyMdx)
                    TableOperationsBaseMDX = MyMdx
                    MyMdx = AdditionalRowsAndColumnsCalculation(sender, e, MyQueryTableResult, MyMdx)
                End If
            End If

            ' An empty MDX string, for example one returned by the additional calculation, skips
            ' execution and leaves the grid unchanged.
            If MyMdx <> "" Then ExecuteInternalQuery(MyMdx, False)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Column-axis mirror of the row handler. It differs in using Axis(0), the " % of Column
    ''' Parent" suffix, row dimensions, the rows axis with swapped flags, and a FriendlyName without
    ''' spaces inside the parentheses.
    ''' </summary>
    Private Sub OnPercentToColumnParent(sender As Object, e As EventArgs)
        Dim mvarMeasureCaption As String = ""
        Dim MyCaption As String = ""
        Dim MyHeirarchy As Heirarchy = Nothing
        Dim ColumnMenuItem As ToolStripMenuItem
        ColumnMenuItem = Nothing

        If sender Is Nothing Then Exit Sub

        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        ColumnMenuItem = sender
        If ColumnMenuItem Is Nothing Then Exit Sub
        If ColumnMenuItem.Tag Is Nothing Then Exit Sub

        Try

            Select Case True
                Case ColumnMenuItem.Tag.GetType Is GetType(QueryTableParserMember)
                    Dim Member As QueryTableParserMember = ColumnMenuItem.Tag
                    If Member Is Nothing Then Exit Sub
                    If Member.Level Is Nothing Then Exit Sub
                    If Member.Level.IsMeasureLevel = False Then Exit Sub
                    mvarMeasureCaption = Member.UniqueName
                    MyCaption = Member.Caption
                    MyHeirarchy = Member.Level.Heirarchy
                Case ColumnMenuItem.Tag.GetType Is GetType(AdomdClient.Member)
                    Dim Member As AdomdClient.Member = ColumnMenuItem.Tag
                    If Member Is Nothing Then Exit Sub
                    Dim MyLevel As Level = Nothing
                    MyLevel = LevelFromUniqueName(Member.LevelName)
                    If MyLevel Is Nothing Then Exit Sub
                    If MyLevel.IsMeasureLevel = False Then Exit Sub
                    mvarMeasureCaption = Member.UniqueName
                    MyCaption = Member.Caption
                    MyHeirarchy = MyLevel.Heirarchy
            End Select

            Dim MyQueryTableResult As QueryTableResult

            If (QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                Dim MyBaseMdx As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                MyQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, MyBaseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                MyQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                MyQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    For Each MyQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If (MyQueryMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso _
                            MyQueryMeasure.MeasureCaption.Contains(AVG_STRING) = False) Then
                            MyQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
                        End If

                    Next

                Catch ex As Exception
                End Try
            Else
                MyQueryTableResult = QueryTableResult
            End If

            If MyHeirarchy Is Nothing Then Exit Sub
            If mvarMeasureCaption = "" Then Exit Sub
            If MyCaption = "" Then Exit Sub

            ' Axis(0) is the column axis, so the parent is taken from the last hierarchy in the
            ' column axis's first tuple. The zero-to-NULL guard is the same as in the row version.
            Dim MyFunctionstringCaption As String = "IIF((MEASURE_|,Axis(0).Item(0).Item(Axis(0).Item(0).Count-1).Dimension.CurrentMember.Parent)=0,NULL,MEASURE_|/(MEASURE_|,Axis(0).Item(0).Item(Axis(0).Item(0).Count-1).Dimension.CurrentMember.Parent))"
            MyFunctionstringCaption = Replace(MyFunctionstringCaption, "MEASURE_|", mvarMeasureCaption, 1, -1)
            MyCaption = MyCaption & " % of Column Parent"
            MyCaption = GetPercentToParentCaption(MyCaption, MyQueryTableResult)
            If MyCaption = "" Then Exit Sub

            Dim MyMeasureList As String = ""
            Dim MySetMDX As String = ""
            For Each MyQueryMeasure As QueryMeasure In MyQueryTableResult.QueryMeasures
                If MyMeasureList <> "" Then MyMeasureList &= ",|"
                MyMeasureList &= MyQueryMeasure.MeasureName
                If MyQueryMeasure.MeasureName.Equals(mvarMeasureCaption) = True Then MyMeasureList &= ",|[Measures].[" & MyCaption & "]"
            Next

            mvarMeasureCaption = "[Measures].[" & MyCaption & "]"

            MySetMDX &= "MEMBER|"
            MySetMDX &= mvarMeasureCaption & "|"

            MySetMDX &= "AS|"
            MySetMDX &= "'" & MyFunctionstringCaption & "|'|"

            MySetMDX &= "|"

            MySetMDX &= ","
            MySetMDX &= "FORMAT_STRING = 'PERCENT'|"

            Dim MyStrings As New CPStrings

            Dim MyMdx As String = ""
            ' The row dimensions are pulled out because the new member is inserted on the rows
            ' axis, the reverse of the row handler.
            MyQueryTableResult.ExtractRowDimensions(MyStrings, True)
            MyMdx = MyQueryTableResult.GetInsertDimensionMdx(MyHeirarchy, MyStrings, MyMeasureList, MySetMDX, TableAxisIndexEnum.RowsAxis, False, True)
            MyMdx = CommonRoutines.OptimizeMdxCommand(MyMdx)
            If MyQueryTableResult.CellPropertiesClause <> "" Then MyMdx &= ControlChars.NewLine & ControlChars.NewLine & "CELL PROPERTIES" & ControlChars.NewLine & MyQueryTableResult.CellPropertiesClause
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.CustomFunction)
            mvarQueryInternalBase.ShortName = "Percent to Column Parent"
            mvarQueryInternalBase.ItemUniqueName = "Percent to Column Parent"
            mvarQueryInternalBase.FriendlyName = "AddRemove Members (" & mvarQueryInternalBase.ShortName & ")"

            If TestingMod_SumAndAverage = True Then
                If MyQueryTableResult.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MyMdx)
                    TableOperationsBaseMDX = MyMdx
                    MyMdx = AdditionalRowsAndColumnsCalculation(sender, e, MyQueryTableResult, MyMdx)
                End If
            End If

            If MyMdx <> "" Then ExecuteInternalQuery(MyMdx, False)
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' A Nothing result falls back to the live QueryTableResult. Names are tested as
    ''' "[Measures].[caption]" keys in QueryMeasures. A free caption is returned unchanged;
    ''' otherwise suffixes 1 to 100000 are tried in turn. If every suffix is taken, the original
    ''' caption is returned.
    ''' </summary>
    Protected Function GetPercentToParentCaption(ByVal MyCaption As String, ByVal qtr As QueryTableResult) As String
        Dim MySuffixID As Integer
        Dim MyNewCaption As String = MyCaption
        If qtr Is Nothing Then qtr = QueryTableResult
        ' Check Exists
        If qtr.QueryMeasures.Item("[Measures].[" & MyNewCaption & "]") Is Nothing Then Return MyNewCaption
        For MySuffixID = 1 To 100000
            If qtr.QueryMeasures.Item("[Measures].[" & MyNewCaption & " " & MySuffixID.ToString & "]") Is Nothing Then Return MyNewCaption & " " & MySuffixID.ToString
        Next
        Return MyNewCaption
    End Function


    ''' <summary>
    ''' A name counts as taken when its bracketed text occurs anywhere in SourceMdx, including
    ''' inside a longer name. Caption "Set" gives "[Set]", then "[Set 1]", "[Set 2]" and so on.
    ''' Unlike the caption helper, this function has no fallback for a Nothing qtr.
    ''' </summary>
    Protected Function GetSetUniqueName(ByVal MyCaption As String, ByVal qtr As QueryTableResult) As String

        Dim MySuffixID As Integer
        Dim MyNewCaption As String = "[" & MyCaption & "]"

        If qtr.SourceMdx.Contains(MyNewCaption) = False Then Return MyNewCaption

        For MySuffixID = 1 To 100000
            MyNewCaption = "[" + MyCaption + " " + MySuffixID.ToString + "]"
            If qtr.SourceMdx.Contains(MyNewCaption) = False Then Return MyNewCaption
        Next

        Return MyNewCaption
    End Function


    ''' <summary>
    ''' This builds "dimension.[caption]" and checks it against SourceMdx by substring. For
    ''' "[Product]" and "Other" it tries "[Product].[Other]", then "[Product].[Other 1]". Setting
    ''' MySuffixID to 1 has no effect because the loop sets it again.
    ''' </summary>
    Protected Function GetMemberUniqueName(ByVal MyDimension As String, ByVal MyCaption As String, ByVal qtr As QueryTableResult) As String

        Dim MySuffixID As Integer = 1

        Dim MyMemberUniqueName As String = MyDimension & ".[" & MyCaption & "]"
        If qtr.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName

        For MySuffixID = 1 To 100000
            MyMemberUniqueName = MyDimension & ".[" & MyCaption & " " & MySuffixID.ToString & "]"
            If qtr.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName
        Next

        Return MyMemberUniqueName

    End Function

    ''' <summary>
    ''' The suffix goes inside the parentheses with no space. "[Product]", "Bikes" and "Sum" give
    ''' "[Product].[Bikes (Sum)]", then "[Product].[Bikes (Sum1)]". The uniqueness test is a plain
    ''' substring search of SourceMdx.
    ''' </summary>
    Protected Function GetSumMemberUniqueName(ByVal MyDimension As String, ByVal MyMemberCaption As String, ByVal MyCaption As String, ByVal qtr As QueryTableResult) As String

        Dim MySuffixID As Integer = 1

        Dim MyMemberUniqueName As String = MyDimension & ".[" & MyMemberCaption & " (" & MyCaption & ")" & "]"
        If qtr.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName

        For MySuffixID = 1 To 100000
            MyMemberUniqueName = MyDimension & ".[" & MyMemberCaption & " (" & MyCaption & MySuffixID.ToString & ")" & "]"
            If qtr.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName
        Next

        Return MyMemberUniqueName

    End Function

#Region "Measure & Member"
    ''' <summary>
    ''' Same logic and results as GetMemberUniqueName, including the substring test against
    ''' SourceMdx and the return of the last candidate tried when all suffixes are taken.
    ''' </summary>
    Protected Function GetMemberUniqueName_Only(ByVal MyDimension As String, ByVal MyCaption As String, ByVal QTR As QueryTableResult) As String

        Dim MySuffixID As Integer = 1

        Dim MyMemberUniqueName As String = MyDimension & ".[" & MyCaption & "]"
        If QTR.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName

        For MySuffixID = 1 To 100000
            MyMemberUniqueName = MyDimension & ".[" & MyCaption & " " & MySuffixID.ToString & "]"
            If QTR.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName
        Next

        Return MyMemberUniqueName

    End Function

    ''' <summary>
    ''' Same logic and results as GetSumMemberUniqueName: the numeric suffix is placed inside the
    ''' parentheses after the caption.
    ''' </summary>
    Protected Function GetSumMemberUniqueName_Only(ByVal MyDimension As String, ByVal MyMemberCaption As String, ByVal MyCaption As String, ByVal QTR As QueryTableResult) As String

        Dim MySuffixID As Integer = 1

        Dim MyMemberUniqueName As String = MyDimension & ".[" & MyMemberCaption & " (" & MyCaption & ")" & "]"
        If QTR.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName

        For MySuffixID = 1 To 100000
            MyMemberUniqueName = MyDimension & ".[" & MyMemberCaption & " (" & MyCaption & MySuffixID.ToString & ")" & "]"
            If QTR.SourceMdx.Contains(MyMemberUniqueName) = False Then Return MyMemberUniqueName
        Next

        Return MyMemberUniqueName

    End Function

#End Region
#End Region


    ''' <summary>
    ''' This and the three interface members after it are empty overridable hooks, so the base class
    ''' does nothing when a row or column function runs. A derived class must override them to
    ''' react.
    ''' </summary>
    Public Overridable Sub OnExecuteRowFunction(ByRef MyParserFunction As ParserFunction) Implements IQueryGridSyle.OnExecuteRowFunction

    End Sub

    Public Overridable Sub OnExecuteColumnFunction(ByRef MyParserFunction As ParserFunction) Implements IQueryGridSyle.OnExecuteColumnFunction

    End Sub

    ''' <summary>
    ''' These overloads also receive the hierarchy ByRef, so an override may change both the
    ''' function and the hierarchy seen by the caller.
    ''' </summary>
    Public Overridable Sub OnExecuteRowFunction(ByRef MyParserFunction As ParserFunction, ByRef MyHierarchy As Heirarchy) Implements IQueryGridSyle.OnExecuteRowFunction

    End Sub

    Public Overridable Sub OnExecuteColumnFunction(ByRef MyParserFunction As ParserFunction, ByRef MyHierarchy As Heirarchy) Implements IQueryGridSyle.OnExecuteColumnFunction

    End Sub

#Region "CPAsynQuery"
    ''' <summary>
    ''' This wraps mvarCPAsynQuery. ExecuteInternalQueryInNewThread disposes and replaces the object
    ''' on every call, so a reference read here can be stale after the next internal query.
    ''' </summary>
    Public Property CPAsynQuery() As CPAsynQuery
        Get
            Return mvarCPAsynQuery
        End Get
        Set(ByVal value As CPAsynQuery)
            mvarCPAsynQuery = value
        End Set
    End Property


#End Region
    ''' <summary>
    ''' This clears the grid, resets the internal measures and builds a new internal
    ''' QueryTableResult that takes over the header lengths, last measure name and default measure
    ''' from the live result. It then starts the MDX on a new CPAsynQuery running on its own thread.
    ''' Errors are shown in a message box rather than swallowed.
    ''' </summary>
    Private Sub ExecuteInternalQueryInNewThread(ByVal MyMdxCommand As String, Optional ByVal MyCheckExceptionsDefined As Boolean = False)
        Try

            ' Clearing comes before the new query starts, so the grid never shows stale rows while
            ' the background query runs.
            GridHelperClass.ClearGrid(GridQueryResults)
            Me.OnPropertyChanged(PropertyEnum.ExceptionColor, Nothing)
            mvarIntenalQueryMeasures = Nothing
            Me.OnPropertyChanged(PropertyEnum.None, Nothing)


            ' The current measures are cloned only when the caller asks for it and the live result
            ' has exceptions defined. Otherwise mvarIntenalQueryMeasures stays Nothing.
            If MyCheckExceptionsDefined = True Then
                If QueryTableResult.IsExceptionDefined = True Then
                    mvarIntenalQueryMeasures = QueryTableResult.QueryMeasures.Clone
                End If
            End If


            mvarIntenalQueryTableResult = New QueryTableResult(mvarCurrentCube, MyMdxCommand, True)
            mvarIntenalQueryTableResult.IsInternalExecution = True
            mvarIntenalQueryTableResult.LastMeasureName = QueryTableResult.LastMeasureName
            mvarIntenalQueryTableResult.TableRowHeaderLength = QueryTableResult.TableRowHeaderLength
            mvarIntenalQueryTableResult.TableColumnHeaderLength = QueryTableResult.TableColumnHeaderLength
            If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then mvarIntenalQueryTableResult.DefaultQueryMeasure = QueryTableResult.DefaultQueryMeasure
            Dim ParseError As VirtualErrorInfoBase


            Dim mvarAdomdConnector As Microsoft.AnalysisServices.AdomdClient.AdomdConnection = Nothing

            ' The previous asynchronous query is disposed before a new one is created for the
            ' current cube, so only one CPAsynQuery is held at a time.
            If CPAsynQuery IsNot Nothing Then
                CPAsynQuery.Dispose()
                CPAsynQuery = New CPAsynQuery(mvarCurrentCube)
            Else
                CPAsynQuery = New CPAsynQuery(mvarCurrentCube)
            End If

            ' The internal result and the query object are linked before execution starts, and the
            ' query is marked as an internal query run on a new thread.
            mvarIntenalQueryTableResult.CPAsynQuery = CPAsynQuery
            CPAsynQuery.MdxCommand = MyMdxCommand
            CPAsynQuery.ExecuteInNewThread = True
            CPAsynQuery.IsInternalQuery = True
            ' Server parameters are passed only when there are some; otherwise the new query keeps
            ' its own default Parameters.
            If ServerParameters.Count > 0 Then CPAsynQuery.Parameters = ServerParameters
            ParseError = Nothing
            ' The connection variable passed here was never assigned and is still Nothing, so
            ' connection handling is left to ExecuteQuery.
            CPAsynQuery.ExecuteQuery(mvarAdomdConnector)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub


End Class
End Namespace
