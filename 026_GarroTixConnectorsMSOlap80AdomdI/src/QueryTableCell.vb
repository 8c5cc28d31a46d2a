' Holds one cell of a query result table: its position in the original cellset, its raw and
' formatted values, a rank and numeric flag, server-supplied colors and format, and the members
' that place it on the row and column axes. The owning QueryResult and QueryMeasure are passed to
' the constructor and kept by reference. The QueryResult's display mode decides whether captions
' and the tooltip list any members. Members arrive afterwards through UpdateCellMembers, and
' CellMembers exposes whichever set was given, preferring the untyped one. ShortTooltip is built
' lazily and cached, so it should be read only after values, members and any error text are set.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Public Class QueryTableCell
    Inherits BaseObject
    Implements IDisposable

    Private mvarCellIndex As Integer
    Private mvarCellRowOriginal As Integer
    Private mvarCellColumnOriginal As Integer
    Private mvarValueOriginal As Object
    Private mvarFormattedValueOriginal As String
    Private mvarCellRank As Integer
    Private mvarIsNumericCell As Boolean
    Private mvarQueryResult As QueryResult
    ''' <summary>
    ''' Untyped member collection set by the Object overload of UpdateCellMembers; CellMembers
    ''' returns it ahead of mvarTableParserMembers.
    ''' </summary>
    Private mvarCellMembers As Object
    ''' <summary>
    ''' Parser members tagged with their table axis; RowCaption, ColumnCaption and ShortTooltip take
    ''' their captions from here.
    ''' </summary>
    Private mvarTableParserMembers As QueryTableParserMembers

    Private mvarQueryMeasure As QueryMeasure
    Private mvarValuePercentInSet As Double
    Private mvarServerForeColor As System.Drawing.Color
    Private mvarServerBackColor As System.Drawing.Color
    ''' <summary>
    ''' Boolean companions of the server color and format fields, exposed as they are through the
    ''' DaLiIma properties; all start False.
    ''' </summary>
    Private mvarDaLiImaServerForeColor As Boolean = False
    Private mvarDaLiImaServerBackColor As Boolean = False
    Private mvarServerFormatPerSingleCell As String = ""
    Private mvarDaLiImaServerFormatSingleCell As Boolean = False
    Private mvarErrorDescription As String = ""

