' Describes one graph of a 2D chart, either for a single measure or for all measures, and prepares
' the chart from that description. It holds the graph's labels, legend, numeric data and a large
' set of display options. Callers set the style, the Grid and the container
' (QueryGraphSviMemberiKojeImam). They fill the data through PrepareDataArray or UpdateDataArray
' and call a PrepareGraphLabels overload once per cell; each call appends one data label and one
' legend label. InitialiseChart2d then takes the colour schema from the container's result, runs
' one of three chart-building pipelines and applies reference lines and the scroll bar. The
' private read-only properties at the end read settings from the container's QueryTResult first,
' then its QuerySResult, and fall back when neither is present.
Imports C1.Win.C1Chart.Data
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.CommonDefinitions.ErrorInfo


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject
        'holds info about graph for All clause
        'vaznost:
        'mora biti objekt koji ima sva polja koja ima i obicni graf i jos posebna koja su vezna samo za ALL
        'tako da ni na koji nacin ne menja ponasanje ja navedenu grafa a da ve\u361Ba one relative koje se 
        'proizileze iz ALL

        ' vazno mora imati iste property-eve kao i Graph chart, jer inace ne mogu uzimati vrijednosti s Member U Member objekta

        ' izbacio Region vec postoji u base clasi  
        ' OstaliMjeriIgrafova su jedina polja koje imaju specificnost u odnosu na osnovni QueryGraphObject
        ' type: all ili member u tom smislu ko sadrzi podatke od jednog mjerila ili pak od svih
        ' ovdje mogu crtati jedno ili svakog mjerilo posebnim grafom - samo da nemam vi\u353Be gridova (onaj s formulama i sl.)

        Private mvarGraphUniqueName As String
        ''' <summary>
        ''' Set once in the constructor from GetMeasureCaption applied to the unique name. It has no
        ''' setter, so GraphName always reflects the constructor argument.
        ''' </summary>
        Private mvarGraphName As String
        ''' <summary>
        ''' Holds Nothing until PrepareDataArray builds a 1-based Double matrix or UpdateDataArray
        ''' stores a caller's array in its place.
        ''' </summary>
        Private mvarData As Array
        ''' <summary>
        ''' Both label collections are created in the constructor and are never replaced, so they
        ''' are never Nothing. Each successful PrepareGraphLabels call adds one entry to each
        ''' collection, which keeps data labels and legend entries at matching positions.
        ''' </summary>
        Private mvarDataLabelCollection As GraphLabels
        Private mvarDataLegendCollection As GraphLabels
        Private mvarIQueryGraph2DStyle As IQueryGraph2DStyle
        ''' <summary>
        ''' Counters that InitialiseChart2d resets to zero before any style check, so a
        ''' re-initialisation starts from an empty chart count.
        ''' </summary>
        Private mvarDataSeries As Integer
        Private mvarDataPoints As Integer
        ''' <summary>
        ''' Value-range fields with no setters, so only code inside this class can change them. MinY
        ''' is set to 0 explicitly in the constructor; the others start at the Double default of 0.
        ''' </summary>
        Private mvarMinX As Double
        Private mvarMinY As Double
        Private mvarMaxX As Double
        Private mvarMaxY As Double
        Private mvarMinX_Series1 As Double
        Private mvarMinY_Series1 As Double
        Private mvarMaxX_Series1 As Double
        Private mvarMaxY_Series1 As Double
        ''' <summary>
        ''' Range of stacked totals; the maximum is exposed read-only through StackedMaxY, next to
        ''' the unstacked MaxY.
        ''' </summary>
        Private mvarStackedMaxY As Double
        Private mvarStackedMinY As Double
        Private mvarStackedMaxY_Series1 As Double
        Private mvarStackedMinY_Series1 As Double
        ''' <summary>
        ''' Stays Nothing until Grid is assigned. InitialiseChart2d passes it to whichever
        ''' data-filling step it chooses, so Grid must be set before initialisation.
        ''' </summary>
        Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
        Private mvarGroups As GarroTix.Strings.CPStrings
        Private mvarGroupSetters As GroupSetters

        ''' <summary>
        ''' Only the unique name is required. Label collections are created here, while the style is
        ''' left Nothing and must be assigned before InitialiseChart2d can do any chart work.
        ''' </summary>
        Sub New(ByVal MyUniqueName As String)
            MyBase.New()
            mvarIQueryGraph2DStyle = Nothing
            mvarGraphUniqueName = MyUniqueName
            mvarGraphName = GetMeasureCaption(MyUniqueName)
            mvarDataLabelCollection = New GraphLabels
            mvarDataLegendCollection = New GraphLabels
            mvarMinY = 0
            ' Both flags are cleared explicitly here, although a new Boolean field would already
            ' be False.
            mvarIsAllMeasure = False
            mvarCheckAllName = False
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Backed by mvarMeasureAsLabel, which is declared further down; field order inside a class
        ''' does not matter in Visual Basic.
        ''' </summary>
        Public Property IsMeasureAsLabel() As Boolean
            Get
                IsMeasureAsLabel = mvarMeasureAsLabel
            End Get
            Set(ByVal value As Boolean)
                mvarMeasureAsLabel = value
            End Set
        End Property

        Private mvarIsItScatter As Boolean = False
        Public Property IsItScatter() As Boolean
            Get
                IsItScatter = mvarIsItScatter
            End Get
            Set(ByVal value As Boolean)
                mvarIsItScatter = value
            End Set
        End Property

        ''' <summary>
        ''' Container shared with the other graphs. InitialiseChart2d reads its result objects for
        ''' the colour schema, and Y_Start, DoWeHave_Y_Start, DoWeHaveMeasureAsLabelFormat and
        ''' MeasureAsLabelFormat read their settings through it.
        ''' </summary>
        Private mvarQueryGraphSviMemberiKojeImam As QueryGraph2DAllMembers = Nothing
        Public Property QueryGraphSviMemberiKojeImam() As QueryGraph2DAllMembers
            Get
                QueryGraphSviMemberiKojeImam = mvarQueryGraphSviMemberiKojeImam
            End Get
            Set(ByVal value As QueryGraph2DAllMembers)
                mvarQueryGraphSviMemberiKojeImam = value
            End Set
        End Property

        ''' <summary>
        ''' Together with IsWatterFalls, this selects the column-as-one-point pipeline in
        ''' InitialiseChart2d, but only when IsPairMeasure is False.
        ''' </summary>
        Private mvarIfStacked As Boolean = False
        Public Property IfStacked() As Boolean
            Get
                IfStacked = mvarIfStacked
            End Get
            Set(ByVal value As Boolean)
                mvarIfStacked = value
            End Set
        End Property


        Private mvarAddPeriods As Boolean = False
        Public Property AddPeriods() As Boolean
            Get
                AddPeriods = mvarAddPeriods
            End Get
            Set(ByVal value As Boolean)
                mvarAddPeriods = value
            End Set
        End Property
        ''' <summary>
        ''' Both measure indices default to 0 and are stored as given, with no range check.
        ''' </summary>
        Private mvarMeasure1index As Integer = 0
        Public Property Measure1index() As Integer
            Get
                Measure1index = mvarMeasure1index
            End Get
            Set(ByVal value As Integer)
                mvarMeasure1index = value
            End Set
        End Property
        Private mvarMeasure2index As Integer = 0
        Public Property Measure2index() As Integer
            Get
                Measure2index = mvarMeasure2index
            End Get
            Set(ByVal value As Integer)
                mvarMeasure2index = value
            End Set
        End Property

        Private QMeasure1Format As String = ""
        Public Property Measure1Format() As String
            Get
                Measure1Format = QMeasure1Format
            End Get
            Set(ByVal value As String)
                QMeasure1Format = value
            End Set
        End Property

        Private QMeasure2Format As String = ""
        Public Property Measure2Format() As String
            Get
                Measure2Format = QMeasure2Format
            End Get
            Set(ByVal value As String)
                QMeasure2Format = value
            End Set
        End Property

        ''' <summary>
        ''' Unique names default to an empty string rather than Nothing, so callers can compare them
        ''' without a null check.
        ''' </summary>
        Private QMeasure1UN As String = ""
        Public Property Measure1UniqueName() As String
            Get
                Measure1UniqueName = QMeasure1UN
            End Get
            Set(ByVal value As String)
                QMeasure1UN = value
            End Set
        End Property

        Private QMeasure2UN As String = ""
        Public Property Measure2UniqueName() As String
            Get
                Measure2UniqueName = QMeasure2UN
            End Get
            Set(ByVal value As String)
                QMeasure2UN = value
            End Set
        End Property

        Private mvarDoWeHaveMax As Boolean = False
        Public Property DoWeHaveMax() As Boolean
            Get
                DoWeHaveMax = mvarDoWeHaveMax
            End Get
            Set(ByVal value As Boolean)
                mvarDoWeHaveMax = value
            End Set
        End Property

        Private mvarDoWeHaveAverage As Boolean = False
        Public Property DoWeHaveAverage() As Boolean
            Get
                DoWeHaveAverage = mvarDoWeHaveAverage
            End Get
            Set(ByVal value As Boolean)
                mvarDoWeHaveAverage = value
            End Set
        End Property

        Private mvarDoWeHaveMin As Boolean = False
        Public Property DoWeHaveMin() As Boolean
            Get
                DoWeHaveMin = mvarDoWeHaveMin
            End Get
            Set(ByVal value As Boolean)
                mvarDoWeHaveMin = value
            End Set
        End Property

        Private mvarForecastType As String = ""
        Public Property ForecastType() As String
            Get
                ForecastType = mvarForecastType
            End Get
            Set(ByVal value As String)
                ' A Nothing value is stored as an empty string, so the getter never returns
                ' Nothing.
                If value Is Nothing Then
                    mvarForecastType = ""
                Else
                    mvarForecastType = value
                End If
            End Set
        End Property

        Private mvarForecastPeriod As Integer = 0
        Public Property ForecastPeriod() As Integer
            Get
                ForecastPeriod = mvarForecastPeriod
            End Get
            Set(ByVal value As Integer)
                mvarForecastPeriod = value
            End Set
        End Property

        Private mvarDoWeHaveTrends As Boolean = False
        Public Property DoWeHaveTrends() As Boolean
            Get
                DoWeHaveTrends = mvarDoWeHaveTrends
            End Get
            Set(ByVal value As Boolean)
                mvarDoWeHaveTrends = value
            End Set
        End Property

        ''' <summary>
        ''' Fixed tag from ObjectTypeEnum that identifies instances of this class through the
        ''' BaseObject contract.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
            Get
                Return ObjectTypeEnum.QueryGraph2DAllMember
            End Get
        End Property

        Public Overrides ReadOnly Property ModuleName() As String
            Get
                ' Uses the runtime type, so a derived class would report its own name here rather
                ' than "QueryGraph2DAllMember".
                Return Me.GetType().Name
            End Get
        End Property

        Private mvarCheckAllName As Boolean
        Public Property CheckAllName() As Boolean
            Get
                CheckAllName = mvarCheckAllName
            End Get
            Set(ByVal value As Boolean)
                mvarCheckAllName = value
            End Set
        End Property

        Private mvarIsAllMeasure As Boolean
        Public Property IsAllMeasure() As Boolean
            Get
                IsAllMeasure = mvarIsAllMeasure
            End Get
            Set(ByVal value As Boolean)
                mvarIsAllMeasure = value
            End Set
        End Property

        ''' <summary>
        ''' Checked first in InitialiseChart2d, so it overrides IfStacked and IsWatterFalls when
        ''' more than one is set.
        ''' </summary>
        Private mvarIsPairMeasure As Boolean
        Public Property IsPairMeasure() As Boolean
            Get
                IsPairMeasure = mvarIsPairMeasure
            End Get
            Set(ByVal value As Boolean)
                mvarIsPairMeasure = value
            End Set
        End Property

        Private mvarIsPareto As Boolean = False
        Public Property IsPareto() As Boolean
            Get
                IsPareto = mvarIsPareto
            End Get
            Set(ByVal Value As Boolean)
                mvarIsPareto = Value
            End Set
        End Property

        ''' <summary>
        ''' Treated like IfStacked when InitialiseChart2d picks the chart-building pipeline.
        ''' </summary>
        Private mvarIsWatterFalls As Boolean = False
        Public Property IsWatterFalls() As Boolean
            Get
                IsWatterFalls = mvarIsWatterFalls
            End Get
            Set(ByVal Value As Boolean)
                mvarIsWatterFalls = Value
            End Set
        End Property


        ''' <summary>
        ''' The thickness value defaults to 2 and is stored next to its own flag, which defaults to
        ''' False; setting one does not change the other.
        ''' </summary>
        Private bdoWeHaveLineThickness As Boolean = False
        Private dLineThickness As Integer = 2
        Public Property doWeHaveLineThickness() As Boolean
            Get
                doWeHaveLineThickness = bdoWeHaveLineThickness
            End Get
            Set(ByVal value As Boolean)
                bdoWeHaveLineThickness = value
            End Set
        End Property
        Public Property LineThickness() As Integer
            Get
                Return dLineThickness
            End Get
            Set(ByVal value As Integer)
                dLineThickness = value
            End Set
        End Property

        ''' <summary>
        ''' The point size defaults to 5 and, like line thickness, is paired with an independent
        ''' flag that defaults to False.
        ''' </summary>
        Private bdoWeHavePointSize As Boolean = False
        Private dPointSize As Integer = 5
        Public Property doWeHavePointSize() As Boolean
            Get
                doWeHavePointSize = bdoWeHavePointSize
            End Get
            Set(ByVal value As Boolean)
                bdoWeHavePointSize = value
            End Set
        End Property
        Public Property PointSize() As Integer
            Get
                Return dPointSize
            End Get
            Set(ByVal value As Integer)
                dPointSize = value
            End Set
        End Property

        ' referentne linije
        Private bReferentnaLinija_Low As Boolean
        ''' <summary>
        ''' If any of the three reference-line flags is True, InitialiseChart2d calls
        ''' SetReferenceLine. There are four threshold values below (low, mid-low, mid-high, high)
        ''' for these three flags.
        ''' </summary>
        Private bReferentnaLinija_Mid As Boolean
        Private bReferentnaLinija_High As Boolean
        ''' <summary>
        ''' The label angle defaults to 0 and is stored independently of its flag, which defaults to
        ''' False.
        ''' </summary>
        Private bdoWeHaveLabelsAngle As Boolean = False
        Private dLabels_angle As Integer
        Private dReferentnaLinijaVrijednost_Low As Double
        Private dReferentnaLinijaVrijednost_Mid_Low As Double
        Private dReferentnaLinijaVrijednost_Mid_High As Double
        Private dReferentnaLinijaVrijednost_High As Double
        Public Property doWeHaveLabelsAngle() As Boolean
            Get
                doWeHaveLabelsAngle = bdoWeHaveLabelsAngle
            End Get
            Set(ByVal value As Boolean)
                bdoWeHaveLabelsAngle = value
            End Set
        End Property
        Public Property Labels_angle() As Integer
            Get
                Return dLabels_angle
            End Get
            Set(ByVal value As Integer)
                dLabels_angle = value
            End Set
        End Property
        Public Property IsReferentnaLinija_Low() As Boolean
            Get
                Return bReferentnaLinija_Low
            End Get
            Set(ByVal value As Boolean)
                bReferentnaLinija_Low = value
            End Set
        End Property
        Public Property IsReferentnaLinija_Mid() As Boolean
            Get
                Return bReferentnaLinija_Mid
            End Get
            Set(ByVal value As Boolean)
                bReferentnaLinija_Mid = value
            End Set
        End Property
        Public Property IsReferentnaLinija_High() As Boolean
            Get
                Return bReferentnaLinija_High
            End Get
            Set(ByVal value As Boolean)
                bReferentnaLinija_High = value
            End Set
        End Property
        Public Property ReferentnaLinijaVrijednost_Low() As Double
            Get
                Return dReferentnaLinijaVrijednost_Low
            End Get
            Set(ByVal value As Double)
                dReferentnaLinijaVrijednost_Low = value
            End Set
        End Property
        Public Property ReferentnaLinijaVrijednost_Mid_Low() As Double
            Get
                Return dReferentnaLinijaVrijednost_Mid_Low
            End Get
            Set(ByVal value As Double)
                dReferentnaLinijaVrijednost_Mid_Low = value
            End Set
        End Property
        Public Property ReferentnaLinijaVrijednost_Mid_High() As Double
            Get
                Return dReferentnaLinijaVrijednost_Mid_High
            End Get
            Set(ByVal value As Double)
                dReferentnaLinijaVrijednost_Mid_High = value
            End Set
        End Property
        Public Property ReferentnaLinijaVrijednost_High() As Double
            Get
                Return dReferentnaLinijaVrijednost_High
            End Get
            Set(ByVal value As Double)
                dReferentnaLinijaVrijednost_High = value
            End Set
        End Property


        Private mvarMeasurePairSeparatePoints As Boolean = False
        Public Property MeasurePairSeparatePoints() As Boolean
            Get
                MeasurePairSeparatePoints = mvarMeasurePairSeparatePoints
            End Get
            Set(ByVal value As Boolean)
                mvarMeasurePairSeparatePoints = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for IsMeasureAsLabel, which is declared near the top of the class.
        ''' </summary>
        Private mvarMeasureAsLabel As Boolean = False
        Private mvarIsStDev As Boolean = False
        Public Property IsStDev() As Boolean
            Get
                IsStDev = mvarIsStDev
            End Get
            Set(ByVal value As Boolean)
                mvarIsStDev = value
            End Set
        End Property

        Private mvarPairMeasureNames As String = ""
        Public Property PairMeasureNames() As String
            Get
                PairMeasureNames = mvarPairMeasureNames
            End Get
            Set(ByVal value As String)
                mvarPairMeasureNames = value
            End Set
        End Property

        Private mvarQueryMeasuresInMDX As QueryMeasures = Nothing
        Public Property QueryMeasuresInMDX() As QueryMeasures
            Get
                QueryMeasuresInMDX = mvarQueryMeasuresInMDX
            End Get
            Set(ByVal value As QueryMeasures)
                mvarQueryMeasuresInMDX = value
            End Set
        End Property

        ''' <summary>
        ''' Both formats start as the .NET custom numeric pattern "#0.00", which gives at least one
        ''' integer digit and two decimals; for example, 3.14159 becomes "3.14" and 0.5 becomes
        ''' "0.50".
        ''' </summary>
        Private mvarMeasureFormatToUse As String = "#0.00"
        Private mvarMeasureFormat As String = "#0.00"

        Public Property MeasureFormat() As String
            Get
                MeasureFormat = mvarMeasureFormat
            End Get
            Set(ByVal value As String)
                mvarMeasureFormat = value
            End Set
        End Property

        Public Property MeasureFormatToUse() As String
            Get
                MeasureFormatToUse = mvarMeasureFormatToUse
            End Get
            Set(ByVal value As String)
                mvarMeasureFormatToUse = value
            End Set
        End Property

        Public ReadOnly Property GraphUniqueName() As String
            Get
                GraphUniqueName = mvarGraphUniqueName
            End Get
        End Property

        Public ReadOnly Property GraphName() As String
            Get
                GraphName = mvarGraphName
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored array reference itself, so writes through it change this graph's data
        ''' directly.
        ''' </summary>
        Public ReadOnly Property Data() As Array
            Get
                Data = mvarData
            End Get
        End Property

        Public ReadOnly Property LegendLabels() As GraphLabels
            Get
                LegendLabels = mvarDataLegendCollection
            End Get
        End Property

        Public ReadOnly Property DataLabels() As GraphLabels
            Get
                DataLabels = mvarDataLabelCollection
            End Get
        End Property


        ''' <summary>
        ''' Read-only view of the stacked maximum; only code inside the class can change it.
        ''' </summary>
        Public ReadOnly Property StackedMaxY() As Double
            Get
                StackedMaxY = mvarStackedMaxY
            End Get
        End Property

        Public ReadOnly Property MaxY() As Double
            Get
                MaxY = mvarMaxY
            End Get
        End Property

        ''' <summary>
        ''' InitialiseChart2d exits early while this is Nothing or while its Chart2DControl is
        ''' Nothing, and it replaces the style's QueryGraphColorSchema when the container supplies
        ''' one.
        ''' </summary>
        Public Property IQueryGraph2DStyle() As IQueryGraph2DStyle
            Get
                IQueryGraph2DStyle = mvarIQueryGraph2DStyle
            End Get
            Set(ByVal value As IQueryGraph2DStyle)
                mvarIQueryGraph2DStyle = value
            End Set
        End Property


