' Models one row of a range analysis: the members that identify it and one value slot per shared
' measure. The measure list is passed in and shared. The per-row measure list is built lazily from
' it on first access, so measures must be in place before a row's measures are first read. The
' row's unique name and caption join its members' names and captions with a vertical bar.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangeRowStatic

#Region "   Class variables   "

    Private mvarRangeRowMembersStatic As RangeRowMembersStatic
    Private mvarRangeMeasuresStatic As RangeMeasuresStatic
    Private mvarRangeRowMeasuresStatic As RangeRowMeasuresStatic

#End Region

#Region "   Constructo   "

    Public Sub New(ByRef MyRangeMeasures As RangeMeasuresStatic)

        mvarRangeMeasuresStatic = MyRangeMeasures

    End Sub

#End Region

#Region "   Class properties   "

    Public ReadOnly Property RangeRowMeasuresStatic() As RangeRowMeasuresStatic
        Get
            ' Built only once, so measures added to the shared list later get no slot in this row.
            ' Each slot starts with CellValue Nothing, so its Value is 0.
            If mvarRangeRowMeasuresStatic Is Nothing Then
                mvarRangeRowMeasuresStatic = New RangeRowMeasuresStatic
                If mvarRangeMeasuresStatic.Count > 0 Then
                    For Each X As RangeMeasureStatic In mvarRangeMeasuresStatic
                        Dim MyRangeRowMeasureStatic As New RangeRowMeasureStatic(X.QueryMeasure)
                        mvarRangeRowMeasuresStatic.Add(MyRangeRowMeasureStatic)
                    Next
                End If
            End If

            Return mvarRangeRowMeasuresStatic
        End Get
    End Property

    Public ReadOnly Property RangeMeasuresStatic() As RangeMeasuresStatic
        Get
            Return mvarRangeMeasuresStatic
        End Get
    End Property

    Public ReadOnly Property RangeRowMembersStatic() As RangeRowMembersStatic
        Get
            If mvarRangeRowMembersStatic Is Nothing Then
                mvarRangeRowMembersStatic = New RangeRowMembersStatic
            End If
            Return mvarRangeRowMembersStatic
        End Get
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            Dim X As String = ""
            ' Example: members with unique names [A] and [B] give [A]|[B], and a row with no
            ' members gives an empty string. RangeRowsStatic uses this as the row's key.
            If Me.RangeRowMembersStatic.Count = 0 Then Return X
            For Each MyRangeRowMemberStatic As RangeRowMemberStatic In Me.RangeRowMembersStatic
                If X <> "" Then
                    X &= "|"
                End If
                X &= MyRangeRowMemberStatic.UniqueName
            Next
            Return X
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Dim X As String = ""
            If Me.RangeRowMembersStatic.Count = 0 Then Return X
            For Each MyRangeRowMemberStatic As RangeRowMemberStatic In Me.RangeRowMembersStatic
                If X <> "" Then
                    X &= "|"
                End If
                X &= MyRangeRowMemberStatic.Caption
            Next
            Return X
        End Get
    End Property

#End Region

End Class

End Namespace
