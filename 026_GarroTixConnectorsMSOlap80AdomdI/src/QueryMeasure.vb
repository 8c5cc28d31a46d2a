' QueryMeasure gathers, for one measure of a query result, its detected data type, running cell
' statistics, highlight thresholds and colours, format strings and any KPI it belongs to. A caller
' clears the counters with ResetCellCount, then feeds cells one by one. PrepareMeasureDataType
' fixes the data type from each cell's runtime type and passes numeric values to
' IncreaseCellCount, which keeps the count, minimum, maximum and sum. PrepareTrueCellCount counts
' every cell, and MeasureAverageValueCalculate then divides the sum by that count. Applayable
' tests a value against the thresholds, and ExtractKPIInfo links the measure to a cube KPI by
' name.
Option Strict Off
Option Explicit On
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Definitions

''' <summary>
''' Satisfies IException through IsExceptionDefined and ExcludeEmptyCells; the remaining highlight
''' settings (thresholds, colours) are public members of this class alone.
''' </summary>
Public Class QueryMeasure
    Inherits BaseObject
    Implements IException

    ''' <summary>
    ''' Where a result's measures lie, against QueryResult.MeasuresAxisPosition: None is the 0 it
    ''' gives when no later axis holds the measures.
    ''' </summary>
    Public Enum MeasuresLocationEnum
        None = 0
    End Enum

    Private mvarMeasureName As String = ""
    Private mvarMeasureCaption As String = ""
    ''' <summary>
    ''' Counts only the values handed to IncreaseCellCount, which the PrepareMeasureDataType
    ''' overloads call for numeric cells, so it can be smaller than mvarMeasureTrueCellCount.
    ''' </summary>
    Private mvarMeasureCellCount As Integer = 0
    ''' <summary>
    ''' Starts at the Integer default of 0 and is raised once per PrepareTrueCellCount call; it is
    ''' the divisor of the average.
    ''' </summary>
    Private mvarMeasureTrueCellCount As Integer
    Private mvarMeasureColumnCount As Integer = 0
    Private mvarMeasureRowCount As Integer = 0
    Private mvarMeasureTotalSum As Double = 0
    ''' <summary>
    ''' Sentinels far outside ordinary data so the first value passed to IncreaseCellCount replaces
    ''' both; if no value is ever added, MeasureMinValue reads 1E+30 and MeasureMaxValue reads
    ''' -1E+30.
    ''' </summary>
    Private mvarMeasureMinValue As Double = 1.0E+30
    Private mvarMeasureMaxValue As Double = -1.0E+30
    Private mvarMeasureAverageValue As Double = 0

    ''' <summary>
    ''' Highlight settings: with the flag set, Applayable reports values outside [mvarMinimumValue,
    ''' mvarMaximumValue]; the back colours default to light green for the maximum side and light
    ''' red for the minimum side.
    ''' </summary>
    Private mvarIsExceptionDefined As Boolean = False
    Private mvarExcludeEmptyCells As Boolean = True
    ''' <summary>
    ''' The fonts are set only here; ResetExceptions and ResetExceptionsM restore colours and
    ''' thresholds but leave both fonts as they are.
    ''' </summary>
    Private mvarMaximumFont As Drawing.Font = New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point)
    Private mvarMaximumBackColor As Drawing.Color = Drawing.Color.FromArgb(192, 255, 192)
    Private mvarMaximumForeColor As Drawing.Color = SystemColors.ControlText
    Private mvarMaximumValue As Double = 0
    Private mvarMinimumFont As Drawing.Font = New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point)
    Private mvarMinimumBackColor As Drawing.Color = Drawing.Color.FromArgb(255, 192, 192)
    Private mvarMinimumForeColor As Drawing.Color = SystemColors.ControlText
    Private mvarMinimumValue As Double = 0

    ''' <summary>
    ''' DbType.Object is the "not yet detected" state: the MeasureDataType setter refuses Object, so
    ''' once a cell fixes a type this field never returns to Object.
    ''' </summary>
    Private mvarMeasureDataType As DbType = DbType.Object
    Private mvarIsPercent As Boolean = False
    Private mvarIsKPITrend As Boolean = False
    Private mvarIsKPIStatus As Boolean = False
    Private mvarStyle As String = ""
    Private mvarFormatString As String = ""
    Private mvarFormatStringShort As String = ""
    Private mvarFormatStringOriginal As String = ""
    Private mvarFormatStringShortNonZeros As String = ""
    Private mvarFormatStringToUse As String = ""
    Private mvarFormatStringUser As String = ""
    Private mvarUseFormatStringUser As Boolean = False
    Private mvarIsCalculated As Boolean = False
    Private mvarDescription As String = ""
    Private mvarIsFailedMeasure As Boolean = False

    ''' <summary>
    ''' Filled only through FilteredSum and FilteredAverage; no statistic in this class writes them.
    ''' </summary>
    Private mvarFilteredSum As Double
    Private mvarFilteredAverage As Double
    Private mvarUniqueNameDrillThrough As String = ""

    Private varDisplayConfiguration As IMiniGraphConfiguration
    Private varTableConfiguration As ITableConfiguration

    Private mvarIsNumericDrillThrough As Boolean = False


    ''' <summary>
    ''' Set by ExtractKPIInfo or ExtractKPIInfo_Later to the matching KPI, or left Nothing when no
    ''' KPI name matches.
    ''' </summary>
    Private mvarKPI As Server.KPI

    Public Property UniqueNameDrillThrough() As String
        Get
            Return mvarUniqueNameDrillThrough
        End Get
        Set(ByVal value As String)
            mvarUniqueNameDrillThrough = value
        End Set
    End Property

    Public Property FilteredSum() As Double
        Get
            Return mvarFilteredSum
        End Get
        Set(ByVal value As Double)
            mvarFilteredSum = value
        End Set
    End Property

    Public Property FilteredAverage() As Double
        Get
            Return mvarFilteredAverage
        End Get
        Set(ByVal value As Double)
            mvarFilteredAverage = value
        End Set
    End Property

    Public Property IsCalculated() As Boolean
        Get
            IsCalculated = mvarIsCalculated
        End Get
        Set(ByVal value As Boolean)
            mvarIsCalculated = value
        End Set
    End Property

    Public Property IsFailedMeasure() As Boolean
        Get
            IsFailedMeasure = mvarIsFailedMeasure
        End Get
        Set(ByVal value As Boolean)
            mvarIsFailedMeasure = value
        End Set
    End Property

    Public Property FormatStringShortNonZeros() As String
        Get
            FormatStringShortNonZeros = mvarFormatStringShortNonZeros
        End Get
        Set(ByVal value As String)
            mvarFormatStringShortNonZeros = value
        End Set
    End Property

    Public Property FormatStringToUse() As String
        Get
            FormatStringToUse = mvarFormatStringToUse
        End Get
        Set(ByVal value As String)
            mvarFormatStringToUse = value
        End Set
    End Property

    Public Property FormatStringUser() As String
        Get
            FormatStringUser = mvarFormatStringUser
        End Get
        Set(ByVal value As String)
            mvarFormatStringUser = value
        End Set
    End Property

    Public Property UseFormatStringUser() As Boolean
        Get
            UseFormatStringUser = mvarUseFormatStringUser
        End Get
        Set(ByVal value As Boolean)
            mvarUseFormatStringUser = value
        End Set
    End Property

    Public Property FormatStringOriginal() As String
        Get
            FormatStringOriginal = mvarFormatStringOriginal
        End Get
        Set(ByVal value As String)
            mvarFormatStringOriginal = value
        End Set
    End Property

    Public Property FormatString() As String
        Get
            FormatString = mvarFormatString
        End Get
        Set(ByVal value As String)
            mvarFormatString = value
        End Set
    End Property

    Public Property FormatStringShort() As String
        Get
            FormatStringShort = mvarFormatStringShort
        End Get
        Set(ByVal value As String)
            mvarFormatStringShort = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryMeasure
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

    Public Property Style() As String
        Get
            Style = mvarStyle
        End Get
        Set(ByVal value As String)
            mvarStyle = value
        End Set
    End Property

    Public Property Display() As IMiniGraphConfiguration
        Get
            Display = varDisplayConfiguration
        End Get
        Set(ByVal value As IMiniGraphConfiguration)
            varDisplayConfiguration = value
        End Set
    End Property

    Public Property TableDisplay() As ITableConfiguration
        Get
            TableDisplay = varTableConfiguration
        End Get
        Set(ByVal value As ITableConfiguration)
            varTableConfiguration = value
        End Set
    End Property

    Public Property IsPercent() As Boolean
        Get
            IsPercent = mvarIsPercent
        End Get
        Set(ByVal Value As Boolean)
            mvarIsPercent = Value
        End Set
    End Property

    Public ReadOnly Property IsBoolean() As Boolean
        Get
            If mvarMeasureDataType = DbType.Boolean Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsString() As Boolean
        Get
            If mvarMeasureDataType = DbType.String Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsDateTime() As Boolean
        Get
            If mvarMeasureDataType = DbType.DateTime Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Every numeric DbType, integer or floating, maps to Decimal so numeric columns share one
    ''' type; Boolean, String and DateTime map to themselves, and anything else, including Guid and
    ''' the undetected Object, falls back to String.
    ''' </summary>
    Public ReadOnly Property MeasureSystemType() As System.Type
        Get
            If mvarMeasureDataType = DbType.Double Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Decimal Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Single Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Int16 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Int32 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Int64 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.UInt16 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.UInt32 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.UInt64 Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Byte Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.SByte Then
                Return GetType(Decimal)

            ElseIf mvarMeasureDataType = DbType.Boolean Then
                Return GetType(Boolean)

            ElseIf mvarMeasureDataType = DbType.String Then
                Return GetType(String)

            ElseIf mvarMeasureDataType = DbType.DateTime Then
                Return GetType(DateTime)
            Else
                Return GetType(String)
            End If
        End Get
    End Property

    ''' <summary>
    ''' True for exactly the eleven numeric DbTypes also mapped to Decimal by MeasureSystemType;
    ''' Guid, Object and the three named non-numeric types give False.
    ''' </summary>
    Public ReadOnly Property IsNumeric() As Boolean
        Get
            If mvarMeasureDataType = DbType.Boolean Then
                Return False

            ElseIf mvarMeasureDataType = DbType.String Then
                Return False

            ElseIf mvarMeasureDataType = DbType.DateTime Then
                Return False

            ElseIf mvarMeasureDataType = DbType.Double Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Decimal Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Single Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Int16 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Int32 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Int64 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.UInt16 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.UInt32 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.UInt64 Then
                Return True

            ElseIf mvarMeasureDataType = DbType.Byte Then
                Return True

            ElseIf mvarMeasureDataType = DbType.SByte Then
                Return True

            Else
                Return False
            End If
        End Get
    End Property

    Public Property IsNumericDrillThrough() As Boolean
        Get
            Return mvarIsNumericDrillThrough
        End Get
        Set(ByVal value As Boolean)
            mvarIsNumericDrillThrough = value
        End Set
    End Property

    ''' <summary>
    ''' The stored type drives IsNumeric, IsBoolean, IsString, IsDateTime and MeasureSystemType.
    ''' </summary>
    Public Property MeasureDataType() As DbType
        Get
            MeasureDataType = mvarMeasureDataType
        End Get
        Set(ByVal Value As DbType)
            ' Writing DbType.Object is ignored, which keeps a detected type from being cleared
            ' back to the undetected state that PrepareMeasureDataType(Cell) tests for.
            If Value <> DbType.Object Then
                mvarMeasureDataType = Value
            End If
        End Set
    End Property

    Public ReadOnly Property MeasureAverageValue() As Double
        Get
            MeasureAverageValue = mvarMeasureAverageValue
        End Get
    End Property

    ''' <summary>
    ''' The setters of the four count properties ignore negative values and keep the previous count.
    ''' </summary>
    Public Property MeasureCellCount() As Integer
        Get
            MeasureCellCount = mvarMeasureCellCount
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                mvarMeasureCellCount = Value
            End If
        End Set
    End Property

    Public Property MeasureTrueCellCount() As Integer
        Get
            MeasureTrueCellCount = mvarMeasureTrueCellCount
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                mvarMeasureTrueCellCount = Value
            End If
        End Set
    End Property


    Public Property MeasureColumnCount() As Integer
        Get
            MeasureColumnCount = mvarMeasureColumnCount
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                mvarMeasureColumnCount = Value
            End If
        End Set
    End Property

    Public ReadOnly Property MeasureMaxValue() As Double
        Get
            MeasureMaxValue = mvarMeasureMaxValue
        End Get
    End Property

    Public ReadOnly Property MeasureMinValue() As Double
        Get
            MeasureMinValue = mvarMeasureMinValue
        End Get
    End Property

    Public Property MeasureName() As String
        Get
            MeasureName = mvarMeasureName
        End Get
        Set(ByVal Value As String)
            mvarMeasureName = Value
        End Set
    End Property

    Public Property MeasureCaption() As String
        Get
            MeasureCaption = mvarMeasureCaption
        End Get
        Set(ByVal Value As String)
            mvarMeasureCaption = Value
        End Set
    End Property

    Public Property MeasureRowCount() As Integer
        Get
            MeasureRowCount = mvarMeasureRowCount
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                mvarMeasureRowCount = Value
            End If
        End Set
    End Property

    Public ReadOnly Property MeasureTotalSum() As Double
        Get
            MeasureTotalSum = mvarMeasureTotalSum
        End Get
    End Property

    ''' <summary>
    ''' Adds one value to the running statistics and returns the new count. With no argument it
    ''' counts a 0, which can pull the minimum down to 0. Example after ResetCellCount: values 5
    ''' then 3 give count 2, min 3, max 5, sum 8.
    ''' </summary>
    Public Function IncreaseCellCount(Optional ByVal MyCellValue As Double = 0) As Long
        mvarMeasureCellCount = mvarMeasureCellCount + 1

        ' Minimum and maximum are tested separately rather than with ElseIf, so the first value
        ' after a reset sets both.
        If MyCellValue < mvarMeasureMinValue Then
            mvarMeasureMinValue = MyCellValue
        End If

        If MyCellValue > mvarMeasureMaxValue Then
            mvarMeasureMaxValue = MyCellValue
        End If

        mvarMeasureTotalSum = mvarMeasureTotalSum + MyCellValue
        IncreaseCellCount = mvarMeasureCellCount
    End Function

    ''' <summary>
    ''' The argument is not read. The average is the numeric sum over the true cell count, so with
    ''' sum 8 from two numeric cells and four true cells it is 2. The return value is the numeric
    ''' cell count, not the divisor.
    ''' </summary>
    Public Function MeasureAverageValueCalculate(Optional ByVal MyCellValue As Double = 0) As Long
        ' Double division: with no true cells counted the result is NaN (zero sum) or an infinity
        ' instead of an exception, so PrepareTrueCellCount must run for the cells first.
        mvarMeasureAverageValue = mvarMeasureTotalSum / mvarMeasureTrueCellCount
        MeasureAverageValueCalculate = mvarMeasureCellCount
    End Function

    ''' <summary>
    ''' Counts one cell per call; the argument does not enter the statistics.
    ''' </summary>
    Public Function IncreaseTrueCellCount(Optional ByVal MyCellValue As Double = 0) As Long
        mvarMeasureTrueCellCount = mvarMeasureTrueCellCount + 1
        IncreaseTrueCellCount = mvarMeasureTrueCellCount
    End Function

    Public Function IncreaseColumnCount() As Long
        mvarMeasureColumnCount = mvarMeasureColumnCount + 1
        IncreaseColumnCount = mvarMeasureColumnCount
    End Function

    Public Function IncreaseRowCount() As Long
        mvarMeasureRowCount = mvarMeasureRowCount + 1
        IncreaseRowCount = mvarMeasureRowCount
    End Function

    ''' <summary>
    ''' Clears the value statistics and the true cell count back to their starting state, including
    ''' the min and max sentinels. Column and row counts are kept.
    ''' </summary>
    Public Sub ResetCellCount()
        mvarMeasureCellCount = 0
        mvarMeasureMinValue = 1.0E+30
        mvarMeasureMaxValue = -1.0E+30
        mvarMeasureTotalSum = 0
        mvarMeasureAverageValue = 0
        mvarMeasureTrueCellCount = 0
    End Sub

    ''' <summary>
    ''' Restores highlighting to its starting state: turned off, empty cells excluded, default
    ''' colours, and both thresholds at 0.
    ''' </summary>
    Public Sub ResetExceptions()
        mvarIsExceptionDefined = False
        mvarExcludeEmptyCells = True
        mvarMaximumBackColor = Drawing.Color.FromArgb(192, 255, 192)
        mvarMaximumForeColor = SystemColors.ControlText
        mvarMaximumValue = 0
        mvarMinimumBackColor = Drawing.Color.FromArgb(255, 192, 192)
        mvarMinimumForeColor = SystemColors.ControlText
        mvarMinimumValue = 0
    End Sub

    ''' <summary>
    ''' Unlike ResetExceptions, this turns highlighting on by default and sets both thresholds and
    ''' the exclude flag from the arguments, while still restoring the default colours.
    ''' </summary>
    Public Sub ResetExceptionsM(Optional ByVal Max As Double = 0, Optional ByVal Min As Double = 0, Optional ByVal ISDefined As Boolean = True, Optional ByVal ISExclude As Boolean = True, Optional ByVal MaxStyle As String = "", Optional ByVal MinStyle As String = "")
        mvarIsExceptionDefined = ISDefined
        mvarExcludeEmptyCells = ISExclude
        mvarMaximumBackColor = Drawing.Color.FromArgb(192, 255, 192)
        mvarMaximumForeColor = SystemColors.ControlText
        mvarMaximumValue = Max
        mvarMinimumBackColor = Drawing.Color.FromArgb(255, 192, 192)
        mvarMinimumForeColor = SystemColors.ControlText
        mvarMinimumValue = Min
    End Sub

    ''' <summary>
    ''' Only the two thresholds change; the defined flag, the exclude flag and the colours keep
    ''' their current values, whatever the other arguments hold.
    ''' </summary>
    Public Sub ResetExceptionsMeasure(Optional ByVal Max As Double = 0, Optional ByVal Min As Double = 0, Optional ByVal ISDefined As Boolean = True, Optional ByVal ISExclude As Boolean = True, Optional ByVal MaxStyle As String = "", Optional ByVal MinStyle As String = "")
        mvarMaximumValue = Max
        mvarMinimumValue = Min
    End Sub

    ''' <summary>
    ''' Classifies one cell for the table view. Every typed case overwrites MeasureDataType, so the
    ''' last typed cell seen decides the stored type. Numeric cells mark MyTableCell as numeric and
    ''' feed IncreaseCellCount. A non-numeric cell arriving after a numeric type was stored sets
    ''' IsFailedMeasure. There is no handler here, so a cast or GetType error reaches the caller.
    ''' </summary>
    Public Sub PrepareMeasureDataType(ByRef MyCell As Cell, ByRef MyTableCell As QueryTableCell, ByRef myQm As QueryMeasure)
        ' Select Case True runs the first Case whose test is True; each test compares the exact
        ' runtime type with Is, so subclasses or boxed variants of another type fall to Case Else.
        Select Case True
            ' A value of Nothing would make GetType throw here, before any case is chosen.
            Case GetType(Double) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Double
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    ' The type was just set to a numeric DbType, so IsNumeric is True and this
                    ' branch marks the measure failed whenever Information.IsNumeric rejects the
                    ' value.
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            ' Empty cells leave the stored type and all counters unchanged, so nulls neither
            ' decide the type nor enter the sum, min or max.
            Case GetType(DBNull) Is MyCell.Value.GetType
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                End If


            Case GetType(Decimal) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Decimal
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(Single) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Single
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(Int16) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Int16
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(Int32) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Int32
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(Int64) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Int64
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(UInt16) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.UInt16
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(UInt32) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.UInt32
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(UInt64) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.UInt64
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(Byte) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.Byte
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            Case GetType(SByte) Is MyCell.Value.GetType
                Me.MeasureDataType = DbType.SByte
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If

            ' IsNumeric is read before the type is overwritten. Example: earlier cells stored
            ' Int32; a DateTime cell sees IsNumeric True, sets IsFailedMeasure, then switches the
            ' type to DateTime. Swapping the two steps would lose the failure.
            Case GetType(DateTime) Is MyCell.Value.GetType
                If Me.IsNumeric Then
                    Me.IsFailedMeasure = True
                End If
                Me.MeasureDataType = DbType.DateTime

            Case GetType(Boolean) Is MyCell.Value.GetType
                If Me.IsNumeric Then
                    Me.IsFailedMeasure = True
                End If
                Me.MeasureDataType = DbType.Boolean

            Case GetType(String) Is MyCell.Value.GetType
                If Me.IsNumeric Then
                    Me.IsFailedMeasure = True
                End If
                Me.MeasureDataType = DbType.String

            Case GetType(Guid) Is MyCell.Value.GetType
                If Me.IsNumeric Then
                    Me.IsFailedMeasure = True
                End If
                Me.MeasureDataType = DbType.Guid

            ' Types not listed leave MeasureDataType unchanged, but are still counted when
            ' Information.IsNumeric accepts them, for example a numeric string value.
            Case Else
                If Information.IsNumeric(MyCell.Value) Then
                    MyTableCell.IsNumericCell = True
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                Else
                    If Me.IsNumeric Then
                        Me.IsFailedMeasure = True
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Lighter overload that neither marks table cells nor sets IsFailedMeasure. It detects the
    ''' type once, from the first cell with a listed type, and afterwards only feeds numeric values
    ''' into the statistics. Any exception, such as a failed cast or a Nothing value, is swallowed,
    ''' leaving whatever state was reached.
    ''' </summary>
    Public Sub PrepareMeasureDataType(ByRef MyCell As Cell)
        Try
            Dim MyCellType As DbType = DbType.AnsiString
            Dim MyCellValue As String
            ' A type is already fixed, so the cell's own type is ignored and only
            ' Information.IsNumeric decides whether its value is counted.
            If Me.MeasureDataType <> DbType.Object Then
                If Information.IsNumeric(MyCell.Value) Then
                    Me.IncreaseCellCount(CType(MyCell.Value, Double))
                End If
            Else
                ' Same exact-type matching as in the other overload; the first listed type that
                ' matches sets the measure's type for the rest of the run.
                Select Case True
                    Case GetType(Double) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Double
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    ' A null only sets a local; the type stays Object, so the next cell tries
                    ' detection again.
                    Case GetType(DBNull) Is MyCell.Value.GetType
                        MyCellValue = ""

                    Case GetType(Decimal) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Decimal
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(Single) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Single
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(Int16) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Int16
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(Int32) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Int32
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(Int64) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Int64
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(UInt16) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.UInt16
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(UInt32) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.UInt32
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(UInt64) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.UInt64
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(Byte) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Byte
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(SByte) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.SByte
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If

                    Case GetType(DateTime) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.DateTime

                    Case GetType(Boolean) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Boolean

                    Case GetType(String) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.String

                    Case GetType(Guid) Is MyCell.Value.GetType
                        Me.MeasureDataType = DbType.Guid

                    ' The type stays Object here, so detection is retried on later cells; a
                    ' numeric value is still counted.
                    Case Else
                        If Information.IsNumeric(MyCell.Value) Then
                            Me.IncreaseCellCount(CType(MyCell.Value, Double))
                        End If
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Raises the true cell count by one for each call whatever the cell holds; this count becomes
    ''' the divisor in MeasureAverageValueCalculate.
    ''' </summary>
    Public Sub PrepareTrueCellCount(ByRef MyCell As Cell)
        Dim MyCellValue As Double = 0
        Me.IncreaseTrueCellCount(MyCellValue)
    End Sub

    Public Property MaximumBackColor() As Drawing.Color
        Get
            MaximumBackColor = mvarMaximumBackColor
        End Get
        Set(ByVal Value As Drawing.Color)
            mvarMaximumBackColor = Value
        End Set
    End Property

    Public Property MaximumForeColor() As Drawing.Color
        Get
            MaximumForeColor = mvarMaximumForeColor
        End Get
        Set(ByVal Value As Drawing.Color)
            mvarMaximumForeColor = Value
        End Set
    End Property

    Public Property MaximumValue() As Double
        Get
            MaximumValue = mvarMaximumValue
        End Get
        Set(ByVal Value As Double)
            mvarMaximumValue = Value
        End Set
    End Property

    Public Property MinimumBackColor() As Drawing.Color
        Get
            MinimumBackColor = mvarMinimumBackColor
        End Get
        Set(ByVal Value As Drawing.Color)
            mvarMinimumBackColor = Value
        End Set
    End Property

    Public Property MinimumForeColor() As Drawing.Color
        Get
            MinimumForeColor = mvarMinimumForeColor
        End Get
        Set(ByVal Value As Drawing.Color)
            mvarMinimumForeColor = Value
        End Set
    End Property

    Public Property MinimumValue() As Double
        Get
            MinimumValue = mvarMinimumValue
        End Get
        Set(ByVal Value As Double)
            mvarMinimumValue = Value
        End Set
    End Property

    Public Property IsExceptionDefined() As Boolean Implements IException.IsExceptionDefined
        Get
            IsExceptionDefined = mvarIsExceptionDefined
        End Get
        Set(ByVal Value As Boolean)
            mvarIsExceptionDefined = Value
        End Set
    End Property

    Public Property ExcludeEmptyCells() As Boolean Implements IException.ExcludeEmptyCells
        Get
            ExcludeEmptyCells = mvarExcludeEmptyCells
        End Get
        Set(ByVal Value As Boolean)
            mvarExcludeEmptyCells = Value
        End Set
    End Property

    ''' <summary>
    ''' True when highlighting is on, the measure is numeric and the value lies outside the
    ''' thresholds. Example: Min 10, Max 100 gives True for 5 and 150 and False for 50. With both
    ''' thresholds left at 0, any non-zero value qualifies. ExcludeEmptyCells is not consulted here.
    ''' </summary>
    Public Function Applayable(ByVal measureValue As Double) As Boolean

        ' And and Or do not short-circuit, so all comparisons are evaluated every time; with only
        ' Doubles and Booleans involved this changes nothing but cost.
        Applayable = Me.mvarIsExceptionDefined And Me.IsNumeric And (measureValue < Me.mvarMinimumValue Or measureValue > Me.mvarMaximumValue)

    End Function


    Public ReadOnly Property KPI() As Server.KPI
        Get
            Return mvarKPI
        End Get
    End Property

    ''' <summary>
    ''' Finds the KPI this measure belongs to by comparing MeasureName, case-insensitively through
    ''' ToUpper, against KPI fields in a fixed order. The first match wins, so a trend link is
    ''' preferred over a status link.
    ''' </summary>
    Public Sub ExtractKPIInfo(ByRef MyCube As Cube)
        Try
            ' KPI state is cleared before any exit, so an early return or a swallowed exception
            ' leaves no link from an earlier call.
            mvarKPI = Nothing
            mvarIsKPITrend = False
            mvarIsKPIStatus = False
            If MyCube Is Nothing Then
                Exit Sub
            End If
            ' Cubes reporting the 2000 server type are skipped, so their measures never get a KPI
            ' link.
            If MyCube.ServerType = OlapServerType.MSOLAPServer_2000 Or MyCube.ServerType = OlapServerType.MSOLAPServer_2000 Or MyCube.ServerType = OlapServerType.MSOLAPServer_2000 Then
                Exit Sub
            End If
            If MyCube.KPIs Is Nothing Then
                Exit Sub
            End If
            If MyCube.KPIs.Count <= 0 Then
                Exit Sub
            End If
            ' An empty name would otherwise match any KPI whose compared field is also empty.
            If MeasureName = "" Then
                Exit Sub
            End If
            ' Pass 1: match on the trend expression. A Nothing field makes ToUpper throw, the
            ' Catch swallows it and the search ends with no KPI.
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.TrendExpression.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPITrend = True
                    Exit Sub
                End If
            Next
            ' Pass 2: match on the trend measure name, still marking the measure as a trend.
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.KPIMeasureNameTrend.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPITrend = True
                    Exit Sub
                End If
            Next


            ' Passes 3 and 4 run only when no trend field matched; they match on the status
            ' expression and then the status measure name and mark the measure as a status.
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.StatusExpression.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPIStatus = True
                    Exit Sub
                End If
            Next
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.KPIMeasureNameStatus.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPIStatus = True
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same four-pass search as ExtractKPIInfo, but the guard checks and the first pass use
    ''' KPIs_Later; the later passes read KPIs.
    ''' </summary>
    Public Sub ExtractKPIInfo_Later(ByRef MyCube As Cube)
        Try
            mvarKPI = Nothing
            mvarIsKPITrend = False
            mvarIsKPIStatus = False
            If MyCube Is Nothing Then
                Exit Sub
            End If
            If MyCube.ServerType = OlapServerType.MSOLAPServer_2000 Then
                Exit Sub
            End If
            ' Only KPIs_Later is checked here; if KPIs is Nothing when a later pass runs, the loop
            ' throws, the Catch ends the search and the cleared state is kept.
            If MyCube.KPIs_Later Is Nothing Then
                Exit Sub
            End If
            If MyCube.KPIs_Later.Count <= 0 Then
                Exit Sub
            End If
            If MeasureName = "" Then
                Exit Sub
            End If
            For Each MyKPI As Server.KPI In MyCube.KPIs_Later
                If MyKPI.TrendExpression.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPITrend = True
                    Exit Sub
                End If
            Next
            ' From this pass on the search reads MyCube.KPIs, so trend-name and status matches
            ' come from that collection.
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.KPIMeasureNameTrend.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPITrend = True
                    Exit Sub
                End If
            Next


            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.StatusExpression.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPIStatus = True
                    Exit Sub
                End If
            Next
            For Each MyKPI As Server.KPI In MyCube.KPIs
                If MyKPI.KPIMeasureNameStatus.ToUpper.Equals(MeasureName.ToUpper) Then
                    mvarKPI = MyKPI
                    mvarIsKPIStatus = True
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both KPI flags can be set directly, but each ExtractKPIInfo call clears them first and then
    ''' sets at most one.
    ''' </summary>
    Public Property IsKPITrend() As Boolean
        Get
            Return mvarIsKPITrend
        End Get
        Set(ByVal value As Boolean)
            mvarIsKPITrend = value
        End Set
    End Property

    Public Property IsKPIStatus() As Boolean
        Get
            Return mvarIsKPIStatus
        End Get
        Set(ByVal value As Boolean)
            mvarIsKPIStatus = value
        End Set
    End Property
End Class
