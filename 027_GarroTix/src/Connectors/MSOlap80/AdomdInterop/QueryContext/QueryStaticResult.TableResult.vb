' Stores the grid-result settings behind the ITableResult members in plain backing fields, so each
' property returns exactly what was last assigned, with no checks or side effects. The display
' time is the exception: it can be overwritten or added to, so the order of calls decides its
' value.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' ITableResult state kept as QueryTableResult keeps it: the same stored values, kept the
    ''' same way.
    ''' </summary>
    Partial Public Class QueryStaticResult

        ''' <summary>
        ''' Until a setter runs, the fields hold language defaults: the enum's zero value, False, 0
        ''' and 0.0.
        ''' </summary>
        Private mvarResultModePrevious As GridResultsModeEnum
        Private bSkipNormalView As Boolean
        ''' <summary>
        ''' No range is enforced here, so negative or oversized counts are stored as given.
        ''' </summary>
        Private mvarDataRowsInserted As Integer
        Private mvarDataColsInserted As Integer
        Private bImaLiCellProperties As Boolean
        Private mvarIsPivotMode As Boolean
        ''' <summary>
        ''' This is a running total in whatever unit callers pass, and it is written by the two
        ''' DisplayTime methods below.
        ''' </summary>
        Private mvarQueryDisplayTime As Double

        Public Property ResultModePrevious() As GridResultsModeEnum Implements ITableResult.ResultModePrevious
            Get
                Return mvarResultModePrevious
            End Get
            Set(ByVal Value As GridResultsModeEnum)
                mvarResultModePrevious = Value
            End Set
        End Property

        Public Property SkipNormalView() As Boolean Implements ITableResult.SkipNormalView
            Get
                Return bSkipNormalView
            End Get
            Set(ByVal Value As Boolean)
                bSkipNormalView = Value
            End Set
        End Property

        Public Property DataRowsInserted() As Integer Implements ITableResult.DataRowsInserted
            Get
                Return mvarDataRowsInserted
            End Get
            Set(ByVal Value As Integer)
                mvarDataRowsInserted = Value
            End Set
        End Property

        Public Property DataColsInserted() As Integer Implements ITableResult.DataColsInserted
            Get
                Return mvarDataColsInserted
            End Get
            Set(ByVal Value As Integer)
                mvarDataColsInserted = Value
            End Set
        End Property

        Public Property ImaLiCellProperties() As Boolean Implements ITableResult.ImaLiCellProperties
            Get
                Return bImaLiCellProperties
            End Get
            Set(ByVal Value As Boolean)
                bImaLiCellProperties = Value
            End Set
        End Property

        Public Property IsPivotMode() As Boolean Implements ITableResult.IsPivotMode
            Get
                Return mvarIsPivotMode
            End Get
            Set(ByVal Value As Boolean)
                mvarIsPivotMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Adds to the stored total and keeps anything set earlier. For example, SetValue(1.5) then
        ''' AddValue(0.25) leaves 1.75, and further calls keep adding.
        ''' </summary>
        Public Sub DisplayTime_AddValue(ByVal QueryDisplayTime As Double) Implements ITableResult.DisplayTime_AddValue
            mvarQueryDisplayTime += QueryDisplayTime
        End Sub

        ''' <summary>
        ''' Replaces the total outright and drops earlier additions, so calling it with 0 before a
        ''' series of AddValue calls starts a fresh sum.
        ''' </summary>
        Public Sub DisplayTime_SetValue(ByVal QueryDisplayTime As Double) Implements ITableResult.DisplayTime_SetValue
            mvarQueryDisplayTime = QueryDisplayTime
        End Sub

    End Class

End Namespace
