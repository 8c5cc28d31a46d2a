' Finds which query measure a results-grid cell belongs to, holds a first-pass flag, reports
' whether tables can be shown, and handles the menu commands that change how results are
' displayed. Each display handler saves the current mode as the previous one and sets the new
' mode. It clears grid formats when leaving the max/min view, redraws the grid through the
' matching Show routine, and then repaints exceptions if any are defined. The measure lookup
' depends on header cells holding Member objects as user data.
Imports C1.Win.C1FlexGrid

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ControlDrillThrough
  Inherits SuperHeaderControl

  ''' <summary>
  ''' Level name that marks a header Member as a measure; GetFastQueryMeasure compares each header
  ''' Member's LevelName with it.
  ''' </summary>
  Private TOKEN_MEASURES_COMPLETE_LEVEL_IN_BRACKETS As String

#Region "Used for Fast Converter (results become measures)"
  ''' <summary>
  ''' Returns Nothing when there are no measures, and returns the single measure without looking at
  ''' the grid when there is only one. Otherwise it searches the fixed header rows in the cell's
  ''' column first, then the fixed header columns in the cell's row. The first measures-level Member
  ''' whose UniqueName finds a QueryMeasure wins.
  ''' </summary>
  Private Function GetFastQueryMeasure(ByRef MyGridControl As C1FlexGrid, _
                                       ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure
    Dim ReturnQueryMeasure As QueryMeasure = Nothing

    Dim Member As Member

    If QueryMeasures Is Nothing Then Return ReturnQueryMeasure

    If QueryMeasures.Count <= 0 Then Return ReturnQueryMeasure

    If QueryMeasures.Count = 1 Then
      Return QueryMeasures.Item(0)
    End If

    With MyGridControl

      If .Rows.Fixed > 0 Then

        For i As Integer = 0 To .Rows.Fixed - 1

          ' TypeOf guards the DirectCast, so header cells with no user data or with other objects
          ' are skipped.
          If TypeOf .GetUserData(i, MyColumn) Is Member Then

            Member = DirectCast(.GetUserData(i, MyColumn), Member)

            If Member.LevelName = TOKEN_MEASURES_COMPLETE_LEVEL_IN_BRACKETS Then

              ReturnQueryMeasure = QueryMeasures.Item(Member.UniqueName)

              ' A Nothing lookup lets the scan go on to the next header cell instead of stopping.
              If Not (ReturnQueryMeasure Is Nothing) Then Return ReturnQueryMeasure
            End If
          End If
        Next
      End If

      If .Cols.Fixed > 0 Then

        For i As Integer = 0 To .Cols.Fixed - 1

          If TypeOf .GetUserData(MyRow, i) Is Member Then

            Member = DirectCast(.GetUserData(MyRow, i), Member)

            If Member.LevelName = TOKEN_MEASURES_COMPLETE_LEVEL_IN_BRACKETS Then

              ReturnQueryMeasure = QueryMeasures.Item(Member.UniqueName)

              If Not (ReturnQueryMeasure Is Nothing) Then Return ReturnQueryMeasure
            End If
          End If
        Next
      End If
    End With

    ' Reached only when no header Member matched a measure, so callers must handle Nothing.
    Return ReturnQueryMeasure

  End Function
#End Region

#Region "FirstPass"
  Private bFirstPass As Boolean
  ''' <summary>
  ''' Simple flag backed by bFirstPass.
  ''' </summary>
  Property FirstPass() As Boolean
    Get
      Return bFirstPass
    End Get
    Set(ByVal Input As Boolean)
      bFirstPass = Input
    End Set
  End Property
#End Region

#Region "Define when the color select drop down, table display arrows etc are enabled"
  ''' <summary>
  ''' The counts include fixed header rows and columns, so a grid with Rows.Count = 1, holding only
  ''' its header row, reports False.
  ''' </summary>
  Public ReadOnly Property IsTableDisplayEnabled() As Boolean
    Get
      ' We can't display any tables if there are no rows or columns
      If Not (GridQueryResults.Rows.Count > 1 AndAlso GridQueryResults.Cols.Count > 1) Then Return False

      ' otherwise tables can be displayed
      Return True
    End Get

  End Property

#End Region

#Region "Change results display mode"

#Region "Display Summaries"

    Public Overridable Sub OnMenuTableResultsDisplaySumsBottom(ByVal sender As System.Object, ByVal e As System.EventArgs)


        ' The previous mode must be saved before mvarResultsMode changes, so the MaxMin check
        ' below compares against the old mode.
        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.SummaryBottom
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            ' Switching out of the max/min view clears the cell formatting before the new view is
            ' drawn.
            Me.ClearFormats(GridQueryResults)
        End If
        Me.ShowSummaryBottomDataFast(GridQueryResults, Nothing)

        ' Exceptions are drawn last, so their formatting is applied over the freshly drawn values.
        If IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub

    Public Overridable Sub OnTableShowAsPercentSeries(ByVal sender As System.Object, ByVal e As System.EventArgs)


        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.PercentInSeries
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            Me.ClearFormats(GridQueryResults)
        End If
        Me.ShowPercentInSeriesDataFast(GridQueryResults, Nothing)

        If Me.IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub


    Public Overridable Sub OnTableShowAsAverage(ByVal sender As System.Object, ByVal e As System.EventArgs)

        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.Average
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            Me.ClearFormats(GridQueryResults)
        End If
        ' Marks the measure min/max as not yet calculated for the newly selected view.
        DidWeCalculateMeasureMinMax = False

        Me.ShowAverage(GridQueryResults, Nothing)

        If Me.IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub

    Public Overridable Sub OnTableShowAsRank(ByVal sender As System.Object, ByVal e As System.EventArgs)


        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.Rank
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            Me.ClearFormats(GridQueryResults)
        End If
        DidWeCalculateMeasureMinMax = False

        Me.ShowSummaryBottomDataFast(GridQueryResults, Nothing)

        If Me.IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub

    Public Overridable Sub OnTableShowAsMaxMin(ByVal sender As System.Object, ByVal e As System.EventArgs)


        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.MaxMin
        ' Here the check is true only when MaxMin is chosen while already in MaxMin, so formats
        ' are cleared before that view is drawn again.
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            Me.ClearFormats(GridQueryResults)
        End If
        DidWeCalculateMeasureMinMax = False

        ' Unlike the other Show routines, ShowMaxMin takes only the grid.
        Me.ShowMaxMin(GridQueryResults)

        If Me.IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub

    Public Overridable Sub OnTableShowAsNormal(ByVal sender As System.Object, ByVal e As System.EventArgs)


        mvarPreviousView = mvarResultsMode

        mvarResultsMode = GridResultsModeEnum.Normal
        If mvarPreviousView = GridResultsModeEnum.MaxMin Then
            Me.ClearFormats(GridQueryResults)
        End If
        DidWeCalculateMeasureMinMax = False

        Me.ShowNormal(GridQueryResults, Nothing)

        If Me.IsExceptionsDefined Then Me.DisplayFastExceptions(GridQueryResults, True)

    End Sub

#End Region


#End Region

End Class
End Namespace