#End Region  'Properties

#Region "Public Methods"
        ''' <summary>
        ''' Builds a Rows x Columns Double matrix whose indices start at 1 on both axes. For
        ''' example, Rows=3 and Columns=4 give valid indices (1..3, 1..4), all set to 0. A zero size
        ''' gives an empty matrix, while a negative size makes Array.CreateInstance throw.
        ''' </summary>
        Public Sub PrepareDataArray(ByVal Rows As Integer, ByVal Columns As Integer)
            Dim aDimensions() As Integer
            Dim aLBounds() As Integer

            ' The old array is only dropped here; any caller still holding it through Data keeps
            ' the old contents.
            If mvarData IsNot Nothing Then
                mvarData = Nothing
            End If

            aDimensions = {Rows, Columns}
            ' Lower bounds of 1 mean that code indexing this array from 0 would fail. Loops over
            ' it must start at 1 or use GetLowerBound.
            aLBounds = {1, 1}
            mvarData = Array.CreateInstance(GetType(Double), aDimensions, aLBounds)
        End Sub


        ''' <summary>
        ''' Stores the caller's array reference as-is, with no check of bounds or element type. The
        ''' caller and this graph then share one array, and ByRef has no further effect because the
        ''' parameter is not reassigned.
        ''' </summary>
        Public Sub UpdateDataArray(ByRef MyDataArray As Array)
            mvarData = MyDataArray
        End Sub

        Public Sub PrepareGraphLabelsFastBig(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                               ByVal MyGridRow As Integer, _
                                               ByVal MyGridColumn As Integer, _
                                               ByVal MyMeasureAxisPosition As Integer, _
                                               ByRef MyQueryMeasure As QueryMeasure, _
                                               ByRef MyCube As Server.Cube, _
                                               ByVal MyGridFixedColumnCount As Integer)

            ' tu je glupost jer nikad ne puni ii ne koristi se vodila je MOBILE

        End Sub

        ''' <summary>
        ''' Builds captions for one grid cell from its headers. Members in the fixed rows of
        ''' MyGridColumn describe the column; members in the fixed columns of MyGridRow describe the
        ''' row. Measure-level members are skipped, so the measure caption enters only through
        ''' MyQueryMeasure according to MyMeasureAxisPosition.
        ''' </summary>
        Public Sub PrepareGraphLabels(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                               ByVal MyGridRow As Integer, _
                                               ByVal MyGridColumn As Integer, _
                                               ByVal MyMeasureAxisPosition As Integer, _
                                               ByRef MyQueryMeasure As QueryMeasure, _
                                               ByRef MyCube As Server.Cube, _
                                               ByVal MyGridFixedColumnCount As Integer)

            Dim MemberCaption As String
            Dim MemberCellMembers As Microsoft.AnalysisServices.AdomdClient.Member
            Dim CaptionDataArray As String
            Dim CaptionChartLegd As String
            ' Both member collections are bound to MyCube. The first collects row-header members
            ' from the fixed columns; the second collects column-header members from the fixed
            ' rows.
            Dim MyAdomdCellMembers As New QueryAdomdCellMembers(MyCube)
            Dim MyAdomdChartLegdMembers As New QueryAdomdCellMembers(MyCube)

            ' Any exception in scanning or caption building is caught and discarded. Because both
            ' Add calls come last, such a failure usually leaves both label collections unchanged.
            Try

                With MyGridControl
                    ' Walks every fixed (header) row at the target column and keeps only cells
                    ' whose user data is exactly an ADOMD Member.
                    If .Rows.Fixed > 0 Then
                        For fcr As Integer = 0 To .Rows.Fixed - 1
                            If .GetUserData(fcr, MyGridColumn) Is Nothing OrElse _
                               Not .GetUserData(fcr, MyGridColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then Continue For
                            ' The level name is compared in upper case, so
                            ' "[measures].[measureslevel]" is excluded just like the canonical
                            ' spelling.
                            MemberCellMembers = .GetUserData(fcr, MyGridColumn)
                            ' ovdje treba samo da bude Ako nije Measure Then Adokud GridCellMembers
                            If MemberCellMembers.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                MyAdomdChartLegdMembers.Add(MemberCellMembers)
                            End If
                        Next
                    End If

                    ' Same scan across the first MyGridFixedColumnCount columns of the target row.
                    ' The count is passed in rather than read from the grid, so it decides how
                    ' many header columns are inspected.
                    If MyGridFixedColumnCount > 0 Then
                        For fcc As Integer = 0 To MyGridFixedColumnCount - 1
                            If .GetUserData(MyGridRow, fcc) Is Nothing OrElse _
                                Not .GetUserData(MyGridRow, fcc).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then Continue For
                            MemberCellMembers = .GetUserData(MyGridRow, fcc)
                            If MemberCellMembers.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                MyAdomdCellMembers.Add(MemberCellMembers)
                            End If
                        Next
                    End If
                End With


                ' With no non-measure header members on either axis, no labels are added. In that
                ' case MyQueryMeasure alone does not produce a label.
                If MyAdomdCellMembers.Count = 0 AndAlso _
                    MyAdomdChartLegdMembers.Count = 0 Then Exit Sub

                CaptionDataArray = ""
                CaptionChartLegd = ""
                ' The separator is added before each caption after the first, so the result has no
                ' trailing separator. For example, members "2023" and "Q1" give "2023 | Q1". Note
                ' that the row-header members form the legend text and the column-header members
                ' form the data-label text.
                For Each MemberCellMembers In MyAdomdCellMembers
                    If CaptionChartLegd <> "" Then CaptionChartLegd += " | "
                    CaptionChartLegd += MemberCellMembers.Caption
                Next
                For Each MemberCellMembers In MyAdomdChartLegdMembers
                    If CaptionDataArray <> "" Then CaptionDataArray += " | "
                    CaptionDataArray += MemberCellMembers.Caption
                Next

                ' Ako je MyQueryMeasure Dodati Measure name u slucaju da se na measure/Slices postavi i jedna mjera
                If MyQueryMeasure IsNot Nothing Then

                    ' Position 0 appends the measure caption to the data-label text and position 1
                    ' appends it to the legend text. Any other position leaves both texts as they
                    ' are.
                    Select Case MyMeasureAxisPosition
                        Case 0 '     MsoChartDimensionSeriesAxis   = 2
                            ' Caption za HORIZNOTALNU osu slucaj 0 - to znaci da je grafikon transponovan

                            If CaptionDataArray <> "" Then CaptionDataArray += " | "
                            CaptionDataArray += MyQueryMeasure.MeasureCaption

                        Case 1  '    MsoChartDimensionCategoryAxis = 1
                            ' U slucaju da se sa Mjerilo nalazi na Ose Posicije 1 to je Legenda na grafikonu

                            If CaptionChartLegd <> "" Then CaptionChartLegd += " | "
                            CaptionChartLegd += MyQueryMeasure.MeasureCaption
                    End Select
                End If

                ' The data label carries the column-side captions, the column index, the
                ' column-header members and the row index. Its text is passed twice, as both of
                ' the first two arguments.
                mvarDataLabelCollection.Add( _
                     New GraphLabel(CaptionDataArray, CaptionDataArray, MyGridColumn, MyAdomdChartLegdMembers, MyGridRow))

                ' The legend entry mirrors the data label with row and column swapped and carries
                ' the row-header members. Each call therefore adds one entry to each collection at
                ' the same position.
                mvarDataLegendCollection.Add( _
                        New GraphLabel(CaptionChartLegd, CaptionChartLegd, MyGridRow, MyAdomdCellMembers, MyGridColumn))

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Builds captions from a prepared member source instead of a grid. Three concrete types
        ''' are recognised by exact type match. Every caption is appended with a trailing " | ", and
        ''' the last separator is removed afterwards.
        ''' </summary>
        Public Sub PrepareGraphLabels(ByRef MyCellMembers As Object, _
                                     Optional ByVal MyMeasureAxisPosition As Integer = 0, _
                                     Optional ByVal MyMeasureName As String = "")
            Dim i As Integer
            Dim CaptionChartLegd As String
            Dim CaptionDataArray As String
            Dim MyRow As Integer
            Dim MyColumn As Integer
            Dim GS As GroupSetter
            Dim MTPM As QueryTableParserMember
            Dim MyTParserMembers As QueryTableParserMembers
            Dim TMem As QueryStaticReportMember
            Dim TMems As QueryStaticReportMembers

            ' A Nothing source adds no labels, so the two collections stay in step.
            If MyCellMembers Is Nothing Then Exit Sub

            CaptionDataArray = ""
            CaptionChartLegd = ""
            MyRow = 0
            MyColumn = 0
            ' Select Case True runs the first branch whose test is True. The tests compare exact
            ' runtime types, so a subclass of any of these types matches none of them. In that
            ' case both texts stay empty and labels at index 0 are still added.
            Select Case True

                ' For a GroupSetter, every caption goes to the data-label text and the measure
                ' caption goes to the legend text. Row and column stay 0.
                Case MyCellMembers.GetType() Is GetType(GroupSetter)
                    GS = CType(MyCellMembers, GroupSetter)
                    For i = 0 To GS.Captions.Count - 1
                        CaptionDataArray = CaptionDataArray & GS.Captions(i) & " | "
                    Next
                    CaptionChartLegd = CaptionChartLegd & GS.MeasureCaption & " | "

                ' An empty parser-member collection exits before any label is added, unlike the
                ' unmatched-type case, which still adds empty labels.
                Case MyCellMembers.GetType() Is GetType(QueryTableParserMembers)
                    MyTParserMembers = CType(MyCellMembers, QueryTableParserMembers)
                    If MyTParserMembers.Count <= 0 Then Exit Sub
                    CaptionDataArray = ""
                    CaptionChartLegd = ""
                    For Each MTPM In MyTParserMembers
                        'TableAxisIndexEnum
                        '            (XColumnAxis = 0,
                        '                    YRowAxis = 1,
                        '                    None)

                        Select Case MyMeasureAxisPosition
                            'Xe-Legend
                            'Ye-Data 
                            ' 0 - dijagram korak je horizontalnoj ose napravljen
                            Case 0
                                ' Axis positions 0 and 1 take identical branches. Row-axis
                                ' captions build the legend text and set the row; column-axis
                                ' captions build the data-label text and set the column. If
                                ' several members share an axis, the last one decides the index.
                                ' Members on neither axis, or an axis position other than 0 or 1,
                                ' add nothing.
                                If MTPM.TableAxisIndex = TableAxisIndexEnum.YRowAxis Then  'Xe
                                    CaptionChartLegd = CaptionChartLegd & MTPM.Caption & " | "
                                    MyRow = MTPM.Row
                                ElseIf MTPM.TableAxisIndex = TableAxisIndexEnum.XColumnAxis Then  'Ye
                                    CaptionDataArray = CaptionDataArray & MTPM.Caption & " | "
                                    MyColumn = MTPM.Column
                                End If
                                ' 1 - dijagram korak je vertikalnoj ose napravljen
                            Case 1
                                If MTPM.TableAxisIndex = TableAxisIndexEnum.YRowAxis Then  'Xe
                                    CaptionChartLegd = CaptionChartLegd & MTPM.Caption & " | "
                                    MyRow = MTPM.Row
                                ElseIf MTPM.TableAxisIndex = TableAxisIndexEnum.XColumnAxis Then  'Ye
                                    CaptionDataArray = CaptionDataArray & MTPM.Caption & " | "
                                    MyColumn = MTPM.Column
                                End If
                        End Select

                    Next
                ' Static report members follow exactly the same routing as parser members but read
                ' MemberCaption. An empty collection again exits without adding labels.
                Case MyCellMembers.GetType() Is GetType(QueryStaticReportMembers)
                    TMems = DirectCast(MyCellMembers, QueryStaticReportMembers)
                    If TMems.Count <= 0 Then Exit Sub
                    CaptionDataArray = ""
                    CaptionChartLegd = ""
                    For Each TMem In TMems
                        'TableAxisIndexEnum
                        '            (XColumnAxis = 0,
                        '                    YRowAxis = 1,
                        '                    None)

                        Select Case MyMeasureAxisPosition
                            'Xe-Legend
                            'Ye-Data 
                            ' 0 - dijagram korak je horizontalnoj ose napravljen
                            Case 0
                                If TMem.TableAxisIndex = TableAxisIndexEnum.YRowAxis Then  'Xe
                                    CaptionChartLegd = CaptionChartLegd & TMem.MemberCaption & " | "
                                    MyRow = TMem.Row
                                ElseIf TMem.TableAxisIndex = TableAxisIndexEnum.XColumnAxis Then  'Ye
                                    CaptionDataArray = CaptionDataArray & TMem.MemberCaption & " | "
                                    MyColumn = TMem.Column
                                End If
                                ' 1 - dijagram korak je vertikalnoj ose napravljen
                            Case 1
                                If TMem.TableAxisIndex = TableAxisIndexEnum.YRowAxis Then  'Xe
                                    CaptionChartLegd = CaptionChartLegd & TMem.MemberCaption & " | "
                                    MyRow = TMem.Row
                                ElseIf TMem.TableAxisIndex = TableAxisIndexEnum.XColumnAxis Then  'Ye
                                    CaptionDataArray = CaptionDataArray & TMem.MemberCaption & " | "
                                    MyColumn = TMem.Column
                                End If
                        End Select

                    Next
            End Select

            ' Ako MyMeasureName Dodati Measure name u slucaju da se na measure/Slices postavi i jedna mjera
            If MyMeasureName <> "" Then

                ' As in the grid overload, position 0 appends the measure name to the data-label
                ' text and position 1 appends it to the legend text. An empty name skips this
                ' step.
                Select Case MyMeasureAxisPosition
                    Case 0 '     MsoChartDimensionSeriesAxis   = 2
                        ' Caption za HORIZNOTALNU osu slucaj 0 - to znaci da je grafikon transponovan
                        CaptionDataArray = CaptionDataArray & MyMeasureName & " | "
                    Case 1 '     MsoChartDimensionCategoryAxis = 1
                        ' U slucaju da se sa Mjerilo nalazi na Ose Posicije 1 to je Legenda na grafikonu
                        CaptionChartLegd = CaptionChartLegd & MyMeasureName & " | "
                End Select
            End If

            ' Ukloniti vodeci AND ili seperator na kraju
            i = InStrRev(CaptionChartLegd, " | ")
            ' InStrRev finds the last " | ", which is always the trailing one because every append
            ' ends with it. For example, "A | B | " has its last separator at position 6, and
            ' Left(…, 5) gives "A | B". For an empty text, i is 0 and the text is left unchanged.
            If i > 0 Then CaptionChartLegd = Left(CaptionChartLegd, i - 1)

            i = InStrRev(CaptionDataArray, " | ")
            If i > 0 Then CaptionDataArray = Left(CaptionDataArray, i - 1)

            ' Both labels carry the whole source object, the data label with the column found and
            ' the legend with the row found. The last argument is fixed at 0.
            mvarDataLabelCollection.Add(New GraphLabel(CaptionDataArray, _
                                        CaptionDataArray, MyColumn, MyCellMembers, 0))

            mvarDataLegendCollection.Add(New GraphLabel(CaptionChartLegd, _
                                         CaptionChartLegd, MyRow, MyCellMembers, 0))

        End Sub

#End Region

        ''' <summary>
        ''' Builds the chart in a fixed order: counters, colour schema, one of three pipelines,
        ''' general properties, optional reference lines, and the Y-axis scroll bar. Any exception
        ''' is caught and dropped, so a failure stops the setup at the step where it occurred
        ''' without notifying the caller.
        ''' </summary>
        Friend Sub InitialiseChart2d()

            Try

                ' Counters are reset before the style checks, so they end at zero even when setup
                ' exits early.
                mvarDataSeries = 0
                mvarDataPoints = 0

                ' set control graph style
                If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub
                ' Without a style or its chart control, the method exits before touching the
                ' colour schema or the data.
                If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub

                ' postavi Color Shema Za grafikon - s obzirom da se kod nas uvijek redefini\u353Ce color shema
                'ako ima shema za konkretnog memebra uzmi nju
                'ako nema shema za konkretnog member a takva bi postojala, uzmi onu iz Resulta - jer sada stize ve\u362E kao promjenjiva

                If QueryGraphSviMemberiKojeImam Is Nothing Then
                    ' bez kontejnera color shema ostaje kakva je bila
                ElseIf Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                    ' The schema from QueryTResult is preferred. QuerySResult is consulted only
                    ' when QueryTResult is Nothing, so a QueryTResult that has no schema leaves
                    ' the current schema in place. The converted collection gets the result's
                    ' schema name before it replaces the style's schema.
                    If Not QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema Is Nothing Then
                        Dim colScema As QueryGraphColorSchema
                        colScema = Me.GraphSchemaToCollection(QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema)
                        colScema.ItemName = QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = colScema
                    End If
                ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then
                    If Not QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema Is Nothing Then
                        Dim colScema As QueryGraphColorSchema
                        colScema = Me.GraphSchemaToCollection(QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema)
                        colScema.ItemName = QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = colScema
                    End If
                End If


                ' Exactly one pipeline runs, in this priority: pair measure, then stacked or
                ' waterfall, then the default. Each pipeline runs the same five steps in the same
                ' order and passes Grid only to the first, data-setting step.
                If IsPairMeasure Then
                    SetChartDataFor2DGraph_PairMeasure(Grid)
                    FindAxisYMaxValue_PairMeasures()
                    SetStylesForGraph_PairMeasure()
                    SetAxisXForGraph_PairMeasure()
                    SetAxisYForGraph_PairMeasure()
                ElseIf IfStacked Or IsWatterFalls Then
                    SetChartDataFor2DGraph_ColumnAsOnePoint(Grid)
                    FindAxisYMaxValue_ColumnsAsOnePoint()
                    SetStylesForGraph_ColumnsAsOnePoint()
                    SetAxisXForGraph_ColumnsAsOneAxis()
                    SetAxisYForGraph_ColumnAsOnePoint()
                Else
                    SetChartDataFor2DGraph(Grid)
                    FindAxisYMaxValue()
                    SetStylesForGraph()
                    SetAxisXForGraph()
                    SetAxisYForGraph()
                End If
                ' ako ima bilo kojaReferentnaLinija uraditi
                SetGraphProperties()

                ' A single call covers all three reference-line flags; it is skipped only when all
                ' of them are False.
                If IsReferentnaLinija_Low Or IsReferentnaLinija_Mid Or IsReferentnaLinija_High Then SetReferenceLine()
                SetAxisYScrollBar()


            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Read by InitialiseChart2d when filling chart data, so it must be assigned before
        ''' initialisation.
        ''' </summary>
        Public Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                Grid = mvarGrid
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.C1FlexGrid)
                mvarGrid = value
            End Set
        End Property

        Private FormatToUse As String = "n"
        Private FormatsCollection() As String
        Private bFormats As Boolean = False

        Private StDev As Double = 0
        Private StDev3 As Double = 0

        ''' <summary>
        ''' Reads the Y starting value from QueryTResult first, then QuerySResult, and otherwise 0.
        ''' When the container itself is Nothing, no assignment runs and the property returns the
        ''' Double default, 0.
        ''' </summary>
        Private ReadOnly Property Y_Start() As Double
            Get
                If Not QueryGraphSviMemberiKojeImam Is Nothing Then
                    If Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                        Y_Start = QueryGraphSviMemberiKojeImam.QueryTResult.Y_Start_For_Graph
                    ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then
                        Y_Start = QueryGraphSviMemberiKojeImam.QuerySResult.Y_Start_For_Graph
                    Else
                        Y_Start = 0
                    End If
                End If

            End Get
        End Property

        ''' <summary>
        ''' Uses the same QueryTResult-then-QuerySResult order as Y_Start and returns False when the
        ''' container or both results are missing.
        ''' </summary>
        Private ReadOnly Property DoWeHave_Y_Start() As Boolean
            Get
                If Not QueryGraphSviMemberiKojeImam Is Nothing Then
                    If Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                        DoWeHave_Y_Start = QueryGraphSviMemberiKojeImam.QueryTResult.DoWeHaveY_StartFor_Graph
                    ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then
                        DoWeHave_Y_Start = QueryGraphSviMemberiKojeImam.QuerySResult.DoWeHaveY_StartFor_Graph
                    Else
                        DoWeHave_Y_Start = False
                    End If
                Else
                    DoWeHave_Y_Start = False
                End If

            End Get
        End Property

        ''' <summary>
        ''' Uses the same lookup order and returns False whenever no result object is reachable.
        ''' </summary>
        Private ReadOnly Property DoWeHaveMeasureAsLabelFormat() As Boolean
            Get
                If Not QueryGraphSviMemberiKojeImam Is Nothing Then
                    If Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                        DoWeHaveMeasureAsLabelFormat = QueryGraphSviMemberiKojeImam.QueryTResult.DoWeHaveMeasureAsLabelFormat
                    ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then
                        DoWeHaveMeasureAsLabelFormat = QueryGraphSviMemberiKojeImam.QuerySResult.DoWeHaveMeasureAsLabelFormat
                    Else
                        DoWeHaveMeasureAsLabelFormat = False
                    End If
                Else
                    DoWeHaveMeasureAsLabelFormat = False
                End If

            End Get
        End Property

        ''' <summary>
        ''' Uses the same lookup order, but when no result object is reachable it falls back to
        ''' Measure2Format, which defaults to an empty string.
        ''' </summary>
        Private ReadOnly Property MeasureAsLabelFormat() As String
            Get
                If Not QueryGraphSviMemberiKojeImam Is Nothing Then
                    If Not QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                        MeasureAsLabelFormat = QueryGraphSviMemberiKojeImam.QueryTResult.MeasureAsLabelFormat
                    ElseIf Not QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then
                        MeasureAsLabelFormat = QueryGraphSviMemberiKojeImam.QuerySResult.MeasureAsLabelFormat
                    Else
                        MeasureAsLabelFormat = Measure2Format
                    End If
                Else
                    MeasureAsLabelFormat = Measure2Format
                End If

            End Get
        End Property


    End Class


End Namespace
