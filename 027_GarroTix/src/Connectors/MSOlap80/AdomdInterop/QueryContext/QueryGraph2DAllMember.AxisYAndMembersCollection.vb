' Configures the chart's Y axes, and keeps a keyed collection of graph members. Each axis setup
' method picks lower and upper bounds from the class's stored minimum and maximum fields, turns
' off automatic maximum, and applies a number format through SetAxisFormats before styling ticks
' and the scroll bar. SetAxisYForGraph and SetAxisYForGraph_ColumnAsOnePoint are the entry points,
' and they hand off to the Pareto or waterfall variants before touching any axis.
' QueryGraph2DAllMembers stores QueryGraph2DAllMember items in list order, finds them by
' GraphUniqueName, and holds the query result objects it was built with.
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports System.ComponentModel
Imports GarroTix.CP3.Expressions
Imports GarroTix.ErrorInfo
Imports GarroTix.AdomdConstants
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports System.Drawing
Imports GarroTix.Common
Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

        ''' <summary>
        ''' Sets up two value axes side by side: AxisY on the East side uses the general minimum and
        ''' maximum with Measure1Format, and AxisY2 on the West side uses the Series1 minimum and
        ''' maximum with Measure2Format.
        ''' </summary>
        Private Sub SetAxisYForGraph_MeasureAsLabel()
            ' Fixed at False, so both axes here always take the unstacked branches and the stacked
            ' minimum and maximum fields are never read.
            Dim UseStackedMinMax As Boolean = False
            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.East
                .OnTop = False
                ' A negative minimum also moves the origin down to that minimum and turns off
                ' automatic origin. For example, mvarMinY = -20 gives Origin -20, while 35 keeps
                ' Origin at 0.
                If mvarMinY < 0 Then
                    .Min = mvarMinY
                    .AutoOrigin = False
                    .Origin = mvarMinY
                Else
                    .Min = 0
                End If
                If UseStackedMinMax Then
                    .Max = mvarStackedMaxY
                Else
                    .Max = mvarMaxY
                End If
                ' Min is assigned again here after the branch above. With UseStackedMinMax False,
                ' the final Min is always mvarMinY, so a positive minimum such as 35 stays 35
                ' instead of the 0 set above.
                If UseStackedMinMax Then
                    .Min = mvarStackedMinY
                Else
                    .Min = mvarMinY
                End If

                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY, Me.Measure1Format)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
                .ScrollBar.Alignment = StringAlignment.Center
                .ScrollBar.Appearance = ScrollBarAppearanceEnum.ThreeDotted
                .ScrollBar.Buttons = (AxisScrollBarButtonFlags.ScrollLeft Or AxisScrollBarButtonFlags.ScrollRight)
                ' Copies the bounds after Min and Max are final. Moving these lines above the Min
                ' and Max assignments would give the hidden scroll bar a stale range.
                .ScrollBar.Max = .Max
                .ScrollBar.Min = .Min
                .ScrollBar.Scale = 1
                .ScrollBar.Size = 10
                .ScrollBar.Step = 0.1
                .ScrollBar.Value = 0
                .ScrollBar.Visible = False
            End With

            ' Uses the same steps as AxisY, but the bounds come from the Series1 fields, so the
            ' two axes can show different ranges.
            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.West
                .OnTop = False
                If mvarMinY_Series1 < 0 Then
                    .Min = mvarMinY_Series1
                    .AutoOrigin = False
                    .Origin = mvarMinY_Series1
                Else
                    .Min = 0
                End If
                If UseStackedMinMax Then
                    .Max = mvarStackedMaxY_Series1
                Else
                    .Max = mvarMaxY_Series1
                End If
                If UseStackedMinMax Then
                    .Min = mvarStackedMinY_Series1
                Else
                    .Min = mvarMinY_Series1
                End If

                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2, Me.Measure2Format)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
            End With
        End Sub

        ''' <summary>
        ''' Dispatches Pareto charts to their own setup. Otherwise it configures AxisY from the
        ''' stacked or unstacked range, then applies an optional fixed start value.
        ''' </summary>
        Friend Sub SetAxisYForGraph()
            If Me.IsPareto Then
                Me.SetAxisYForGraph_Pareto()
                Return
            End If

            ' If ShowStacked differs from the first chart group's Stacked flag, ShowStacked
            ' replaces it. So the flag always ends up equal to ShowStacked, even when the chart
            ' group has not been switched yet.
            Dim UseStackedMinMax As Boolean = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked
            If Me.mvarIQueryGraph2DStyle.ShowStacked <> Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked Then
                UseStackedMinMax = Me.mvarIQueryGraph2DStyle.ShowStacked
            End If

            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.West
                .OnTop = False
                If mvarMinY < 0 Then
                    .Min = mvarMinY
                    .AutoOrigin = False
                    .Origin = mvarMinY
                Else
                    .Min = 0
                End If
                If UseStackedMinMax Then
                    .Max = mvarStackedMaxY
                Else
                    .Max = mvarMaxY
                End If
                ' This second Min assignment overrides the 0 chosen above whenever the chosen
                ' minimum is positive. It picks the stacked or unstacked minimum to match the
                ' range used for Max.
                If UseStackedMinMax Then
                    .Min = mvarStackedMinY
                Else
                    .Min = mvarMinY
                End If

                ' A user-supplied Y_Start takes priority over every computed minimum. It is
                ' applied last so nothing above can overwrite it.
                If Me.DoWeHave_Y_Start Then
                    .Min = Me.Y_Start
                End If

                ' Formatting is applied after the range is settled, using whichever measure format
                ' MeasureFormatToUse selects.
                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY, Me.MeasureFormatToUse)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
                .ScrollBar.Alignment = StringAlignment.Center
                .ScrollBar.Appearance = ScrollBarAppearanceEnum.ThreeDotted
                .ScrollBar.Buttons = (AxisScrollBarButtonFlags.ScrollLeft Or AxisScrollBarButtonFlags.ScrollRight)
                .ScrollBar.Max = .Max
                .ScrollBar.Min = .Min
                .ScrollBar.Scale = 1
                .ScrollBar.Size = 10
                .ScrollBar.Step = 0.1
                .ScrollBar.Value = 0
                .ScrollBar.Visible = False
            End With
        End Sub

        ''' <summary>
        ''' Builds a format string that shortens large values with a K or M suffix and shows no
        ''' decimals. Usa is always True, so the branch depends only on Max, and Min is not read.
        ''' </summary>
        Private Function ShortFormatNoZeros( _
                ByVal Max As Double, _
                ByVal Min As Double _
                ) As String
            Dim Result As String = ""
            Dim Usa As Boolean = True
            ' Read as a .NET custom numeric format, each comma just before the implied decimal
            ' point divides by 1000. With Max = 250000, "#,#0, K" renders 125000 as "125 K".
            If Usa = True AndAlso 0 < Max AndAlso Max < 1000 Then
                ' 120
                ' numeric add: ,
                Result = "#,#0"
            ElseIf Usa = True AndAlso 1000 <= Max AndAlso Max < 1000000 Then
                ' 100K
                ' numeric add: ,0,
                ' summary: #,#0,
                Result = "#,#0, K"
            ElseIf Usa = True AndAlso 1000000 <= Max Then
                ' 100M
                ' numeric add: ,0,,
                ' summary: #,#0,,
                Result = "#,#0,, M"
            Else
                ' Reached when Max is zero or negative, and also when it is NaN, because every
                ' comparison above is then False.
                Result = "n"
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Works like ShortFormatNoZeros but keeps two decimals. For example, Max = 5000000 selects
        ''' "#,#0,,.00 M", which renders 2500000 as "2.50 M".
        ''' </summary>
        Private Function ShortFormat( _
                ByVal Max As Double, _
                ByVal Min As Double _
                ) As String
            Dim Result As String = ""
            Dim Usa As Boolean = True
            If Usa = True AndAlso 0 < Max AndAlso Max < 1000 Then
                ' 120.00
                ' numeric add: .00
                Result = "#,#0.00"
            ElseIf Usa = True AndAlso 1000 <= Max AndAlso Max < 1000000 Then
                ' 100.00K
                ' numeric add: ,.00
                ' summary: #,#0,.00
                Result = "#,#0,.00 K"
            ElseIf Usa = True AndAlso 1000000 <= Max Then
                ' 100.00M
                ' numeric add: ,.00
                ' summary: #,#0,,.00
                Result = "#,#0,,.00 M"
            Else
                ' "n" is the standard numeric format, with culture-specific group separators and
                ' decimals.
                Result = "n"
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Waterfall charts are sent to their own two-axis setup. Other single-point column charts
        ''' get only AxisY, bounded by the unstacked minimum and maximum.
        ''' </summary>
        Friend Sub SetAxisYForGraph_ColumnAsOnePoint()
            If Me.IsWatterFalls Then
                Me.SetAxisYForGraph_WatterFalls()
                Return
            End If

            ' Both branches below assign the same fields, so the stacked flag has no effect on the
            ' resulting range.
            Dim UseStackedMinMax As Boolean = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked

            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.West
                .OnTop = False
                ' Unlike the other setups, a negative minimum here turns off automatic origin
                ' without moving Origin, so Origin stays at 0.
                If mvarMinY < 0 Then
                    .Min = mvarMinY
                    .AutoOrigin = False
                Else
                    .Min = 0
                End If
                If UseStackedMinMax Then
                    .Max = mvarMaxY
                Else
                    .Max = mvarMaxY
                End If
                If UseStackedMinMax Then
                    .Min = mvarMinY
                Else
                    .Min = mvarMinY
                End If

                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY, Me.MeasureFormatToUse)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
                .ScrollBar.Alignment = StringAlignment.Center
                .ScrollBar.Appearance = ScrollBarAppearanceEnum.ThreeDotted
                .ScrollBar.Buttons = (AxisScrollBarButtonFlags.ScrollLeft Or AxisScrollBarButtonFlags.ScrollRight)
                .ScrollBar.Max = .Max
                .ScrollBar.Min = .Min
                .ScrollBar.Scale = 1
                .ScrollBar.Size = 10
                .ScrollBar.Step = 0.1
                .ScrollBar.Value = 0
                .ScrollBar.Visible = False
            End With
        End Sub

        ''' <summary>
        ''' Configures AxisY from the unstacked range and then makes AxisY2 a copy of it, so both
        ''' axes show one identical scale.
        ''' </summary>
        Private Sub SetAxisYForGraph_WatterFalls()
            Dim UseStackedMinMax As Boolean = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked

            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.West
                .OnTop = False
                ' With mvarMinY = -50, Origin becomes -50 and Min ends at -50. With mvarMinY = 10,
                ' the Min of 0 set here is then replaced by 10 below.
                If mvarMinY < 0 Then
                    .Min = mvarMinY
                    .AutoOrigin = False
                    .Origin = mvarMinY
                Else
                    .Min = 0
                End If
                If UseStackedMinMax Then
                    .Max = mvarMaxY
                Else
                    .Max = mvarMaxY
                End If
                If UseStackedMinMax Then
                    .Min = mvarMinY
                Else
                    .Min = mvarMinY
                End If

                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY, Me.MeasureFormatToUse)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
                .ScrollBar.Alignment = StringAlignment.Center
                .ScrollBar.Appearance = ScrollBarAppearanceEnum.ThreeDotted
                .ScrollBar.Buttons = (AxisScrollBarButtonFlags.ScrollLeft Or AxisScrollBarButtonFlags.ScrollRight)
                .ScrollBar.Max = .Max
                .ScrollBar.Min = .Min
                .ScrollBar.Scale = 1
                .ScrollBar.Size = 10
                .ScrollBar.Step = 0.1
                .ScrollBar.Value = 0
                .ScrollBar.Visible = False
            End With

            ' Must run after the AxisY block, because it reads AxisY's final origin, gridlines,
            ' bounds and tick units. Every automatic setting is turned off so AxisY2 cannot
            ' rescale on its own.
            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = False
                .Origin = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Origin
                .AutoMajor = False
                .GridMajor = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor
                .AutoMinor = False
                .GridMinor = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor
                .AutoMin = False
                .Min = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                .AutoMax = False
                .Max = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max
                ' Both axes are placed on the West side.
                .Compass = CompassEnum.West
                .OnTop = False
                .UnitMajor = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMajor
                .UnitMinor = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMinor

                Me.SetAxisFormats(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2, Me.MeasureFormatToUse)

                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
            End With
        End Sub

        ''' <summary>
        ''' Lazily creates an empty collection, so the getter never returns Nothing.
        ''' </summary>
        Public Property Groups() As GarroTix.Strings.CPStrings
            Get
                If mvarGroups Is Nothing Then
                    mvarGroups = New CPStrings()
                End If

                Return mvarGroups
            End Get
            Set(ByVal Value As GarroTix.Strings.CPStrings)
                If mvarGroups Is Nothing Then
                    mvarGroups = New CPStrings()
                End If

                ' The previous collection is emptied before the field is replaced. Any other
                ' holder of that old instance sees it cleared, and assigning Nothing leaves the
                ' field empty until the next get creates a new collection.
                mvarGroups.Clear()
                mvarGroups = Value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same lazy-create, clear and replace pattern as Groups.
        ''' </summary>
        Public Property GroupSetters() As GroupSetters
            Get
                If mvarGroupSetters Is Nothing Then
                    mvarGroupSetters = New GroupSetters()
                End If

                Return mvarGroupSetters
            End Get
            Set(ByVal Value As GroupSetters)
                If mvarGroupSetters Is Nothing Then
                    mvarGroupSetters = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GroupSetters
                End If

                mvarGroupSetters.Clear()
                mvarGroupSetters = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Ordered collection of QueryGraph2DAllMember items, looked up by position or by
    ''' GraphUniqueName. It keeps references to the query results it was built from.
    ''' </summary>
    Public Class QueryGraph2DAllMembers
        Inherits BaseCollectionObject

        ''' <summary>
        ''' Only one constructor fills each field. The unused result fields stay Nothing, so callers
        ''' must check for Nothing depending on how the collection was built.
        ''' </summary>
        Private mvarQueryResult As QueryResult
        Private mvarQueryTableResult As QueryTableResult
        Private mvarQueryStaticResult As QueryStaticResult

        Public Sub New( _
            ByRef MyQueryResult As QueryResult, _
            ByRef MyQueryTableResult As QueryTableResult _
            )
            Me.mvarQueryResult = MyQueryResult
            Me.mvarQueryTableResult = MyQueryTableResult
        End Sub

        ''' <summary>
        ''' Static-result constructor: QueryResult and QueryTResult stay Nothing.
        ''' </summary>
        Public Sub New( _
            ByRef MyQueryStaticResult As QueryStaticResult _
            )
            Me.mvarQueryResult = Nothing
            Me.mvarQueryStaticResult = MyQueryStaticResult
        End Sub

        Public Overrides ReadOnly Property ModuleName() As String
            Get
                ' Uses the runtime type, so a derived collection reports its own full name.
                Return Me.GetType().FullName
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
            Get
                Return ObjectTypeEnum.BaseCollection
            End Get
        End Property

        Default Public ReadOnly Property Item( _
                    ByVal MyIndex As Integer _
                    ) As QueryGraph2DAllMember
            Get
                ' The cast assumes every stored item is a QueryGraph2DAllMember, which Add and
                ' Insert ensure through their parameter types.
                Return CType(Me.List(MyIndex), QueryGraph2DAllMember)
            End Get
        End Property

        Default Public ReadOnly Property Item( _
                    ByVal MyItemName As String _
                    ) As QueryGraph2DAllMember
            Get
                ' Linear scan that returns the first item whose GraphUniqueName matches, or
                ' Nothing when none does.
                For Each MyOrdenation As QueryGraph2DAllMember In MyBase.List

                    If MyOrdenation.GraphUniqueName = MyItemName Then
                        Return MyOrdenation
                    End If
                Next

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the index of the item. With MyCheck True, a name already present is not inserted
        ''' again, and the existing item's index is returned. With MyCheck False, duplicates are
        ''' appended.
        ''' </summary>
        Public Function Add( _
               ByVal MyCategory As QueryGraph2DAllMember, _
               Optional ByVal MyCheck As Boolean = True _
               ) As Integer
            If MyCheck = True Then
                If Me.CheckingExistingItem(MyCategory.GraphUniqueName) <> True Then
                    ' Inserting at Count appends, so the new item's index is Count - 1 after the
                    ' insert. For example, with 3 items the new one lands at index 3.
                    Me.Insert(MyBase.List.Count, MyCategory)
                    Return MyBase.List.Count - 1
                Else
                    ' This looks up the member already stored under that name and returns its index.
                    Return Me.IndexOf(Me.Item(MyCategory.GraphUniqueName))
                End If
            Else
                Me.Insert(MyBase.List.Count, MyCategory)
                Return MyBase.List.Count - 1
            End If
        End Function

        Public ReadOnly Property QueryResult() As QueryResult
            Get
                Return mvarQueryResult
            End Get
        End Property

        Public ReadOnly Property QueryTResult() As QueryTableResult
            Get
                Return mvarQueryTableResult
            End Get
        End Property

        Public ReadOnly Property QuerySResult() As QueryStaticResult
            Get
                Return mvarQueryStaticResult
            End Get
        End Property

        ''' <summary>
        ''' Places the item at MyIndex and shifts later items up by one. Add uses this to append.
        ''' </summary>
        Public Sub Insert( _
            ByVal MyIndex As Integer, _
            ByVal MyCategory As QueryGraph2DAllMember _
            )
            MyBase.List.Insert(MyIndex, MyCategory)
        End Sub

        Public Sub Remove(ByVal MyCategory As QueryGraph2DAllMember)
            MyBase.List.Remove(MyCategory)
        End Sub

        Public Function Contains(ByVal MyCategory As QueryGraph2DAllMember) As Boolean
            Return MyBase.List.Contains(MyCategory)
        End Function


        ''' <summary>
        ''' Reports whether any item's GraphUniqueName equals Key. Add relies on it to skip
        ''' duplicates.
        ''' </summary>
        Public Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim i As Integer
            Dim cnt As Integer
            Dim MyorderSet As QueryGraph2DAllMember

            ' An empty collection returns False without looping.
            If Me.Count <= 0 Then
                Return False
            End If

            cnt = Me.Count - 1
            For i = 0 To cnt
                MyorderSet = Me.Item(i)
                ' String.Equals compares ordinally and case-sensitively, so names that differ only
                ' in case count as different keys.
                If MyorderSet.GraphUniqueName.Equals(Key) = True Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class
End Namespace
