' Derives grid layout figures for a QueryResult from its ADOMD cellset. Axis 0 becomes the column
' axis, axis 1 becomes the row axis, and the filter axis is kept alongside them. Each Prepare
' routine validates the cellset in the same way. It then sets the data column and row counts and
' the fixed header rows and columns that frame the data. PreparePartialGridInfo is the overridable
' entry point: for Excel test results it hands off to the Excel routine, which in turn hands off
' to the pivot routine when IsPivotTable is set. Validation failures and unexpected exceptions are
' stored in mvarLastError and reported through OnPropertyChanged rather than thrown.
#Region "Imports"

Imports Microsoft.AnalysisServices.AdomdClient


Imports GarroTix.Connectors.MSOlap80.ErrorInfo

#End Region

Partial Public Class QueryResult
  Inherits BaseObject
  Implements IQueryMeasures

#Region "Class Properties"

#End Region

#Region "Private variables"

#End Region

#Region "Protected Variables"


#End Region

#Region "Grid Preparation Methods"

  ''' <summary>
  ''' Sizes the grid the same way as the Excel path, counting member properties into the header
  ''' sizes. Unlike the other routines here, it raises neither a Reset nor a Run notification around
  ''' its work.
  ''' </summary>
  Private Sub PrepareSimpleGridInfo_Excel()
    Try
      ' Runs before any check, so an error recorded below belongs to this pass.
      Call ResetErrors()

      Dim intCellSet_RowTuple_MemberProperties_Count As Integer
      Dim intCellSet_ColumnTuple_MemberProperties_Count As Integer

      ' A missing cellset is a fatal assert with code 1. Nothing below runs, and every count keeps
      ' its previous value.
      If mvarCellSet Is Nothing Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      ' Only two-dimensional results fit a grid, so a third axis is rejected with code 65535.
      If mvarCellSet.Axes.Count > 2 Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 65535, _
                                             "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      ' AndAlso short-circuits, so Axes(0) is read only when at least one axis exists.
      If (mvarCellSet.Axes.Count > 0) AndAlso (mvarCellSet.Axes(0) Is Nothing) Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      ' The axis fields are assigned only when the cellset has that axis. They are not cleared
      ' here, so with fewer axes they keep any value they held before, and the Nothing checks
      ' below see that value.
      If (mvarCellSet.Axes.Count > 0) Then
        mvarColumnAxis = mvarCellSet.Axes(0)
      End If

      If (mvarCellSet.Axes.Count > 1) Then
        mvarRowAxis = mvarCellSet.Axes(1)
      End If

      If (mvarCellSet.FilterAxis IsNot Nothing) Then
        mvarFilterAxis = mvarCellSet.FilterAxis
      End If

      ' No column axis gives one data column and zero header rows.
      If mvarColumnAxis Is Nothing Then
        FixedRowCount = 0

        mvarColumnCount = 1
      Else

        ' One data column per tuple on axis 0.
        mvarColumnCount = mvarColumnAxis.Positions.Count

        intCellSet_ColumnTuple_MemberProperties_Count = 0

        ' Header rows are sized from the first tuple only: one per hierarchy plus one per member
        ' property of that tuple's members. For example, 2 hierarchies whose first-tuple members
        ' carry 3 and 0 properties give FixedRowCount = 2 + 3 = 5.
        If (mvarColumnCount > 0) Then
          ' If walking the hierarchies fails partway, the partial sum is still used for
          ' FixedRowCount below.
          Try 'if there is an error then don't bother

            Dim intIndexA As Integer
            For intIndexA = 0 To mvarColumnAxis.Set.Hierarchies.Count - 1
              If Not (mvarColumnAxis.Positions(0).Members(intIndexA) Is Nothing) Then
                ' The per-member guard only swallows the error. The running total is added before
                ' the CPColumnQueryHierarchies entry is written, so if that write fails, the
                ' properties still count toward the header rows.
                Try  'protect address errors
                  If Not (mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties Is Nothing) Then
                    intCellSet_ColumnTuple_MemberProperties_Count = intCellSet_ColumnTuple_MemberProperties_Count + mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                    ' Entries are matched to hierarchies by position, so CPColumnQueryHierarchies
                    ' must be indexed in the same order as the axis hierarchies.
                    CPColumnQueryHierarchies(intIndexA).MemberPropertiesCount = mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                  End If
                Catch ex As Exception
                End Try
              End If
            Next intIndexA
          Catch ex As Exception
          End Try
          FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count + intCellSet_ColumnTuple_MemberProperties_Count
        Else

          ' The column axis exists but has no tuples. A single header row is kept only when there
          ' are row tuples. The row axis was assigned above, so this test reads the current axis
          ' (or a leftover one). The field is written directly here, whereas the other branches go
          ' through the FixedRowCount property.
          If Not (mvarRowAxis Is Nothing) AndAlso (Not mvarRowAxis.Positions Is Nothing) AndAlso (mvarRowAxis.Positions.Count > 0) Then
            mvarFixedRowCount = 1  'to force it to show one column
          End If

        End If
      End If


      ' Mirrors the column logic: no row axis gives one data row and zero header columns.
      If mvarRowAxis Is Nothing Then
        mvarFixedColumnCount = 0

        mvarRowCount = 1
      Else
        mvarRowCount = mvarRowAxis.Positions.Count
        intCellSet_RowTuple_MemberProperties_Count = 0
        ' An empty row axis leaves mvarFixedColumnCount unchanged, and unlike the column side
        ' there is no one-column fallback.
        If (mvarRowCount > 0) Then

          Try 'if there is an error then don't bother
            Dim intIndexB As Integer 'Loop Index
            For intIndexB = 0 To mvarRowAxis.Set.Hierarchies.Count - 1
              If Not (mvarRowAxis.Positions(0).Members(intIndexB) Is Nothing) Then
                Try  'protect address errors
                  If Not (mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties Is Nothing) Then
                    intCellSet_RowTuple_MemberProperties_Count = intCellSet_RowTuple_MemberProperties_Count + mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                    CPRowQueryHierarchies(intIndexB).MemberPropertiesCount = mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                  End If
                Catch ex As Exception
                End Try
              End If
            Next intIndexB
          Catch ex As Exception
          End Try

          ' Header columns are the row hierarchies plus the first tuple's member properties. For
          ' example, 1 hierarchy with 2 properties gives 3 columns.
          mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count + intCellSet_RowTuple_MemberProperties_Count

        End If
      End If

    Catch ex As Exception
      ' Any other exception becomes a fatal System error carrying the exception. Counts set before
      ' the failure keep their new values.
      mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Fatal, ex, DECLARED_MODULE_NAME)
      Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
    End Try

  End Sub

  ''' <summary>
  ''' Sizes headers by hierarchy count alone. Excel test results are passed to the Excel routine and
  ''' the method returns at once, so the Reset and Run notifications then come from that routine.
  ''' </summary>
  Protected Overridable Sub PreparePartialGridInfo()
    Try
      If IsItExcelTestQR Then
        PreparePartialGridInfo_Excel()
        Exit Sub
      End If
      Call ResetErrors()

      ' Reset is raised before validation. When the cellset is rejected, listeners therefore see
      ' Reset followed by LastError, with no Run.
      Me.OnPropertyChanged(PropertyEnum.Reset, Nothing)

      If mvarCellSet Is Nothing Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If mvarCellSet.Axes.Count > 2 Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 65535, _
                                             "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) AndAlso (mvarCellSet.Axes(0) Is Nothing) Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If


      If (mvarCellSet.Axes.Count > 0) Then
        mvarColumnAxis = mvarCellSet.Axes(0)
      End If

      If (mvarCellSet.Axes.Count > 1) Then
        mvarRowAxis = mvarCellSet.Axes(1)
      End If

      If (mvarCellSet.FilterAxis IsNot Nothing) Then
        mvarFilterAxis = mvarCellSet.FilterAxis
      End If

      ' Same axis handling as the Excel path, but member properties are never counted.
      If mvarColumnAxis Is Nothing Then
        FixedRowCount = 0
        mvarColumnCount = 1
      Else

        mvarColumnCount = mvarColumnAxis.Positions.Count

        ' An empty column axis leaves FixedRowCount unchanged and gets no one-row fallback.
        If (mvarColumnCount > 0) Then
          ' For example, 2 hierarchies on the column axis give 2 header rows, however many member
          ' properties their members carry.
          FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count
        End If
      End If

      If mvarRowAxis Is Nothing Then
        mvarFixedColumnCount = 0
        mvarRowCount = 1
      Else
        mvarRowCount = mvarRowAxis.Positions.Count

        ' Likewise, an empty row axis leaves mvarFixedColumnCount at its earlier value.
        If (mvarRowCount > 0) Then
          mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count
        End If
      End If

      ' Run is raised only after every count is set. It is never raised on a validation failure or
      ' an exception.
      Me.OnPropertyChanged(PropertyEnum.Run, Nothing)
    Catch ex As Exception
      mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Fatal, ex, DECLARED_MODULE_NAME)

      Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
    End Try
  End Sub

  ''' <summary>
  ''' Same sizing as PrepareSimpleGridInfo_Excel, with Reset and Run notifications wrapped around
  ''' it.
  ''' </summary>
  Private Sub PreparePartialGridInfo_Excel()
    Try
      ' The pivot check comes before ResetErrors and Reset because the pivot routine performs both
      ' itself, so listeners get one Reset per pass.
      If IsPivotTable Then
        PreparePartialGridInfo_Pivot()
        Exit Sub
      End If
      Call ResetErrors()

      Me.OnPropertyChanged(PropertyEnum.Reset, Nothing)

      Dim intCellSet_RowTuple_MemberProperties_Count As Integer
      Dim intCellSet_ColumnTuple_MemberProperties_Count As Integer

      If mvarCellSet Is Nothing Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If mvarCellSet.Axes.Count > 2 Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 65535, _
                                             "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) AndAlso (mvarCellSet.Axes(0) Is Nothing) Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) Then
        mvarColumnAxis = mvarCellSet.Axes(0)
      End If

      If (mvarCellSet.Axes.Count > 1) Then
        mvarRowAxis = mvarCellSet.Axes(1)
      End If

      If (mvarCellSet.FilterAxis IsNot Nothing) Then
        mvarFilterAxis = mvarCellSet.FilterAxis
      End If

      If mvarColumnAxis Is Nothing Then
        FixedRowCount = 0

        mvarColumnCount = 1
      Else

        mvarColumnCount = mvarColumnAxis.Positions.Count

        ' Member properties are counted only when the axis has tuples, because the walk below
        ' reads Positions(0).
        If (mvarColumnCount > 0) Then

          intCellSet_ColumnTuple_MemberProperties_Count = 0

          ' Repeats the enclosing test, so it is always true at this point.
          If (mvarColumnCount > 0) Then
            Try 'if there is an error then don't bother

              Dim intIndexA As Integer
              For intIndexA = 0 To mvarColumnAxis.Set.Hierarchies.Count - 1
                If Not (mvarColumnAxis.Positions(0).Members(intIndexA) Is Nothing) Then
                  Try  'protect address errors
                    If Not (mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties Is Nothing) Then
                      intCellSet_ColumnTuple_MemberProperties_Count = intCellSet_ColumnTuple_MemberProperties_Count + mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                      CPColumnQueryHierarchies(intIndexA).MemberPropertiesCount = mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                    End If
                  Catch ex As Exception
                  End Try
                End If
              Next intIndexA
            Catch ex As Exception
            End Try
            ' For example, 3 hierarchies with 1 property in total on the first tuple give 4 header
            ' rows.
            FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count + intCellSet_ColumnTuple_MemberProperties_Count
          End If

        Else

          ' Reached only when the column axis has no tuples. One header row is kept if rows exist;
          ' otherwise the header row count is left as it was.
          If Not (mvarRowAxis Is Nothing) AndAlso (Not mvarRowAxis.Positions Is Nothing) AndAlso (mvarRowAxis.Positions.Count > 0) Then
            mvarFixedRowCount = 1  'to force it to show one column
          End If

        End If
      End If

      If mvarRowAxis Is Nothing Then
        mvarFixedColumnCount = 0

        mvarRowCount = 1
      Else
        mvarRowCount = mvarRowAxis.Positions.Count

        ' The counter is reset inside this branch, so when there are no row tuples the header
        ' column count is not recalculated.
        If (mvarRowCount > 0) Then
          intCellSet_RowTuple_MemberProperties_Count = 0
          If (mvarRowCount > 0) Then

            Try 'if there is an error then don't bother
              Dim intIndexB As Integer
              For intIndexB = 0 To mvarRowAxis.Set.Hierarchies.Count - 1
                If Not (mvarRowAxis.Positions(0).Members(intIndexB) Is Nothing) Then
                  Try  'protect address errors
                    If Not (mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties Is Nothing) Then
                      intCellSet_RowTuple_MemberProperties_Count = intCellSet_RowTuple_MemberProperties_Count + mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                      CPRowQueryHierarchies(intIndexB).MemberPropertiesCount = mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                    End If
                  Catch ex As Exception
                  End Try
                End If
              Next intIndexB
            Catch ex As Exception
            End Try

            ' Hierarchies plus the first tuple's member properties. For example, 2 hierarchies
            ' with 0 properties give 2 header columns.
            mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count + intCellSet_RowTuple_MemberProperties_Count
          End If
        End If
      End If


      ' Raised only when sizing completes; every early exit above skips it.
      Me.OnPropertyChanged(PropertyEnum.Run, Nothing)
    Catch ex As Exception
      mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Fatal, ex, DECLARED_MODULE_NAME)

      Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
    End Try
  End Sub

  ''' <summary>
  ''' Its steps match PreparePartialGridInfo_Excel line for line. A change to header sizing in one
  ''' routine leaves the two different unless it is repeated in the other.
  ''' </summary>
  Private Sub PreparePartialGridInfo_Pivot()
    Try
      Call ResetErrors()

      Me.OnPropertyChanged(PropertyEnum.Reset, Nothing)

      Dim intCellSet_RowTuple_MemberProperties_Count As Integer
      Dim intCellSet_ColumnTuple_MemberProperties_Count As Integer

      ' The same validation as the other routines, run after the pivot routine's own Reset
      ' notification.
      If mvarCellSet Is Nothing Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If mvarCellSet.Axes.Count > 2 Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 65535, _
                                             "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) AndAlso (mvarCellSet.Axes(0) Is Nothing) Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) Then
        mvarColumnAxis = mvarCellSet.Axes(0)
      End If

      If (mvarCellSet.Axes.Count > 1) Then
        mvarRowAxis = mvarCellSet.Axes(1)
      End If

      If (mvarCellSet.FilterAxis IsNot Nothing) Then
        mvarFilterAxis = mvarCellSet.FilterAxis
      End If

      If mvarColumnAxis Is Nothing Then
        FixedRowCount = 0

        mvarColumnCount = 1
      Else

        mvarColumnCount = mvarColumnAxis.Positions.Count

        ' As in the Excel routine, properties are read from the first tuple only, and an empty
        ' axis skips the count.
        If (mvarColumnCount > 0) Then

          intCellSet_ColumnTuple_MemberProperties_Count = 0

          If (mvarColumnCount > 0) Then
            Try 'if there is an error then don't bother

              Dim intIndexA As Integer
              For intIndexA = 0 To mvarColumnAxis.Set.Hierarchies.Count - 1
                If Not (mvarColumnAxis.Positions(0).Members(intIndexA) Is Nothing) Then
                  Try  'protect address errors
                    If Not (mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties Is Nothing) Then
                      intCellSet_ColumnTuple_MemberProperties_Count = intCellSet_ColumnTuple_MemberProperties_Count + mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                      CPColumnQueryHierarchies(intIndexA).MemberPropertiesCount = mvarColumnAxis.Positions(0).Members(intIndexA).MemberProperties.Count
                    End If
                  Catch ex As Exception
                  End Try
                End If
              Next intIndexA
            Catch ex As Exception
            End Try
            ' Header rows equal hierarchies plus the property total counted so far. If the walk
            ' failed early, that total may be partial.
            FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count + intCellSet_ColumnTuple_MemberProperties_Count
          End If

        Else

          ' The one-header-row fallback applies here too, and only when row tuples exist.
          If Not (mvarRowAxis Is Nothing) AndAlso (Not mvarRowAxis.Positions Is Nothing) AndAlso (mvarRowAxis.Positions.Count > 0) Then
            mvarFixedRowCount = 1  'to force it to show one column
          End If

        End If
      End If

      If mvarRowAxis Is Nothing Then
        mvarFixedColumnCount = 0

        mvarRowCount = 1
      Else
        mvarRowCount = mvarRowAxis.Positions.Count

        ' An empty row axis leaves the header column count untouched.
        If (mvarRowCount > 0) Then
          intCellSet_RowTuple_MemberProperties_Count = 0
          If (mvarRowCount > 0) Then

            Try 'if there is an error then don't bother

              Dim intIndexB As Integer
              For intIndexB = 0 To mvarRowAxis.Set.Hierarchies.Count - 1
                If Not (mvarRowAxis.Positions(0).Members(intIndexB) Is Nothing) Then
                  Try  'protect address errors
                    If Not (mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties Is Nothing) Then
                      intCellSet_RowTuple_MemberProperties_Count = intCellSet_RowTuple_MemberProperties_Count + mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                      CPRowQueryHierarchies(intIndexB).MemberPropertiesCount = mvarRowAxis.Positions(0).Members(intIndexB).MemberProperties.Count
                    End If
                  Catch ex As Exception
                  End Try
                End If
              Next intIndexB
            Catch ex As Exception
            End Try

            ' Header columns equal row hierarchies plus the first tuple's member properties.
            mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count + intCellSet_RowTuple_MemberProperties_Count

          End If
        End If
      End If


      ' Run is raised only after all counts are set, matching the non-pivot Excel routine.
      Me.OnPropertyChanged(PropertyEnum.Run, Nothing)
    Catch ex As Exception
      mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Fatal, ex, DECLARED_MODULE_NAME)

      Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
    End Try
  End Sub

  ''' <summary>
  ''' Sets only the data column and row counts. Header sizes are written only when an axis is
  ''' missing, so for a normal two-axis result they keep whatever an earlier routine left.
  ''' </summary>
  Protected Overridable Sub PrepareFullGridInfo()
    Try
      Call ResetErrors()

      ' Reset is raised before validation here as well, so a rejected cellset yields Reset
      ' followed by LastError.
      Me.OnPropertyChanged(PropertyEnum.Reset, Nothing)

      If mvarCellSet Is Nothing Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Object is not defined", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If mvarCellSet.Axes.Count > 2 Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 65535, _
                                             "Cellsets with more than two axes are not supported.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) AndAlso (mvarCellSet.Axes(0) Is Nothing) Then
        mvarLastError = New ApplicationError(ErrorTypeEnum.Assert, ErrorSeverityEnum.Fatal, 1, "Cellset Axes(0) is not defined.", DECLARED_MODULE_NAME, "Class: QueryResult" & vbNewLine & _
                                             "Function: PrepareCompleteGridInfo()")
        Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
        Exit Sub
      End If

      If (mvarCellSet.Axes.Count > 0) Then
        mvarColumnAxis = mvarCellSet.Axes(0)
      End If

      If (mvarCellSet.Axes.Count > 1) Then
        mvarRowAxis = mvarCellSet.Axes(1)
      End If

      If (mvarCellSet.FilterAxis IsNot Nothing) Then
        mvarFilterAxis = mvarCellSet.FilterAxis
      End If

      ' No column axis gives zero header rows and one data column. When the axis is present,
      ' FixedRowCount is not touched.
      If mvarColumnAxis Is Nothing Then
        FixedRowCount = 0
        mvarColumnCount = 1
      Else
        ' For example, 12 column tuples give mvarColumnCount = 12, with no header sizing.
        mvarColumnCount = mvarColumnAxis.Positions.Count
      End If

      If mvarRowAxis Is Nothing Then
        ' Unlike the partial routines, a missing row axis sets one header column rather than zero.
        mvarFixedColumnCount = 1
        mvarRowCount = 1
      Else
        ' With a row axis present, mvarFixedColumnCount keeps its earlier value.
        mvarRowCount = mvarRowAxis.Positions.Count
      End If

      ' Run is raised only after both counts are set.
      Me.OnPropertyChanged(PropertyEnum.Run, Nothing)
    Catch ex As Exception
      ' Any exception is wrapped as a fatal System error and reported. Counts already assigned in
      ' this pass keep their new values.
      mvarLastError = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Fatal, ex, DECLARED_MODULE_NAME)

      Me.OnPropertyChanged(PropertyEnum.LastError, mvarLastError)
    End Try
  End Sub

#End Region

End Class
