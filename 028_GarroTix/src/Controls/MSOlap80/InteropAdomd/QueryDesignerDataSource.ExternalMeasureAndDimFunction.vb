' Turns menu commands into new items for the query designer: calculated measures for the list view
' and inner functions for a dimension hierarchy, plus checks for tuple members. A measure arrives
' as one delimited string of tagged segments; it is parsed into a Measure, turned into a tuple
' clone when a tuple expression is present, and added to the list. A dimension function is built
' by a FormOlapInnerFunctionSelector that is preset from the command, driven through its OK
' handler in code, and then closed. Both paths raise PropertyChanged only after an item has
' actually been added. The designer clipboard ListView is created lazily so callers never get
' Nothing from it.
Imports System.Timers
Imports System.Windows
Imports System.Boolean
Imports System.EventArgs
Imports System.Math
Imports System.Object
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.XmlRepository
Imports GarroTix.Common.XmlRepository.ScriptCalcs
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solution
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd.DimensionSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.ControlBase
Imports GarroTix.MiniGraph
Imports GarroTix.WinForms
Imports GarroTix.Orion.Core
Imports GarroTix.Controls.MSOlap80.MDXEditor
Imports GarroTix.Controls.MSOlap80.EditorControlBase
Imports GarroTix.Controls.MSOlap80.CubesPlayerResizeBar
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.AdomdConstants
Imports GarroTix.WinForms.DockingManager
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Strings

Imports GarroTix.Languages

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView
#Region "Members"

#End Region '#Region "Members"
#Region "Variables"

#End Region '#Region "Variables"

#Region "Using"

#Region "Variables"

#Region "OK"

#Region "Private"

#End Region

#End Region '#Region "OK"

#End Region '#Region "Variables"

