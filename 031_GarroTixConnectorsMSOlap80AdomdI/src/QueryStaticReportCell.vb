' Holds one data cell of a static report: its grid position, raw and formatted value, measure,
' null flag and the members that locate it, plus a tooltip text built from those members and the
' value. UpdateCellMembers stores the member collection and builds the tooltip, while
' UpdateCellTooltip builds the same text without storing the collection. Both build the text only
' while the tooltip is still empty, so the first call that gets past their guards fixes it, and
' later calls with other members or a changed value leave it as it is. Set CellValue and
' CellIsNull before that first call, since the value line is read from them.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Public Class QueryStaticReportCell

    Private mvarCellRow As Integer = 0 'local copy
    Private mvarCellColumn As Integer = 0 'local copy
    Private mvarCellCurrentRow As Integer = 0 'local copy
    Private mvarCellCurrentColumn As Integer = 0 'local copy
    Private mvarCellIndex As Integer = 0 'local copy
    Private mvarCellFormattedValue As String = ""
    Private mvarCellValue As Double = 0
    Private mvarCellMeasure As String = ""
    Private mvarCellMeasureCaption As String = ""
    Private mvarCellIsNull As Boolean = False
    ''' <summary>
    ''' Starts as Nothing and is set only by UpdateCellMembers. Clone copies the reference, so a
    ''' cell and its clones share one collection.
    ''' </summary>
    Private mvarCellMembers As QueryStaticReportMembers = Nothing

    ''' <summary>
    ''' Read-only to callers and filled once by UpdateCellMembers or UpdateCellTooltip, since both
    ''' return early while it is non-empty. Clone copies it, so a clone that already has a tooltip
    ''' never rebuilds it.
    ''' </summary>
    Private mvarShortTooltip As String = "" 'local copy
    Private mvarVisible As Boolean 'local copy

    ''' <summary>
    ''' Copies field by field. Numbers and strings are copied, but the members collection is the
    ''' same reference, so ClearCellmembers on either cell empties it for both.
    ''' </summary>
    Public Function Clone() As QueryStaticReportCell
        Dim TargetQueryStaticReportCell As New QueryStaticReportCell
        TargetQueryStaticReportCell.mvarCellRow = Me.mvarCellRow
        TargetQueryStaticReportCell.mvarCellColumn = Me.mvarCellColumn
        TargetQueryStaticReportCell.mvarCellIndex = Me.mvarCellIndex
        TargetQueryStaticReportCell.mvarCellFormattedValue = Me.mvarCellFormattedValue
        TargetQueryStaticReportCell.mvarCellValue = Me.mvarCellValue
        TargetQueryStaticReportCell.mvarCellMeasure = Me.mvarCellMeasure
        TargetQueryStaticReportCell.mvarCellMeasureCaption = Me.mvarCellMeasureCaption
        TargetQueryStaticReportCell.mvarCellIsNull = Me.mvarCellIsNull
        TargetQueryStaticReportCell.mvarCellMembers = Me.mvarCellMembers

        TargetQueryStaticReportCell.mvarShortTooltip = Me.mvarShortTooltip
        TargetQueryStaticReportCell.mvarCellCurrentRow = Me.mvarCellCurrentRow
        TargetQueryStaticReportCell.mvarCellCurrentColumn = Me.mvarCellCurrentColumn
        TargetQueryStaticReportCell.mvarVisible = Me.mvarVisible

        Return TargetQueryStaticReportCell
    End Function

    Public Property Visible() As Boolean
        Get
            Visible = mvarVisible
        End Get
        Set(ByVal value As Boolean)
            mvarVisible = value
        End Set
    End Property

    Public Property CellRow() As Integer
        Get
            CellRow = mvarCellRow
        End Get
        Set(ByVal value As Integer)
            mvarCellRow = value
        End Set
    End Property

    Public Property CellColumn() As Integer
        Get
            CellColumn = mvarCellColumn
        End Get
        Set(ByVal value As Integer)
            mvarCellColumn = value
        End Set
    End Property

    Public Property CellCurrentRow() As Integer
        Get
            CellCurrentRow = mvarCellCurrentRow
        End Get
        Set(ByVal value As Integer)
            mvarCellCurrentRow = value
        End Set
    End Property

    Public Property CellCurrentColumn() As Integer
        Get
            CellCurrentColumn = mvarCellCurrentColumn
        End Get
        Set(ByVal value As Integer)
            mvarCellCurrentColumn = value
        End Set
    End Property

    Public Property CellIndex() As Integer
        Get
            CellIndex = mvarCellIndex
        End Get
        Set(ByVal value As Integer)
            mvarCellIndex = value
        End Set
    End Property

    Public Property CellFormattedValue() As String
        Get
            CellFormattedValue = mvarCellFormattedValue
        End Get
        Set(ByVal value As String)
            mvarCellFormattedValue = value
        End Set
    End Property

    Public Property CellValue() As Double
        Get
            CellValue = mvarCellValue
        End Get
        Set(ByVal value As Double)
            mvarCellValue = value
        End Set
    End Property

    Public Property CellMeasure() As String
        Get
            CellMeasure = mvarCellMeasure
        End Get
        Set(ByVal value As String)
            mvarCellMeasure = value
        End Set
    End Property

    Public Property CellMeasureCaption() As String
        Get
            CellMeasureCaption = mvarCellMeasureCaption
        End Get
        Set(ByVal value As String)
            mvarCellMeasureCaption = value
        End Set
    End Property

    Public Property CellIsNull() As Boolean
        Get
            CellIsNull = mvarCellIsNull
        End Get
        Set(ByVal value As Boolean)
            mvarCellIsNull = value
        End Set
    End Property
    Public ReadOnly Property CellMembers() As QueryStaticReportMembers
        Get
            Return mvarCellMembers
        End Get
    End Property

    Public ReadOnly Property ShortTooltip() As String
        Get
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Empties the stored collection in place instead of dropping it, so the clear is seen by every
    ''' cell and caller holding that collection. Does nothing when no collection was stored.
    ''' </summary>
    Public Sub ClearCellmembers()
        If (Not (mvarCellMembers Is Nothing)) Then
            mvarCellMembers.Clear()
        End If
    End Sub

    Public Sub UpdateCellMembers(ByRef MyCellMembers As QueryStaticReportMembers)
        Dim CurrentQueryStaticReportMember As QueryStaticReportMember
        Dim CurrentRowsHeading As String = ""
        Dim CurrentColumnsHeading As String = ""

        ' Stored before the guards below, so the collection is kept even when no tooltip is built.
        ' Passing Nothing replaces a stored collection with Nothing.
        mvarCellMembers = MyCellMembers

        If (mvarCellMembers Is Nothing) Then Exit Sub
        If (mvarCellMembers.Count <= 0) Then Exit Sub
        ' Run-once guard: a non-empty tooltip ends the call here.
        If (Not (mvarShortTooltip = "")) Then Exit Sub

        For i As Integer = 0 To mvarCellMembers.Count - 1
            CurrentQueryStaticReportMember = mvarCellMembers(i)

            ' Captions are joined per axis, each followed by '|', and members on any other axis
            ' are skipped. Example: row members 2020 and Q1 give '2020|Q1|', and a column member
            ' Sales gives 'Sales|'.
            Select Case CurrentQueryStaticReportMember.TableAxisIndex
                Case TableAxisIndexEnum.heMyTableAxisRows
                    CurrentRowsHeading = CurrentRowsHeading & CurrentQueryStaticReportMember.MemberCaption & "|"
                Case TableAxisIndexEnum.heMyTableAxisCols
                    CurrentColumnsHeading = CurrentColumnsHeading & CurrentQueryStaticReportMember.MemberCaption & "|"
            End Select
        Next
        If (Not (CurrentRowsHeading = "")) Then
            ' Drops the trailing '|', and then each remaining '|' becomes a line break plus 12
            ' spaces of indent. Example: '2020|Q1|' ends as 'Rows : 2020', a break, 12 spaces,
            ' 'Q1' and a closing break. A '|' inside a caption is split the same way.
            CurrentRowsHeading = Left(CurrentRowsHeading, CurrentRowsHeading.Length - 1)
            CurrentRowsHeading = "Rows : " & CurrentRowsHeading
            CurrentRowsHeading = Replace(CurrentRowsHeading, "|", vbCrLf & Space(12))
            mvarShortTooltip = mvarShortTooltip & CurrentRowsHeading & vbCrLf
        End If
        If (Not (CurrentColumnsHeading = "")) Then
            CurrentColumnsHeading = Left(CurrentColumnsHeading, CurrentColumnsHeading.Length - 1)
            CurrentColumnsHeading = "Cols : " & CurrentColumnsHeading
            CurrentColumnsHeading = Replace(CurrentColumnsHeading, "|", vbCrLf & Space(12))
            mvarShortTooltip = mvarShortTooltip & CurrentColumnsHeading & vbCrLf
        End If

        ' A null cell gets 'Value : ' with nothing after it, and a non-null value that
        ' CommonRoutines.IsNumericVariant rejects gets no value line at all.
        If (Not (CellIsNull)) Then
            If (CommonRoutines.IsNumericVariant(CellValue)) Then
                ' Clamped for display: anything below -1E308 shows 'Value : 0', and anything above
                ' 1E308, including positive infinity, shows 1E308 itself. Other values use the 'n'
                ' format of the current culture, so 1234.5 shows as 1,234.50 under an English
                ' culture.
                If (CellValue < -1 * 10 ^ 308) Then
                    mvarShortTooltip = mvarShortTooltip & "Value : 0"
                ElseIf (CellValue > 10 ^ 308) Then
                    mvarShortTooltip = mvarShortTooltip & "Value : " & CDbl(10 ^ 308).ToString("n")
                Else
                    mvarShortTooltip = mvarShortTooltip & "Value : " & CellValue.ToString("n")
                End If
            End If
        Else
            mvarShortTooltip = mvarShortTooltip & "Value : "
        End If
    End Sub
    ''' <summary>
    ''' Builds the same text as UpdateCellMembers from the given collection but does not store it,
    ''' so CellMembers is unchanged. The same run-once guard and value rules apply.
    ''' </summary>
    Public Sub UpdateCellTooltip(ByRef MyCellMembers As QueryStaticReportMembers)
        Dim CurrentQueryStaticReportMember As QueryStaticReportMember
        Dim CurrentRowsHeading As String = ""
        Dim CurrentColumnsHeading As String = ""

        ' Nothing or an empty collection leaves the tooltip empty, so a later call can still build
        ' it.
        If (MyCellMembers Is Nothing) Then Exit Sub
        If (MyCellMembers.Count <= 0) Then Exit Sub
        If (Not (mvarShortTooltip = "")) Then Exit Sub

        For i As Integer = 0 To MyCellMembers.Count - 1
            CurrentQueryStaticReportMember = MyCellMembers(i)

            Select Case CurrentQueryStaticReportMember.TableAxisIndex
                Case TableAxisIndexEnum.heMyTableAxisRows
                    CurrentRowsHeading = CurrentRowsHeading & CurrentQueryStaticReportMember.MemberCaption & "|"
                Case TableAxisIndexEnum.heMyTableAxisCols
                    CurrentColumnsHeading = CurrentColumnsHeading & CurrentQueryStaticReportMember.MemberCaption & "|"
            End Select
        Next
        If (Not (CurrentRowsHeading = "")) Then
            CurrentRowsHeading = Left(CurrentRowsHeading, CurrentRowsHeading.Length - 1)
            CurrentRowsHeading = "Rows : " & CurrentRowsHeading
            CurrentRowsHeading = Replace(CurrentRowsHeading, "|", vbCrLf & Space(12))
            mvarShortTooltip = mvarShortTooltip & CurrentRowsHeading & vbCrLf
        End If
        If (Not (CurrentColumnsHeading = "")) Then
            CurrentColumnsHeading = Left(CurrentColumnsHeading, CurrentColumnsHeading.Length - 1)
            CurrentColumnsHeading = "Cols : " & CurrentColumnsHeading
            CurrentColumnsHeading = Replace(CurrentColumnsHeading, "|", vbCrLf & Space(12))
            mvarShortTooltip = mvarShortTooltip & CurrentColumnsHeading & vbCrLf
        End If

        If (Not (CellIsNull)) Then
            If (CommonRoutines.IsNumericVariant(CellValue)) Then
                If (CellValue < -1 * 10 ^ 308) Then
                    mvarShortTooltip = mvarShortTooltip & "Value : 0"
                ElseIf (CellValue > 10 ^ 308) Then
                    mvarShortTooltip = mvarShortTooltip & "Value : " & CDbl(10 ^ 308).ToString("n")
                Else
                    mvarShortTooltip = mvarShortTooltip & "Value : " & CellValue.ToString("n")
                End If
            End If
        Else
            mvarShortTooltip = mvarShortTooltip & "Value : "
        End If
    End Sub

End Class
