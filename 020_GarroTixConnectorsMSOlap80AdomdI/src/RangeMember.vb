' Wraps a start and end member on one level as a range member and turns it into MDX text: the
' range itself (start : end), named calculated members that aggregate it, and lists of
' parallel-period and periods-to-date expressions built from the CPParallelPeriods and
' CPPeriodsToDates collections it holds. GetParallelPeriodsMdx can reorder the parallel periods by
' descending Lag. It also records the option of the last period it visits in mvarCPOption. The
' PP...1 members read that option, so their parallel-period part stays empty until
' GetParallelPeriodsMdx has run over aggregate periods. Most name builders escape captions through
' CheckCaption and emit tokens separated by the pipe character. ShortTooltip builds a cached,
' localized description whose language is read by reflection from the main form, and rebuilds it
' when that language changes or ResetToolTip clears it.
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.AnalysisServices
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Globalization
Imports GarroTix.Connectors.MSOlap80.Constants


''' <summary>
''' Overrides the naming, caption, tooltip and expression members of its base class. The
''' localization interface is met through SelectedLanguage and ResetLocalization.
''' </summary>
Public Class RangeMember
    Inherits CPFunctionMember
    Implements ILocalization

    ''' <summary>
    ''' Stores both members as given, without checking them; IsValid is where the range is checked.
    ''' Both collections start empty and both options start as Single, so until periods are added
    ''' the MDX builders fall back to the plain range.
    ''' </summary>
    Public Sub New(ByRef MyStartMember As Member, ByRef MyEndMember As Member)
        Me.mvarStartMember = MyStartMember
        Me.mvarEndMember = MyEndMember
        ' An empty tooltip text means it has not been built yet, so ShortTooltip builds it on its
        ' next read.
        Me.mvarShortTooltip = ""
        Me.mvarLongTooltip = ""
        Me.mvarCPParallelPeriods = New CPParallelPeriods
        Me.mvarCPPeriodsToDates = New CPPeriodsToDates
        ' mvarCPOption is later overwritten by GetParallelPeriodsMdx. mvarDefaultAction only
        ' changes through DefaultAction, and it drives the Aggregate suffix in Caption and the
        ' extra section in the tooltip.
        Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single
        Me.mvarDefaultAction = CPParallelPeriod.CPOption.CPOption_Single
    End Sub
    Private mvarStartMember As Member
    Private mvarEndMember As Member
    Private mvarCPParallelPeriods As CPParallelPeriods
    Private mvarCPPeriodsToDates As CPPeriodsToDates
    Private mvarCPOption As CPParallelPeriod.CPOption
    Private mvarDefaultAction As CPParallelPeriod.CPOption
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True
    Public Property IsIncluded() As Boolean
        Get
            Return Me.mvarIncluded
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIncluded = value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            Return Me.mvarVisible
        End Get
        Set(ByVal value As Boolean)
            Me.mvarVisible = value
        End Set
    End Property

    Public ReadOnly Property DefaultAggregateCaption() As String
        Get
            ' Strips the hierarchy prefix and every closing bracket from the aggregate's unique
            ' name to leave a display caption. Example: with hierarchy [Time].[Calendar] and name
            ' [Time].[Calendar].[PP_Jan_Mar], removing "[Time].[Calendar].[" leaves PP_Jan_Mar],
            ' and removing "]" leaves PP_Jan_Mar. Escaped brackets (]]) inside captions are
            ' removed as well.
            Dim MyResult As String = Me.DefaultAggregateName()
            If MyResult <> "" Then
                MyResult = Replace(MyResult, StartMember.Heirarchy.UniqueName + ".[", "")
                MyResult = Replace(MyResult, "]", "")
            End If
            Return MyResult
        End Get
    End Property
    Public ReadOnly Property DefaultAggregateName() As String
        Get
            Dim MyResult As String
            ' A custom name stored on the parallel-period collection is used only when there is at
            ' least one period and the name is non-empty. Otherwise the generated PP_ name from
            ' PPAggregateName is used.
            If Me.CPParallelPeriods Is Nothing OrElse _
                Me.CPParallelPeriods.Count <= 0 Then
                MyResult = Me.PPAggregateName()
            Else
                If Me.CPParallelPeriods.DefaultAggregateName <> "" Then
                    MyResult = Me.CPParallelPeriods.DefaultAggregateName
                Else
                    MyResult = Me.PPAggregateName()
                End If
            End If
            Return MyResult
        End Get
    End Property
    Public Property DefaultAction() As CPParallelPeriod.CPOption
        Get
            Return Me.mvarDefaultAction
        End Get
        Set(ByVal MyCPOption As CPParallelPeriod.CPOption)
            Me.mvarDefaultAction = MyCPOption
        End Set
    End Property
    ''' <summary>
    ''' Reflects the option of the last parallel period processed by GetParallelPeriodsMdx; nothing
    ''' sets it directly.
    ''' </summary>
    Public ReadOnly Property CPParallelPeriodOption() As CPParallelPeriod.CPOption
        Get
            Return Me.mvarCPOption
        End Get
    End Property
    Public Property CPPeriodsToDates() As CPPeriodsToDates
        Get
            ' Lazily creates an empty collection, so callers of this property never receive
            ' Nothing. The field itself can still be Nothing after the setter is given Nothing,
            ' which is why the MDX builders test the field.
            If Me.mvarCPPeriodsToDates Is Nothing Then
                Me.mvarCPPeriodsToDates = New CPPeriodsToDates
            End If
            Return Me.mvarCPPeriodsToDates
        End Get
        Set(ByVal Value As CPPeriodsToDates)
            Me.mvarCPPeriodsToDates = Value
        End Set
    End Property
    Public Property CPParallelPeriods() As CPParallelPeriods
        Get
            If Me.mvarCPParallelPeriods Is Nothing Then
                Me.mvarCPParallelPeriods = New CPParallelPeriods
            End If
            Return Me.mvarCPParallelPeriods
        End Get
        Set(ByVal Value As CPParallelPeriods)
            Me.mvarCPParallelPeriods = Value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property. With no periods-to-date it returns the bare range (start : end)
    ''' and ignores the flag. Otherwise it joins each period's single MDX with commas and, when the
    ''' flag is set, appends " , ", a line break and the range, e.g. P1,P2 , &lt;CRLF&gt;[Jan] :
    ''' [Mar].
    ''' </summary>
    Default Public ReadOnly Property GetPeriodsToDateMdx(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            Dim MyResult As String = ""
            If Me.mvarCPPeriodsToDates Is Nothing OrElse _
                Me.mvarCPPeriodsToDates.Count <= 0 Then
                Return Me.UniqueName()
            Else
                Dim MyCurrentPeriod As CPPeriodsToDate
                For Each MyCurrentPeriod In Me.mvarCPPeriodsToDates
                    If MyResult <> "" Then MyResult = MyResult + ","
                    MyResult = MyResult + MyCurrentPeriod.GetSingleMDX
                Next
                If MyIncludeMemberMdx Then
                    If MyResult <> "" Then
                        MyResult = MyResult + " , " + vbCrLf
                    End If
                    MyResult = MyResult + Me.mvarStartMember.UniqueName() + " : " + Me.mvarEndMember.UniqueName
                End If

                Return MyResult
            End If
        End Get
    End Property
    ''' <summary>
    ''' Has the same shape as the periods-to-date builder, but works over parallel periods. With
    ''' none it returns the range alone. Otherwise it can first reorder the periods by descending
    ''' Lag (this changes the stored collection) and then joins their single MDX.
    ''' </summary>
    Public ReadOnly Property GetParallelPeriodsMdx(ByVal MyIncludeMemberMdx As Boolean, ByVal MyArrangeParallePeriods As Boolean) As String
        Get
            Dim MyResult As String = ""
            If Me.mvarCPParallelPeriods Is Nothing OrElse _
                Me.mvarCPParallelPeriods.Count <= 0 Then
                Return Me.UniqueName
            Else
                If MyArrangeParallePeriods Then
                    Call Me.ArrangeParallelPeriods()
                End If


                Dim MyCurrentPeriod As CPParallelPeriod

                For Each MyCurrentPeriod In Me.mvarCPParallelPeriods
                    ' Single periods are separated by a plain comma, aggregate ones by a comma and
                    ' a line break. Each pass overwrites mvarCPOption, so after the loop it holds
                    ' the option of the last period in collection order. That option decides
                    ' whether PPAggregateName1, PPWithMemberExpression1 and
                    ' PPWithMemberExpression1Only emit anything. A period whose option matches
                    ' neither case adds nothing.
                    Select Case MyCurrentPeriod.CPParallelPeriodOption
                        Case CPParallelPeriod.CPOption.CPOption_Single
                            If MyResult <> "" Then MyResult = MyResult + ","
                            MyResult = MyResult + MyCurrentPeriod.GetSingleMDX
                            Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single
                        Case CPParallelPeriod.CPOption.CPOption_Aggregate
                            If MyResult <> "" Then MyResult = MyResult + "," + vbCrLf
                            MyResult = MyResult + MyCurrentPeriod.GetSingleMDX
                            Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate

                    End Select
                Next
                If MyIncludeMemberMdx Then
                    If MyResult <> "" Then
                        MyResult = MyResult + " , " + vbCrLf
                    End If
                    MyResult = MyResult + Me.mvarStartMember.UniqueName() + " : " + Me.mvarEndMember.UniqueName
                End If
                Return MyResult
            End If
        End Get
    End Property

    ''' <summary>
    ''' Computes the same Lag-descending order as ArrangeParallelPeriods but returns it instead of
    ''' storing it. With fewer than two periods it returns a new empty collection, not the original.
    ''' It falls back to the original when the rebuilt collection has a different count. Unlike
    ''' ArrangeParallelPeriods it does not copy DefaultAggregateName.
    ''' </summary>
    Private Function SortParallelPeriods() As CPParallelPeriods
        Dim Myi As Integer
        Dim Myb As Integer
        Dim Mytemp As Integer
        Dim MyIntArray() As Integer
        Dim MyCurrentCPParallelPeriod As CPParallelPeriod
        Dim MyResult As New CPParallelPeriods
        If Me.mvarCPParallelPeriods Is Nothing OrElse _
            Me.mvarCPParallelPeriods.Count <= 1 Then
            Return MyResult
        Else
            ' Collects the Lag of every period, then sorts the lags in descending order with an
            ' exchange sort: each position is compared with every later one, and the two swap when
            ' the later one is larger. Example: lags 1, 3, 2 become 3, 2, 1.
            ReDim MyIntArray(0 To Me.mvarCPParallelPeriods.Count - 1)
            For Myi = 0 To Me.mvarCPParallelPeriods.Count - 1
                MyIntArray(Myi) = Me.mvarCPParallelPeriods(Myi).Lag
            Next
            For Myi = MyIntArray.GetLowerBound(0) To (MyIntArray.GetUpperBound(0) - 1)
                For Myb = (Myi + 1) To MyIntArray.GetUpperBound(0)
                    If MyIntArray(Myi) < MyIntArray(Myb) Then
                        Mytemp = MyIntArray(Myi)
                        MyIntArray(Myi) = MyIntArray(Myb)
                        MyIntArray(Myb) = Mytemp
                    End If
                Next
            Next
            MyResult = New CPParallelPeriods
            For Myi = MyIntArray.GetLowerBound(0) To MyIntArray.GetUpperBound(0)
                ' Each sorted lag is passed to GetLevelByDepth to fetch the matching period. A
                ' lookup that returns Nothing is dropped, which is why the counts are compared
                ' afterwards.
                MyCurrentCPParallelPeriod = Me.mvarCPParallelPeriods.GetLevelByDepth(MyIntArray(Myi))
                If Not MyCurrentCPParallelPeriod Is Nothing Then
                    MyResult.Add(MyCurrentCPParallelPeriod)
                End If
            Next

            If (MyResult.Count > 0) AndAlso (MyResult.Count = Me.mvarCPParallelPeriods.Count) Then
                Return MyResult
            Else
                Return Me.mvarCPParallelPeriods
            End If
        End If
    End Function
    ''' <summary>
    ''' Reorders the stored parallel periods in place by descending Lag. A collection that is
    ''' Nothing or holds a single period is left untouched.
    ''' </summary>
    Public Sub ArrangeParallelPeriods()
        Dim Myi As Integer
        Dim Myb As Integer
        Dim Mytemp As Integer
        Dim MyIntArray() As Integer
        Dim MyCurrentCPParallelPeriod As CPParallelPeriod
        Dim MyResult As CPParallelPeriods
        If Me.mvarCPParallelPeriods Is Nothing Then
            Return
        Else
            If (Me.mvarCPParallelPeriods.Count <= 1) Then
                Return
            End If
            ReDim MyIntArray(0 To Me.mvarCPParallelPeriods.Count - 1)
            For Myi = 0 To Me.mvarCPParallelPeriods.Count - 1
                MyIntArray(Myi) = Me.mvarCPParallelPeriods(Myi).Lag
            Next
            For Myi = MyIntArray.GetLowerBound(0) To (MyIntArray.GetUpperBound(0) - 1)
                For Myb = (Myi + 1) To MyIntArray.GetUpperBound(0)
                    If MyIntArray(Myi) < MyIntArray(Myb) Then
                        Mytemp = MyIntArray(Myi)
                        MyIntArray(Myi) = MyIntArray(Myb)
                        MyIntArray(Myb) = Mytemp
                    End If
                Next
            Next
            MyResult = New CPParallelPeriods
            ' The custom aggregate name is held on the collection, so it is copied across;
            ' otherwise DefaultAggregateName would lose it when the collection is replaced.
            MyResult.DefaultAggregateName = Me.mvarCPParallelPeriods.DefaultAggregateName
            For Myi = MyIntArray.GetLowerBound(0) To MyIntArray.GetUpperBound(0)
                MyCurrentCPParallelPeriod = Me.mvarCPParallelPeriods.GetLevelByDepth(MyIntArray(Myi))
                If Not MyCurrentCPParallelPeriod Is Nothing Then
                    MyResult.Add(MyCurrentCPParallelPeriod)
                End If
            Next

            ' The new order is adopted only when every period was found again. If any lag lookup
            ' failed, the old collection and its order are kept.
            If (Not MyResult Is Nothing) AndAlso (MyResult.Count = Me.mvarCPParallelPeriods.Count) Then
                Me.mvarCPParallelPeriods = MyResult
            End If
        End If
    End Sub
    Public ReadOnly Property StartMember() As Member
        Get
            Return Me.mvarStartMember
        End Get
    End Property
    Public ReadOnly Property EndMember() As Member
        Get
            Return Me.mvarEndMember
        End Get
    End Property
    ''' <summary>
    ''' A range is usable only when both members and their levels exist, the two members differ, and
    ''' they share dimension, hierarchy and level unique names. Any exception while reading these
    ''' yields False instead of propagating. WithMemberExpression, PPWithMemberExpression and
    ''' WithMemberExpressionOnly return an empty string when this is False.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Try
                If Me.mvarStartMember Is Nothing Then
                    Return False
                End If
                If Me.mvarEndMember Is Nothing Then
                    Return False
                End If
                If Me.mvarStartMember.Level Is Nothing Then
                    Return False
                End If
                If Me.mvarEndMember.Level Is Nothing Then
                    Return False
                End If
                If Me.mvarStartMember.UniqueName.Equals(Me.mvarEndMember.UniqueName) Then
                    Return False
                End If
                If Me.mvarStartMember.Dimension.UniqueName <> Me.mvarEndMember.Dimension.UniqueName Then
                    Return False
                End If
                If Me.mvarStartMember.Heirarchy.UniqueName <> Me.mvarEndMember.Heirarchy.UniqueName Then
                    Return False
                End If
                If Me.mvarStartMember.Level.UniqueName <> Me.mvarEndMember.Level.UniqueName Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Get
    End Property
    Public Overrides Property UniqueName() As String
        Get
            ' Uses the MDX range syntax start : end. If either member is missing the result is an
            ' empty string, not an error. The name cannot be assigned, because the setter always
            ' throws.
            If Me.mvarStartMember Is Nothing Then Return ""
            If Me.mvarEndMember Is Nothing Then Return ""
            Return Me.mvarStartMember.UniqueName + " : " + Me.mvarEndMember.UniqueName
        End Get
        Set(ByVal Value As String)
            Throw New Exception("Set on CPLevel.UniqueName is not supported.")
        End Set
    End Property
    ''' <summary>
    ''' Escapes closing brackets so a caption can sit inside [ ] in an MDX name. A single ] becomes
    ''' ]], and an existing ]] pair is copied once as ]] rather than doubled again. Examples: A]B
    ''' gives A]]B, A]]B stays A]]B, and the trailing ] in A] gives A]]. If anything throws, such as
    ''' on a Nothing input, the caption is returned unchanged.
    ''' </summary>
    Public Function CheckCaption(ByVal inputCaption As String) As String
        Dim MyResult As String = ""
        Dim i As Integer
        Try
            For i = 0 To inputCaption.Length - 1
                If inputCaption.Chars(i) = "]" AndAlso i < inputCaption.Length - 1 Then
                    If inputCaption.Chars(i + 1) = "]" Then
                        MyResult = MyResult + "]]"
                        ' Skips the second bracket of the pair so it is not escaped a second time.
                        i = i + 1
                    Else
                        MyResult = MyResult + "]]"
                    End If
                ElseIf inputCaption.Chars(i) = "]" AndAlso i = inputCaption.Length - 1 Then
                    MyResult = MyResult + "]]"
                    Return MyResult
                Else
                    MyResult = MyResult + inputCaption.Chars(i)
                End If
            Next
        Catch ex As Exception
            Return inputCaption
        End Try
        Return MyResult
    End Function
    Public Overrides Property Caption() As String
        Get
            Dim MyStartCaption As String, MyEndCaption As String
            Dim MyResult As String = ""
            If Me.mvarStartMember Is Nothing Then Return MyResult
            If Me.mvarEndMember Is Nothing Then Return MyResult

            MyStartCaption = Me.mvarStartMember.MemberCaption()
            MyEndCaption = Me.mvarEndMember.MemberCaption()

            MyStartCaption = CheckCaption(MyStartCaption)
            MyEndCaption = CheckCaption(MyEndCaption)

            MyResult = MyStartCaption + " : " + MyEndCaption


            ' Marks ranges whose default action is Aggregate so the caption shows it, e.g. Jan :
            ' Mar , Aggregate.
            If Me.mvarDefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                MyResult += " , Aggregate"
            End If
            Return MyResult
        End Get
        Set(ByVal Value As String)
            Throw New Exception("Can't set Caption on RangeMember.")
        End Set
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return "RangeMember"
        End Get
    End Property
    Public Overrides ReadOnly Property AssemblyName() As String
        Get
            Return "GarroTix.Connectors.MSOlap80.AdomdInterop.Server"
        End Get
    End Property
    ''' <summary>
    ''' Level, hierarchy, dimension, cube, database, server and client are all read from the start
    ''' member; IsValid requires the end member to match it on level, hierarchy and dimension. These
    ''' getters assume the start member is set and throw if it is Nothing.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            Return Me.mvarStartMember.Level
        End Get
    End Property
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return Me.mvarStartMember.Level.Heirarchy
        End Get
    End Property
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return Me.mvarStartMember.Level.Dimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return Me.mvarStartMember.Level.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return Me.mvarStartMember.Level.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return Me.mvarStartMember.Level.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return Me.mvarStartMember.Level.Client
        End Get
    End Property
    ''' <summary>
    ''' Clearing the cached short text makes ShortTooltip rebuild it on its next read, e.g. after
    ''' the periods or the default action change.
    ''' </summary>
    Public Sub ResetToolTip()
        Me.mvarShortTooltip = ""
    End Sub
    ''' <summary>
    ''' Builds the four tooltip labels (name, dimension, hierarchy, level) and pads each with spaces
    ''' to the length of the longest plus two, so the values after them line up. Example: Name (4
    ''' characters) gets 7 spaces and Dimension (9) gets 2, so both become 11 long. The joined text
    ''' ends with the separator, so Split yields a fifth, empty element; it is padded too but never
    ''' read.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()
        Dim MyStringArray() As String
        Dim MyResult As String
        Dim MyParaString As String
        Dim MyDifference As Integer
        Dim MyLeftString As String
        Dim MyJ As Integer
        Dim MyI As Integer
        Try
            Dim MyText As String
            MyText = My.Resources.CubePlayerLocalization.Z00001_NAME + "||" + _
               My.Resources.CubePlayerLocalization.Z00001_DIMENSION + "||" + _
                My.Resources.CubePlayerLocalization.Z00001_HIERARCHY + "||" + _
                My.Resources.CubePlayerLocalization.Z00001_LEVEL + "||"
            MyResult = ""
            MyStringArray = Split(MyText, "||")
            'prvo trbea naci osnovni
            Dim MyCurrentString As String
            For Each MyCurrentString In MyStringArray
                ' Using >= lets a later label of equal length replace an earlier one. Only the
                ' length is used afterwards, so the choice between them has no effect.
                If MyCurrentString.Length >= MyResult.Length Then
                    MyResult = MyCurrentString
                End If
            Next
            MyDifference = 0
            MyLeftString = ""
            MyParaString = "  "
            For MyI = 0 To MyStringArray.Length - 1
                MyDifference = MyResult.Length - MyStringArray(MyI).Length
                MyParaString = "  "
                For MyJ = 0 To MyDifference - 1
                    MyParaString += " "
                Next
                MyStringArray(MyI) = MyStringArray(MyI) + MyParaString
            Next
        Catch ex As Exception

        End Try
        Return MyStringArray
    End Function
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                ' Reads the current language from the open form named FormMain, through reflection
                ' on its SelectedLanguage property. A change switches the resource culture and
                ' clears the cache. If the form or property is absent, the exception is swallowed
                ' and the last language stays in effect.
                Dim MyForm As Form = Application.OpenForms.Item("FormMain")
                Dim MyMethod As System.Reflection.PropertyInfo
                Dim MyValue As Object
                Dim MyLanguage As LanguageEnum
                MyMethod = MyForm.GetType.GetProperty("SelectedLanguage")
                MyValue = MyMethod.GetValue(MyForm, Nothing)
                MyLanguage = CType(MyValue, LanguageEnum)
                If MyLanguage <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = MyLanguage
                    ' mvarCulture was just updated by the SelectedLanguage setter, so the
                    ' resources follow the new language before the labels are rebuilt.
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                    Me.mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try
            ' Rebuilds only when the cache is empty: on the first read, after a language change,
            ' or after ResetToolTip. Otherwise the earlier text is returned, even if the periods
            ' or the default action have changed since.
            If (Me.mvarShortTooltip = "") Then
                Dim MyResult As String() = Me.ReturnCorrectedToolTipTExt
                If MyResult.Length > 0 Then
                    ' Uses the padded labels so the values align. Indexes 0 to 3 exist because
                    ' Split on the four-label text gives five elements.
                    Me.mvarShortTooltip = Me.mvarShortTooltip + MyResult(0) + ": " + Me.Caption + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + MyResult(1) + ": " + Me.Dimension.Name + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + MyResult(2) + ": " + Me.Heirarchy.Name + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + MyResult(3) + ": " + Me.Level.Name + vbCrLf
                Else
                    Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00001_NAME + ": " + Caption + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00001_DIMENSION + ": " + Me.Dimension.Name + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00001_HIERARCHY + ": " + Me.Heirarchy.Name + vbCrLf
                    Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME + ": " + Me.Level.Name + vbCrLf
                End If
                ' Aggregate ranges get a separator line and a summary of the aggregate expression.
                ' With parallel periods the summary shows their count and PPWithMemberExpression1;
                ' without them it shows the plain WithMemberExpression. Either expression is cut
                ' to its first 300 characters plus ... when it is longer.
                If Me.DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                    Me.mvarShortTooltip += vbCrLf
                    Me.mvarShortTooltip += "-----------------------------------------------"
                    Me.mvarShortTooltip += vbCrLf
                    If Me.CPParallelPeriods.Count > 0 Then
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_TYPE + " : " + My.Resources.CubePlayerLocalization.Z00005_AGGREGATE + vbCrLf
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_PARALLEL_PERIODS + " : " + Me.CPParallelPeriods.Count.ToString + vbCrLf
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_EXPRESSION + " : " + vbCrLf
                        If Me.PPWithMemberExpression1.Length > 300 Then
                            Me.mvarShortTooltip = Me.mvarShortTooltip + Me.PPWithMemberExpression1.Substring(0, System.Math.Min(300, Me.PPWithMemberExpression1.Length)) + "..."
                        Else
                            Me.mvarShortTooltip += Me.PPWithMemberExpression1
                        End If
                        ' The whole tooltip text built so far goes through OptimizeMdxCommand, not
                        ' only the expression.
                        Me.mvarShortTooltip = CommonRoutines.OptimizeMdxCommand(Me.mvarShortTooltip)

                    Else
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_TYPE + " : " + My.Resources.CubePlayerLocalization.Z00005_AGGREGATE + vbCrLf
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_EXPRESSION + " : " + vbCrLf
                        If Me.WithMemberExpression.Length > 300 Then
                            Me.mvarShortTooltip = Me.mvarShortTooltip + Me.WithMemberExpression.Substring(0, System.Math.Min(300, Me.WithMemberExpression.Length)) + "..."
                        Else
                            Me.mvarShortTooltip += Me.WithMemberExpression
                        End If
                        Me.mvarShortTooltip = CommonRoutines.OptimizeMdxCommand(Me.mvarShortTooltip)
                    End If
                Else
                    ' Non-aggregate ranges only mention how many parallel periods are attached,
                    ' and add nothing when there are none.
                    If Me.CPParallelPeriods.Count > 0 Then
                        Me.mvarShortTooltip = Me.mvarShortTooltip + My.Resources.CubePlayerLocalization.Z00005_PARALLEL_PERIODS + " : " + Me.CPParallelPeriods.Count.ToString
                    End If
                End If
                ' Trim drops the trailing line break left by the last label line when nothing
                ' follows it.
                Me.mvarShortTooltip = Me.mvarShortTooltip.Trim
            End If
            'Gets a very short description of the Object
            Return Me.mvarShortTooltip
        End Get
    End Property
    ''' <summary>
    ''' Joins the two members' IDs with the same separator as UniqueName. Unlike UniqueName, it has
    ''' no Nothing guard.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectID() As String
        Get
            Return Me.mvarStartMember.ObjectID + " : " + Me.mvarEndMember.ObjectID

        End Get
    End Property
    ''' <summary>
    ''' Lists the names of the per-period calculated members declared by PPWithMemberExpression1;
    ''' these exist only when mvarCPOption is Aggregate. Unnamed periods get generated names
    ''' numbered down from the period count: with three periods over Jan to Mar they read
    ''' Hier.[PP_3_Jan_Mar], Hier.[PP_2_Jan_Mar], Hier.[PP_1_Jan_Mar]. When the flag is set, the
    ''' default aggregate name is appended last.
    ''' </summary>
    Public ReadOnly Property PPAggregateName1(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            'Prvi dio je samo za parallel alggregate. 
            Dim MyResult As String = ""
            Dim Myi As Integer = 1
            If Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                Myi = Me.mvarCPParallelPeriods.Count
                Dim MyCurrentPeriod As CPParallelPeriod
                For Each MyCurrentPeriod In Me.mvarCPParallelPeriods
                    If MyResult <> "" Then MyResult = MyResult + "," + vbCrLf
                    MyResult += Me.StartMember.Heirarchy.UniqueName
                    MyResult += "."
                    MyResult += "["
                    If MyCurrentPeriod.Name <> "" Then
                        MyResult += MyCurrentPeriod.Name
                    Else
                        MyResult += "PP_"
                        MyResult += Myi.ToString + "_"
                        MyResult += CheckCaption(Me.mvarStartMember.MemberCaption) + "_" + CheckCaption(Me.mvarEndMember.MemberCaption())
                    End If
                    MyResult += "]"

                    Myi -= 1
                Next
            End If
            If MyIncludeMemberMdx Then
                If MyResult <> "" Then
                    MyResult = MyResult + " , " + vbCrLf
                End If
                MyResult = MyResult + Me.DefaultAggregateName()
            End If
            Return MyResult

        End Get
    End Property
    ''' <summary>
    ''' Emits one calculated member per parallel period as tokens MEMBER name AS ' AGGREGATE ( {
    ''' period } ) ', using the same names and numbering as PPAggregateName1. The two match only if
    ''' the collection is not reordered between the calls. When any were written, a final member
    ''' under DefaultAggregateName aggregates the plain range. With no aggregate periods the result
    ''' is empty.
    ''' </summary>
    Public ReadOnly Property PPWithMemberExpression1() As String
        Get
            Dim MyResult As String = ""
            Dim Myi As Integer = 1
            If Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                Myi = Me.mvarCPParallelPeriods.Count
                Dim MyCurrentPeriod As CPParallelPeriod
                For Each MyCurrentPeriod In Me.mvarCPParallelPeriods
                    MyResult += "MEMBER|"
                    MyResult += Me.StartMember.Heirarchy.UniqueName
                    MyResult += "."
                    MyResult += "["
                    If MyCurrentPeriod.Name <> "" Then
                        MyResult += MyCurrentPeriod.Name
                    Else
                        MyResult += "PP_"
                        MyResult += Myi.ToString + "_"
                        MyResult += CheckCaption(Me.mvarStartMember.MemberCaption) + "_" + CheckCaption(Me.mvarEndMember.MemberCaption())
                    End If
                    MyResult += "]|"
                    MyResult += "AS|"
                    MyResult += "'|"
                    MyResult += "AGGREGATE|"
                    MyResult += "(|"
                    MyResult += "{|"
                    MyResult += MyCurrentPeriod.GetSingleMDX() + "|"
                    MyResult += "}|"
                    MyResult += ")|"
                    MyResult += "'|"
                    Myi -= 1
                Next
            End If
            If MyResult <> "" Then
                MyResult += "MEMBER|"
                MyResult += Me.DefaultAggregateName + "|"
                MyResult += "AS|"
                MyResult += "'|"
                MyResult += "AGGREGATE|"
                MyResult += "(|"
                MyResult += "{" + Me.UniqueName + "}|"
                MyResult += ")|"
                MyResult += "'|"
            End If
            Return MyResult
        End Get
    End Property
    ''' <summary>
    ''' Generated name for the parallel-period aggregate: the hierarchy unique name plus
    ''' [PP_start_end] with escaped captions, e.g. [Time].[Calendar].[PP_Jan_Mar]. It is empty if
    ''' either member is missing.
    ''' </summary>
    Public ReadOnly Property PPAggregateName() As String
        Get
            If (Me.mvarStartMember Is Nothing) Then Return ""
            If (Me.mvarEndMember Is Nothing) Then Return ""
            Return Me.StartMember.Heirarchy.UniqueName + ".[PP_" + _
                CheckCaption(Me.mvarStartMember.MemberCaption) + "_" + CheckCaption(Me.mvarEndMember.MemberCaption) + "]"

        End Get
    End Property
    ''' <summary>
    ''' Declares the PPAggregateName member as the aggregate of all parallel periods plus the range
    ''' itself. Reading it calls GetParallelPeriodsMdx with arranging on, so it reorders the stored
    ''' periods and updates mvarCPOption as side effects.
    ''' </summary>
    Public ReadOnly Property PPWithMemberExpression() As String
        Get
            Dim MyResult As String = String.Empty

            If Me.IsValid = False Then Return MyResult

            MyResult += "MEMBER|"
            MyResult += Me.PPAggregateName + "|"
            MyResult += "AS|"
            MyResult += "'|"
            MyResult += "AGGREGATE|"
            MyResult += "(|"
            MyResult += "{" + Me.GetParallelPeriodsMdx(True, True) + "}|"

            MyResult += ")|"
            MyResult += "'|"
            Return MyResult
        End Get
    End Property

    ''' <summary>
    ''' Bracketed name without the PP_ prefix, e.g. [Jan_Mar]. AggregateUniqueName adds the
    ''' hierarchy in front and the token separator | at the end.
    ''' </summary>
    Public ReadOnly Property AggregateName() As String
        Get
            If Me.mvarStartMember Is Nothing Then Return ""
            If Me.mvarEndMember Is Nothing Then Return ""
            Return "[" + CheckCaption(Me.mvarStartMember.MemberCaption) + "_" + CheckCaption(Me.mvarEndMember.MemberCaption) + "]"
        End Get
    End Property
    Public ReadOnly Property AggregateUniqueName() As String
        Get
            If Me.mvarStartMember Is Nothing Then Return ""
            If Me.mvarEndMember Is Nothing Then Return ""
            Return Me.StartMember.Heirarchy.UniqueName + "." + Me.AggregateName + "|"
        End Get
    End Property
    ''' <summary>
    ''' Declares a calculated member named by the hierarchy and AggregateName that aggregates the
    ''' range, e.g. tokens for MEMBER [Time].[Calendar].[Jan_Mar] AS ' AGGREGATE ( { [Jan] : [Mar] }
    ''' ) '. Unlike in PPWithMemberExpression, the braces here are separate tokens.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String
        Get
            Dim MyResult As String = String.Empty

            If Me.IsValid = False Then Return MyResult

            MyResult += "MEMBER|"
            MyResult += Me.StartMember.Heirarchy.UniqueName + "." + Me.AggregateName + "|"
            MyResult += "AS|"
            MyResult += "'|"
            MyResult += "AGGREGATE|"
            MyResult += "(|"
            MyResult += "{|" + Me.UniqueName + "|}|"
            MyResult += ")|"
            MyResult += "'|"
            Return MyResult
        End Get
    End Property
    ''' <summary>
    ''' Builds a braced set of every period's single MDX followed by the range, with tokens
    ''' separated by |, e.g. {|P1|,|P2|,|[Jan] : [Mar]|}|. It is empty unless mvarCPOption is
    ''' Aggregate and at least one period exists, so it never returns the range alone.
    ''' </summary>
    Public ReadOnly Property PPWithMemberExpression1Only() As String
        Get
            Dim MyResult As String = ""
            If Me.mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                Dim MyCurrentPeriod As CPParallelPeriod
                For Each MyCurrentPeriod In Me.mvarCPParallelPeriods
                    If MyResult <> "" Then MyResult = MyResult + ",|"
                    MyResult = MyResult + MyCurrentPeriod.GetSingleMDX + "|"
                Next
            End If
            If MyResult <> "" Then
                MyResult = MyResult + ",|"
                MyResult = MyResult + Me.UniqueName + "|"
            End If
            If MyResult <> "" Then
                MyResult = "{|" + MyResult + "}|"
            End If
            Return MyResult
        End Get
    End Property
    ''' <summary>
    ''' Returns only the range as a braced token set, e.g. {|[Jan] : [Mar]|}|, or an empty string
    ''' when IsValid is False.
    ''' </summary>
    Public ReadOnly Property WithMemberExpressionOnly() As String
        Get
            Dim MyResult As String = ""
            If Me.IsValid = False Then Return MyResult

            MyResult = MyResult + "{|" + Me.UniqueName + "|}|"

            Return MyResult
        End Get
    End Property
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub
    ''' <summary>
    ''' Starts as English with no culture; the first change of language creates the culture.
    ''' ShortTooltip compares against this value to detect a switch.
    ''' </summary>
    Private mvarSelectedLanguage As Constants.LanguageEnum = LanguageEnum.English
    Private mvarCulture As CultureInfo
    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return Me.mvarSelectedLanguage
        End Get
        Set(ByVal value As Constants.LanguageEnum)
            ' Does nothing when the language is unchanged, so setting English first leaves
            ' mvarCulture Nothing. Otherwise each listed language maps to its specific culture,
            ' and English maps to the invariant culture that CreateSpecificCulture returns for an
            ' empty name. A language outside these cases keeps the previous culture.
            If Me.mvarSelectedLanguage <> value Then
                Me.mvarSelectedLanguage = value
                If Me.mvarCulture Is Nothing Then
                    Me.mvarCulture = CultureInfo.CurrentCulture
                    Me.mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Constants.LanguageEnum.English
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case Constants.LanguageEnum.Croatian
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.French
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.German
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case Constants.LanguageEnum.Spanish
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If

        End Set
    End Property

End Class