#Region " Public Properties Functions "
    ''' <summary>
    ''' Builds a new cell on the same QueryResult and QueryMeasure and copies position, values,
    ''' numeric flag and rank. Colors, server format, percent, error text and the untyped members
    ''' stay at their defaults. Parser members are copied only when MyInculdeParserMember is True,
    ''' and then by reference, so the clone and this cell share one collection, which Dispose on
    ''' either one clears.
    ''' </summary>
    Public Function Clone(Optional ByVal MyInculdeParserMember As Boolean = False) As QueryTableCell
        Dim bRet As New QueryTableCell(mvarQueryResult, mvarQueryMeasure)

        bRet.mvarCellIndex = mvarCellIndex
        bRet.mvarCellRowOriginal = mvarCellRowOriginal
        bRet.mvarCellColumnOriginal = mvarCellColumnOriginal
        If mvarValueOriginal Is Nothing = False Then bRet.mvarValueOriginal = mvarValueOriginal
        bRet.mvarFormattedValueOriginal = mvarFormattedValueOriginal
        bRet.IsNumericCell = mvarIsNumericCell
        bRet.mvarCellRank = mvarCellRank
        If MyInculdeParserMember = True Then
            bRet.mvarTableParserMembers = mvarTableParserMembers
        End If

        Return bRet
    End Function
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryTableCell
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name()
        End Get
    End Property
    Public Property IsNumericCell() As Boolean
        Get
            Return mvarIsNumericCell
        End Get
        Set(ByVal value As Boolean)
            mvarIsNumericCell = value
        End Set
    End Property
    Public Property CellRank() As Integer
        Get
            Return mvarCellRank
        End Get
        Set(ByVal value As Integer)
            mvarCellRank = value
        End Set
    End Property


    Public Property DaLiImaServerFormatSingleCell() As Boolean
        Get
            Return mvarDaLiImaServerFormatSingleCell
        End Get
        Set(ByVal value As Boolean)
            mvarDaLiImaServerFormatSingleCell = value
        End Set
    End Property
    Public Property DaLiImaServerBackColor() As Boolean
        Get
            Return mvarDaLiImaServerBackColor
        End Get
        Set(ByVal value As Boolean)
            mvarDaLiImaServerBackColor = value
        End Set
    End Property

    Public Property DaLiImaServerForeColor() As Boolean
        Get
            Return mvarDaLiImaServerForeColor
        End Get
        Set(ByVal value As Boolean)
            mvarDaLiImaServerForeColor = value
        End Set
    End Property


    Public Property ServerBackColor() As System.Drawing.Color
        Get
            Return mvarServerBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mvarServerBackColor = value
        End Set
    End Property
    Public Property ServerForeColor() As System.Drawing.Color
        Get
            Return mvarServerForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mvarServerForeColor = value
        End Set
    End Property

    Public Property ServerFormatPerSingleCell() As String
        Get
            Return mvarServerFormatPerSingleCell
        End Get
        Set(ByVal value As String)
            mvarServerFormatPerSingleCell = value
        End Set
    End Property
    Public Property PercentInSet() As Double
        Get
            Return mvarValuePercentInSet
        End Get
        Set(ByVal value As Double)
            mvarValuePercentInSet = value
        End Set
    End Property

    Public Property CellColumnOriginal() As Integer
        Get
            Return mvarCellColumnOriginal
        End Get
        Set(ByVal value As Integer)
            mvarCellColumnOriginal = value
        End Set
    End Property
    Public Property CellIndex() As Integer
        Get
            Return mvarCellIndex
        End Get
        Set(ByVal value As Integer)
            mvarCellIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Gives an empty string rather than Nothing when the cell has no measure, so callers can
    ''' compare or concatenate without a null check.
    ''' </summary>
    Public ReadOnly Property CellMeasure() As String
        Get
            If mvarQueryMeasure Is Nothing = True Then
                Return String.Empty
            Else
                Return mvarQueryMeasure.MeasureName
            End If
        End Get
    End Property
    Public ReadOnly Property CellMeasureCaption() As String
        Get
            If mvarQueryMeasure Is Nothing = True Then
                Return String.Empty
            Else
                Return mvarQueryMeasure.MeasureCaption
            End If
        End Get
    End Property
    Public Property CellRowOriginal() As Integer
        Get
            Return mvarCellRowOriginal
        End Get
        Set(ByVal value As Integer)
            mvarCellRowOriginal = value
        End Set
    End Property
    Public Property FormattedValueOriginal() As String
        Get
            Return mvarFormattedValueOriginal
        End Get
        Set(ByVal value As String)
            ' Null and empty input both store "".
            If String.IsNullOrEmpty(value) = True Then
                mvarFormattedValueOriginal = ""
            Else
                mvarFormattedValueOriginal = value
            End If
        End Set
    End Property
    Public Property ValueOriginal() As Object
        Get
            Return mvarValueOriginal
        End Get
        Set(ByVal value As Object)
            ' Database nulls from the cellset are stored as Nothing, so consumers test for one
            ' empty marker instead of two.
            If IsDBNull(value) = True Then
                mvarValueOriginal = Nothing
            Else
                mvarValueOriginal = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the Object-overload members when set, otherwise the parser members, otherwise
    ''' Nothing. TableCell passes this result to its ExtractTableMembers.
    ''' </summary>
    Public ReadOnly Property CellMembers() As Object
        Get
            If mvarCellMembers Is Nothing = False Then
                Return mvarCellMembers
            Else
                If mvarTableParserMembers Is Nothing = False Then
                    Return mvarTableParserMembers
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property
    Private ReadOnly Property QueryResult() As QueryResult
        Get
            Return Me.mvarQueryResult
        End Get
    End Property
    Public ReadOnly Property QueryMeasure() As QueryMeasure
        Get
            Return Me.mvarQueryMeasure
        End Get
    End Property
    Public ReadOnly Property TableParserMembers() As QueryTableParserMembers
        Get
            Return mvarTableParserMembers
        End Get
    End Property

    ''' <summary>
    ''' In Full display mode, joins the captions of Row-axis parser members with "|" in collection
    ''' order; any other mode, or no members, gives "". For members Row A, Column X, Row B the
    ''' result is "A|B". DisplayMode is read first, so the cell needs a QueryResult from the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property RowCaption() As String
        Get
            Dim sRow As String = ""
            Dim sCol As String = ""

            If Me.mvarQueryResult.DisplayMode = DisplayModeEnum.Full Then
                If mvarTableParserMembers Is Nothing = False AndAlso mvarTableParserMembers.Count > 0 Then
                    For i As Integer = 0 To mvarTableParserMembers.Count - 1
                        Select Case DirectCast(mvarTableParserMembers(i), QueryTableParserMember).TableAxisIndex
                            Case TableAxisIndexEnum.Column
                                If sCol <> "" Then sCol &= "|"
                                sCol &= mvarTableParserMembers(i).Caption
                            Case TableAxisIndexEnum.Row
                                If sRow <> "" Then sRow &= "|"
                                sRow &= mvarTableParserMembers(i).Caption
                        End Select
                    Next
                End If
            End If

            Return sRow
        End Get
    End Property

    ''' <summary>
    ''' Same walk as RowCaption but returns the Column-axis captions; for Row A, Column X, Row B it
    ''' gives "X".
    ''' </summary>
    Public ReadOnly Property ColumnCaption() As String
        Get
            Dim sRow As String = ""
            Dim sCol As String = ""

            If Me.mvarQueryResult.DisplayMode = DisplayModeEnum.Full Then
                If mvarTableParserMembers Is Nothing = False AndAlso mvarTableParserMembers.Count > 0 Then
                    For i As Integer = 0 To mvarTableParserMembers.Count - 1
                        Select Case DirectCast(mvarTableParserMembers(i), QueryTableParserMember).TableAxisIndex
                            Case TableAxisIndexEnum.Column
                                If sCol <> "" Then sCol &= "|"
                                sCol &= mvarTableParserMembers(i).Caption
                            Case TableAxisIndexEnum.Row
                                If sRow <> "" Then sRow &= "|"
                                sRow &= mvarTableParserMembers(i).Caption
                        End Select
                    Next
                End If
            End If

            Return sCol
        End Get
    End Property
    Public Property ErrorDescription() As String
        Get
            Return mvarErrorDescription
        End Get
        Set(ByVal value As String)
            mvarErrorDescription = value
        End Set
    End Property
#End Region

#Region " Public Methods Tooltip "
    ''' <summary>
    ''' Builds the text only while the base class's mvarShortTooltip is empty and caches it there.
    ''' Later reads return the cached text even if values, members or error text have changed since.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Dim sRow As String = ""
            Dim sCol As String = ""

            If mvarShortTooltip = "" Then
                If Me.mvarQueryResult.DisplayMode = DisplayModeEnum.Full Then
                    If mvarTableParserMembers Is Nothing = False AndAlso mvarTableParserMembers.Count > 0 Then
                        For Each mbr As QueryTableParserMember In mvarTableParserMembers
                            Select Case mbr.TableAxisIndex
                                Case TableAxisIndexEnum.Column
                                    ' Each caption gets a trailing "|", which is trimmed below.
                                    sCol &= mbr.Caption & "|"
                                Case TableAxisIndexEnum.Row
                                    sRow &= mbr.Caption & "|"
                            End Select
                        Next

                        If sRow <> "" Then
                            ' Drops the last "|", adds the label, then turns each remaining
                            ' separator into a line break plus 12 spaces, so each later caption
                            ' goes on its own indented line. For Row members A and B this gives
                            ' "Rows  : A", then a line of 12 spaces followed by "B".
                            sRow = Left(sRow, sRow.Length - 1)
                            sRow = "Rows  : " & sRow
                            sRow = Replace(sRow, "|", vbCrLf & Space(12))
                            mvarShortTooltip &= sRow & vbCrLf
                        End If


                        If sCol <> "" Then
                            sCol = Left(sCol, sCol.Length - 1)
                            sCol = "Cols    : " & sCol
                            sCol = Replace(sCol, "|", vbCrLf & Space(12))
                            mvarShortTooltip &= sCol & vbCrLf
                        End If

                    End If
                End If

                ' When error text is present, the value line is left out: the tooltip ends with a
                ' line break and the error, and is returned at once.
                If ErrorDescription <> "" Then
                    mvarShortTooltip &= vbCrLf & ErrorDescription
                    Return mvarShortTooltip
                End If

                ' Numeric values are clamped before "n" formatting, which groups digits. Below
                ' -1.0E+308 the text is "Value : 0", and above 1.0E+308 it is 1.0E+308 itself. A
                ' Nothing value converts to 0 under CDbl.
                If IsNumericCell = True Then
                    If CDbl(ValueOriginal) < -1.0E+308 Then
                        mvarShortTooltip &= "Value : 0"
                    ElseIf CDbl(ValueOriginal) > 1.0E+308 Then
                        mvarShortTooltip &= "Value  : " & CDbl(1.0E+308).ToString("n")
                    Else
                        mvarShortTooltip &= "Value  : " & CDbl(ValueOriginal).ToString("n")
                    End If

                Else
                    ' Non-numeric cells show the formatted string exactly as stored.
                    mvarShortTooltip &= "Value  : " & FormattedValueOriginal
                End If

            End If
            Return mvarShortTooltip
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Reads the VALUE property of an ADOMD.NET Cell. Any exception yields the string "#ERR"
    ''' instead of propagating.
    ''' </summary>
    Private Function GetCellOriginalValue(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell) As Object
        Try

            Return MyCell.CellProperties("VALUE").Value

        Catch ex As Exception
            Return "#ERR"
        End Try
    End Function
    ''' <summary>
    ''' Same as above for FORMATTED_VALUE, with the same "#ERR" fallback.
    ''' </summary>
    Private Function GetCellFormattedOriginalValue(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell) As Object
        Try
            Return MyCell.CellProperties("FORMATTED_VALUE").Value
        Catch ex As Exception
            Return "#ERR"
        End Try
    End Function
    ''' <summary>
    ''' Stores an untyped member collection, which CellMembers returns ahead of the parser members.
    ''' An argument statically typed QueryTableParserMembers binds to the overload below instead.
    ''' </summary>
    Public Sub UpdateCellMembers(ByRef MyCellMembers As Object)
        mvarCellMembers = MyCellMembers
    End Sub
    ''' <summary>
    ''' Replaces the parser members used for captions and the tooltip; the collection is kept by
    ''' reference, not copied.
    ''' </summary>
    Public Sub UpdateCellMembers(ByRef MyTableParserMembers As QueryTableParserMembers)
        mvarTableParserMembers = MyTableParserMembers
    End Sub


#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Releases references once, with disposedValue guarding repeated calls. Base-class ID and
        ' tooltip fields are reset too. The parser members collection is cleared before being
        ' dropped, which also empties it for clones made with MyInculdeParserMember and any other
        ' holder of that reference.
        If Not Me.disposedValue Then
            If disposing Then
                If mvarObjectID Is Nothing = False Then mvarObjectID = Nothing
                If mvarShortTooltip Is Nothing = False Then mvarShortTooltip = Nothing
                If mvarLongTooltip Is Nothing = False Then mvarLongTooltip = Nothing

                If mvarValueOriginal Is Nothing = False Then mvarValueOriginal = Nothing
                If mvarFormattedValueOriginal Is Nothing = False Then mvarFormattedValueOriginal = Nothing

                If mvarCellMembers Is Nothing = False Then mvarCellMembers = Nothing
                If mvarTableParserMembers Is Nothing = False Then
                    mvarTableParserMembers.Clear()
                    mvarTableParserMembers = Nothing
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' Dispose(True) has already released everything, so the runtime is told no finalizer work
        ' remains.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


    '*****************************************************************************************
    '* OLD
    '*****************************************************************************************
#Region " OLD Public Methods "
#Region "  Public Properties layers "
    ''' <summary>
    ''' Keeps the result and measure by reference and zeroes the rest; FormattedValueOriginal starts
    ''' as "" while ValueOriginal starts as Nothing. RowCaption, ColumnCaption and ShortTooltip
    ''' require MyQueryResult to be non-null.
    ''' </summary>
    Public Sub New(ByRef MyQueryResult As QueryResult, ByRef MyQueryMeasure As QueryMeasure)
        mvarQueryResult = MyQueryResult
        mvarQueryMeasure = MyQueryMeasure
        mvarCellIndex = 0
        mvarCellRowOriginal = 0
        mvarCellColumnOriginal = 0
        mvarValueOriginal = Nothing
        mvarFormattedValueOriginal = ""
        mvarCellRank = 0
        mvarCellMembers = Nothing
        mvarTableParserMembers = Nothing
        mvarIsNumericCell = False
    End Sub
#End Region

#End Region

End Class