#Region "Private"

    ''' <summary>
    ''' Says whether an inner function name belongs to the group that returns True here. The name
    ''' may be the English keyword or its localized resource text.
    ''' </summary>
    Private Function FunctionNameCheckTuple(ByVal MyFunction As String) As Boolean
        ' An empty name matches no function, so it counts as not tuple-capable.
        If MyFunction = "" Then
            Return False
        Else
            ' Both sides are upper-cased, so the match ignores case. For example, "nonempty" and
            ' "NONEMPTY" both reach the NonEmpty branch and return True.
            Select Case MyFunction.ToUpper
                ' Each Case accepts the fixed English name or the localized caption from
                ' CubePlayerLocalization. Either spelling typed or shown in the UI therefore
                ' selects the same branch.
                Case "TopCount".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT.ToUpper
                    Return False
                Case "TopPercent".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT.ToUpper
                    Return False
                Case "TopSum".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM.ToUpper
                    Return False
                Case "BottomCount".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT.ToUpper
                    Return False
                Case "BottomPercent".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT.ToUpper
                    Return False
                Case "BottomSum".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM.ToUpper
                    Return False
                Case "Head".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD.ToUpper
                    Return False
                Case "Tail".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL.ToUpper
                    Return False
                Case "Order".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER.ToUpper
                    Return False
                Case "Filter".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER.ToUpper
                    Return False
                Case "Hierarchize".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize.ToUpper
                    Return False
                Case "OrderByABC".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC.ToUpper
                    Return False
                Case "Remove".ToUpper,
                     My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE.ToUpper
                    Return False
                ' From here the True group is NonEmpty, VisualTotals, ParallelPeriods and the
                ' drill down and drill up commands. Isolate, further down, stays False, like the
                ' ranking, ordering and filtering functions above.
                Case "NonEmpty".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0025_NONEMPTY.ToUpper
                    Return True
                Case "VisualTotals".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS.ToUpper
                    Return True
                Case "ParallelPeriods".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS.ToUpper
                    Return True
                Case "DDLevel".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL.ToUpper
                    Return True
                Case "DDMember".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER.ToUpper
                    Return True
                Case "DDSet".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET.ToUpper
                    Return True
                Case "Isolate".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0032_ISOLATE.ToUpper
                    Return False
                Case "DUMember".ToUpper,
                    My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER.ToUpper
                    Return True
                Case "DUSet".ToUpper,
                     My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET.ToUpper
                    Return True
                ' Any unknown name is treated like the False group.
                Case Else
                    Return False
            End Select
        End If
    End Function

    ''' <summary>
    ''' Scans a list view for the first item whose Tag is a CPMember in the Tuple option and returns
    ''' True as soon as it finds one. An empty list, or one with no such member, returns False.
    ''' </summary>
    Public Function DoWeHaveTuples(ByVal LV As ListView,
                                   ByVal ShowMessage As Boolean,
                                   Optional ByVal MessageNumber As Integer = 0) As Boolean
        ' Items whose Tag is not a CPMember are skipped, so other item kinds never count as
        ' tuples.
        For Each MyListViewItem As ListViewItem In LV.Items
            If TypeOf CType(MyListViewItem, ListViewItem).Tag Is CPMember Then
                With CType(CType(MyListViewItem, ListViewItem).Tag, CPMember)
                    If .CPMemberOption = CPMember.CPOption.Tuple Then
                        If ShowMessage = True Then
                            ' MessageNumber 0 shows a warning that lists Contribution, Generate,
                            ' NonEmpty and VisualTotals.
                            If MessageNumber = 0 Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS & "." & vbCrLf &
                                                vbCrLf &
                                                My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS_1 & ":" & vbCrLf &
                                                vbCrLf &
                                                "          " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION & vbCrLf &
                                                "          " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE & vbCrLf &
                                                "          " & My.Resources.CubePlayerLocalization.Z0025_NONEMPTY & vbCrLf &
                                                "          " & My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS & vbCrLf &
                                                vbCrLf &
                                                My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS_2,
                                                "CubePlayer",
                                                MessageBoxButtons.OK,
                                                MessageBoxIcon.Exclamation
                                                )
                            Else
                                ' MessageNumber 1 also lists drill down level and parallel
                                ' periods. Any other number shows no message, but the method still
                                ' returns True.
                                If MessageNumber = 1 Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS & "." & vbCrLf &
                                                    vbCrLf &
                                                    My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS_1 & ":" & vbCrLf &
                                                    vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION & vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE & vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0025_NONEMPTY & vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL & vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS & vbCrLf &
                                                    "          " & My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS & vbCrLf &
                                                    vbCrLf &
                                                    My.Resources.CubePlayerLocalization.Z0044_TUPLES_ON_AXIS_2,
                                                    "CubePlayer",
                                                    MessageBoxButtons.OK,
                                                    MessageBoxIcon.Exclamation
                                                    )
                                End If
                            End If
                        End If
                        ' Returns inside the loop, so at most one message box appears no matter
                        ' how many tuple members the list holds.
                        Return True
                    End If
                End With
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a calculated measure from MyMembersAsString and appends it to this list view with its
    ''' Measure as the item Tag. Most parameters are used only when the call is passed on to
    ''' OnMenuExternal_CreateMathMeasure2.
    ''' </summary>
    Public Sub OnMenuExternal_CreateMeasureExternal(ByVal MySender As Object,
                                                    ByVal MyEvents As EventArgs,
                                                    ByVal MyCommand As String,
                                                    ByVal MyHierarchy As Heirarchy,
                                                    ByVal MyLevel As Level,
                                                    ByVal MyDDLevel As Level,
                                                    ByVal MyMembersAsString As String,
                                                    ByVal MyMember As Object,
                                                    ByVal MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member,
                                                    Optional ByVal FunctionType As String = "",
                                                    Optional ByVal Measure1 As Object = Nothing,
                                                    Optional ByVal Measure2 As Object = Nothing
                                                    )
        ' A call without a sender is ignored, and nothing is created.
        If MySender Is Nothing Then Exit Sub

        ' FunctionType 200 through 212 inclusive goes to OnMenuExternal_CreateMathMeasure2, and
        ' this method adds nothing itself. CInt runs before the Try below, so a non-empty
        ' FunctionType must be a numeric string here.
        If FunctionType <> "" AndAlso CInt(FunctionType) >= 200 AndAlso CInt(FunctionType) <= 212 Then
            OnMenuExternal_CreateMathMeasure2(Me,
                                              Nothing,
                                              MyCommand,
                                              MyHierarchy,
                                              MyLevel,
                                              MyDDLevel,
                                              MyMembersAsString,
                                              MyMember,
                                              MyMemberA,
                                              FunctionType,
                                              Measure1,
                                              Measure2
                                              )
            Exit Sub
        End If

        ' Each segment starts with a four-character tag such as "UN€:" that names the property it
        ' carries.
        Dim MembersString() As String = Split(MyMembersAsString, "|<||>|")

        ' Every failure inside this block is swallowed. A fault before AddListItem leaves the list
        ' and its listeners untouched.
        Try
            Dim P1 As String

            Dim MyMeasure As Measure
            Dim MyCPMeasureGroup As CPMeasureGroup
            Dim MyMeasureGroupLevel As Level
            Dim MyMeasureGroupHeirarchy As Heirarchy

            ' The measure group level depends on measuresHUn. "[Measures]" in any letter case uses
            ' the built-in MeasuresLevel; any other value is read as a hierarchy unique name, and
            ' that hierarchy's first level is used.
            If measuresHUn.ToUpper <> "[MEASURES]" Then
                MyMeasureGroupHeirarchy = Cube.GetHeirarchyFromString(measuresHUn)
                MyMeasureGroupLevel = MyMeasureGroupHeirarchy.Levels(0)
            Else
                MyMeasureGroupLevel = Cube.GetLevelFromString("[Measures].[MeasuresLevel]")
            End If

            ' The group is created with MeasureGroupNotSet, and the measure uses the NamePlusMDX
            ' scope.
            MyCPMeasureGroup = New CPMeasureGroup(MyMeasureGroupLevel, MeasureGroupEnum.MeasureGroupNotSet)

            MyMeasure = New Measure(MyCPMeasureGroup, MeasureScopeEnum.NamePlusMDX)

            ' Segments may come in any order. If the same tag appears twice, the later segment
            ' wins, and segments with an unknown tag are ignored.
            For Each MyString In MembersString
                If MyString <> "" Then
                    ' Substring(4, Length - 4) removes the tag. For example,
                    ' "UN€:[Measures].[Margin]" sets UniqueName to "[Measures].[Margin]".
                    If MyString.StartsWith("UN€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        MyMeasure.UniqueName = MyString
                        Continue For
                    End If
                    If MyString.StartsWith("FO€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        MyMeasure.FormatString = MyString
                        Continue For
                    End If
                    If MyString.StartsWith("SO€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        ' An empty solve order segment, "SO€:", becomes "0", so SolveOrder is
                        ' never set to an empty string.
                        If MyString = "" Then MyString = "0"
                        MyMeasure.SolveOrder = MyString
                        Continue For
                    End If
                    ' A WI€ segment is stripped and then discarded; it does not change the
                    ' measure.
                    If MyString.StartsWith("WI€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        Continue For
                    End If
                    If MyString.StartsWith("NW€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        MyMeasure.MemberExpression = MyString
                        Continue For
                    End If
                    ' The caption is stored twice, as Caption and as MemberCaption.
                    If MyString.StartsWith("CA€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        MyMeasure.Caption = MyString
                        MyMeasure.MemberCaption = MyString
                        Continue For
                    End If
                    ' A blank WA€ segment is skipped. A non-blank one stores the tuple expression
                    ' and marks the measure as a tuple, which picks the clone path below.
                    If MyString.StartsWith("WA€:") Then
                        MyString = MyString.Substring(4, MyString.Length - 4)
                        If MyString.Trim = "" Then
                            Continue For
                        End If
                        MyMeasure.TupleWithMemberExpressionMDX = MyString
                        MyMeasure.IsItTuple = True
                        Continue For
                    End If
                End If
            Next

            ' Name follows Caption. With no CA€ segment, Name takes whatever Caption held before
            ' parsing.
            MyMeasure.Name = MyMeasure.Caption

            If MyMeasure.MeasureScope = MeasureScopeEnum.NamePlusMDX Then
                P1 = MyMeasure.WithMemberExpression
            End If

            Dim MyResultMeasure As Measure
            MyResultMeasure = Nothing

            ' Tuple measures are cloned with their caption, solve order and format. The clone then
            ' gets tuple strings joined with the "|||||" and "|||" separators.
            If MyMeasure.IsItTuple Then

                Dim MyBaseMeasureTuple As Measure
                MyBaseMeasureTuple = MyMeasure

                Dim CaptionNew As String
                Dim SolveOrderNew As Integer
                Dim FormatStringNew As String

                CaptionNew = ""
                SolveOrderNew = 0
                FormatStringNew = ""

                Dim IsItTuple As Boolean

                IsItTuple = False

                IsItTuple = True

                CaptionNew = MyMeasure.Name
                ' If reading SolveOrder throws, the clone is made with solve order 0 and the
                ' measure is still added.
                Try
                    SolveOrderNew = MyMeasure.SolveOrder
                Catch ex As Exception
                End Try

                FormatStringNew = MyMeasure.FormatString

                ' MyBaseMeasureTuple is the same object as MyMeasure, so the clone takes the
                ' values parsed from the segments.
                MyResultMeasure = MyBaseMeasureTuple.Clone(MyBaseMeasureTuple, CaptionNew, SolveOrderNew, FormatStringNew)
                ' For a UniqueName of "[Measures].[Margin]", TupleMDX becomes
                ' "[Measures].[Margin]|||||".
                MyResultMeasure.TupleMDX = MyBaseMeasureTuple.UniqueName & "|||||"
                ' Both sides of the separator read the hierarchy of the same measure object.
                MyResultMeasure.TupleHierarchies = MyBaseMeasureTuple.Heirarchy.UniqueName & "|||||" & MyMeasure.Heirarchy.UniqueName
                MyResultMeasure.TupleWithMemberExpressionMDX = MyBaseMeasureTuple.WithMemberExpression & "|||"
            Else
                MyResultMeasure = MyMeasure
            End If

            ' Every measure created here is flagged with IsSimpleCalculation "YES" before it is
            ' added.
            If (MyResultMeasure IsNot Nothing) Then
                MyResultMeasure.IsSimpleCalculation = "YES"
                Dim MyResultMeasureListViewItem As ListViewItem
                ' The Tag is set again explicitly. Listeners are told about the change only after
                ' the item is in the list and the control has been refreshed.
                MyResultMeasureListViewItem = AddListItem(MyResultMeasure.Caption, MyResultMeasure, 31)
                MyResultMeasureListViewItem.Tag = MyResultMeasure
                Me.ListViewControl.Refresh()
                RaiseEvent PropertyChanged(Me, 0, Nothing)
                ListViewSelectItem()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds an inner function for the hierarchy named by MyHierarchy and adds it to that
    ''' hierarchy's entry in CPHeirarchies. This happens only if the selector form produced a
    ''' function.
    ''' </summary>
    Public Sub OnMenuExternal_CreateDimFunction(ByVal MySender As Object,
                                                ByVal MyEvents As EventArgs,
                                                ByVal MyCommand As String,
                                                ByVal MyHierarchy As Heirarchy,
                                                ByVal MyLevel As Level,
                                                ByVal MyDDLevel As Level,
                                                ByVal MyMembersAsString As String,
                                                ByVal MyMember As Object,
                                                ByVal MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member,
                                                Optional ByVal FunctionType As String = ""
                                                )
        If MySender Is Nothing Then Exit Sub

        Dim MyFunction As CPInnerFunction = Nothing

        Dim MyHeirarchyIndex As Integer = 0
        Dim IsItExtendedDefinition As Boolean = False

        Dim MyCPHeirarchy As New CPHeirarchy(MyHierarchy)

        ' A "€€" marker in the command is removed before the command is used. Its presence
        ' switches the selector to extended definition mode.
        If MyCommand.Contains("€€") Then
            MyCommand = Replace(MyCommand, "€€", "")
            IsItExtendedDefinition = True
        End If

        ' Finds the hierarchy by unique name, ignoring case. With no match, or with an empty list,
        ' the index stays 0, which is the first entry.
        If CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0 Then
            For I = 0 To CPHeirarchies.Count - 1
                If CPHeirarchies.Item(I).UniqueName.ToUpper = MyCPHeirarchy.UniqueName.ToUpper Then
                    MyHeirarchyIndex = I
                    Exit For
                End If
            Next
        End If

        ' Runs before DesignerClipboard is handed to the selector's constructor below.
        OnMenuCheckClipboard_External(Me, Nothing)

        ' An empty command defaults to "TopCount", both here and in the name box set below.
        Dim MyFunctionSelector As New FormOlapInnerFunctionSelector(mvarQueryDesigner.Cube, IIf(String.IsNullOrEmpty(MyCommand), "TopCount", MyCommand), "", MyCPHeirarchy.Heirarchy.UniqueName, Nothing, False, False, False, DesignerClipboard)

        MyFunctionSelector.ImageList16 = ImageList16
        MyFunctionSelector.ImageList16Olap = ImageList16Olap
        MyFunctionSelector.SetButtonIcons()

        MyFunctionSelector.txtName.Text = IIf(String.IsNullOrEmpty(MyCommand), "TopCount", MyCommand)

        If IsItExtendedDefinition Then MyFunctionSelector.IsItExtendedDefinition = True

        ' DDLevel always gets the level. The condition below adds member data for the member and
        ' set commands, and for DDLevel only when FunctionType is "10" or "10H".
        If MyCommand = "DDLevel" Then
            MyFunctionSelector.FunctionDDLevel = MyLevel
        End If

        ' The full delimited members string always goes to FunctionMoreThenOneMemberString.
        ' FunctionMembersString gets one unique name when a member object is supplied.
        If (MyCommand = "DDMember" Or MyCommand = "DDSet" Or MyCommand = "DUMember" Or MyCommand = "DUSet" Or MyCommand = "Remove" Or MyCommand = "Isolate") Or (MyCommand = "DDLevel" AndAlso FunctionType = "10") Or (MyCommand = "DDLevel" AndAlso FunctionType = "10H") Then
            MyFunctionSelector.FunctionDDLevel = MyLevel
            MyFunctionSelector.FunctionMoreThenOneMemberString = MyMembersAsString
            ' The member is chosen in this order: MyMember, then MyMemberA, then the raw string.
            ' If MyMember is not a QueryTableParserMember, the cast fails silently and
            ' FunctionMembersString is left unset.
            If Not MyMember Is Nothing Then
                Try
                    MyFunctionSelector.FunctionMembersString = CType(MyMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName
                Catch ex As Exception
                End Try
            ElseIf Not MyMemberA Is Nothing Then
                MyFunctionSelector.FunctionMembersString = MyMemberA.UniqueName
            Else
                MyFunctionSelector.FunctionMembersString = MyMembersAsString
            End If
        End If

        ' Hierarchize overrides whatever FunctionType the caller passed.
        If MyCommand = "Hierarchize" Then
            MyFunctionSelector.FunctionType = "Hierarchize"
        Else
            MyFunctionSelector.FunctionType = FunctionType
        End If

        ' The OK handler is invoked directly rather than through a button click, so the function
        ' is built from the values preset above.
        MyFunctionSelector.OnButtonOkClick_External(Me, Nothing)

        MyFunction = MyFunctionSelector.CPInnerFunction

        ' The selector is closed and disposed right after its result is read. The CPInnerFunction
        ' reference is taken first.
        MyFunctionSelector.Close()
        MyFunctionSelector.Dispose()
        MyFunctionSelector = Nothing

        ' No function means no change and no PropertyChanged event.
        If MyFunction Is Nothing Then Exit Sub

        ' The function goes to the hierarchy found by the search above, or to index 0 if the
        ' search found no match.
        CPHeirarchies(MyHeirarchyIndex).CPInnerFunctions.Add(MyFunction, True)

        RaiseEvent PropertyChanged(Me, 0, Nothing)
    End Sub

#End Region '#Region "Private"

    ''' <summary>
    ''' The shared ListView that serves as the designer clipboard.
    ''' </summary>
    Property DesignerClipboard() As ListView
        '************************************************************
        '* Procedure: DesignerClipboard Property (Get)
        '* Purpose:   Retrieve a reference to the designer clipboard
        '************************************************************
        Get
            ' The getter creates an empty ListView on first use, so it never returns Nothing.
            If mvarDesignerAxisListViewCollection Is Nothing _
               Then mvarDesignerAxisListViewCollection = New ListView
            Return mvarDesignerAxisListViewCollection
        End Get
        '***********************************************************
        '* Procedure: DesignerClipboard Property (Set)
        '* Purpose:   Set the designer clipboard based on a
        '*            passed reference
        '***********************************************************
        Set(ByVal Value As ListView)
            ' The value passed in is stored as given. Assigning Nothing makes the next get create
            ' a fresh, empty ListView.
            If mvarDesignerAxisListViewCollection Is Nothing _
               Then mvarDesignerAxisListViewCollection = New ListView
            mvarDesignerAxisListViewCollection = Value
        End Set
    End Property

#End Region 'Using

End Class

End Namespace
