' Represents one row of a range analysis: the dimension members that identify it and the values
' the shared measure list takes for it. The measure values are created on first access, one for
' each measure known at that moment. The row's key and caption are built by joining its members in
' list order.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeRow
        Private mvarRangeRowMembers As RangeRowMembers
        Private mvarRangeMeasures As RangeMeasures
        Private mvarRangeRowMeasures As RangeRowMeasures

        ''' <summary>
        ''' Keeps the measure list it is given rather than copying it, so rows built from the same
        ''' list share it.
        ''' </summary>
        Public Sub New(ByRef MyRangeMeasures As RangeMeasures)
            Me.mvarRangeMeasures = MyRangeMeasures
        End Sub

        ''' <summary>
        ''' Built once on first read, so measures added to RangeMeasures afterwards get no entry
        ''' here. Each entry starts with no cell value, so its Value reads 0 until a caller sets
        ''' CellValue.
        ''' </summary>
        Public ReadOnly Property RangeRowMeasures() As RangeRowMeasures
            Get
                If Me.mvarRangeRowMeasures Is Nothing Then
                    Me.mvarRangeRowMeasures = New RangeRowMeasures
                    If Me.mvarRangeMeasures.Count > 0 Then
                        Dim myRangeMeasure As RangeMeasure
                        Dim myRangeRowMeasure As RangeRowMeasure
                        For Each myRangeMeasure In Me.mvarRangeMeasures
                            myRangeRowMeasure = New RangeRowMeasure(myRangeMeasure.QueryMeasure)
                            Me.mvarRangeRowMeasures.Add(myRangeRowMeasure)
                        Next

                    End If
                End If
                Return Me.mvarRangeRowMeasures
            End Get
        End Property

        Public ReadOnly Property RangeMeasures() As RangeMeasures
            Get
                Return Me.mvarRangeMeasures
            End Get
        End Property

        Public ReadOnly Property RangeRowMembers() As RangeRowMembers
            Get
                If Me.mvarRangeRowMembers Is Nothing Then
                    Me.mvarRangeRowMembers = New RangeRowMembers
                End If
                Return Me.mvarRangeRowMembers
            End Get
        End Property

        ''' <summary>
        ''' Joins member unique names with a bar, so members A and B give A|B. A separator is added
        ''' only once the text built so far is non-empty, and a row without members yields an empty
        ''' string.
        ''' </summary>
        Public ReadOnly Property UniqueName() As String
            Get
                Dim myKey As String = ""
                If Me.RangeRowMembers.Count = 0 Then
                    Return myKey
                End If
                Dim myRangeRowMember As RangeRowMember
                For Each myRangeRowMember In Me.RangeRowMembers
                    If myKey <> "" Then
                        myKey &= "|"
                    End If
                    myKey &= myRangeRowMember.UniqueName
                Next
                Return myKey
            End Get
        End Property
        ''' <summary>
        ''' Built the same way from member captions, in the same order as UniqueName.
        ''' </summary>
        Public ReadOnly Property Caption() As String
            Get
                Dim myCaption As String = ""
                If Me.RangeRowMembers.Count = 0 Then
                    Return myCaption
                End If
                Dim myRangeRowMember As RangeRowMember
                For Each myRangeRowMember In Me.RangeRowMembers
                    If myCaption <> "" Then
                        myCaption &= "|"
                    End If
                    myCaption &= myRangeRowMember.Caption
                Next
                Return myCaption
            End Get
        End Property
    End Class



End Namespace
