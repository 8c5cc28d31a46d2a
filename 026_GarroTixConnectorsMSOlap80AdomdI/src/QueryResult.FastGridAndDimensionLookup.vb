' Part of QueryResult that reads the shape of an ADOMD cellset into grid sizes, allocates the cell
' array from those sizes, finds the hierarchies placed on the row and column axes, and builds MDX
' filter sets from axis members. PrepareFastGridInfo or PrepareFullGridInfo_Excel must run first:
' they copy the cellset axes into mvarColumnAxis, mvarRowAxis and mvarFilterAxis and set the row,
' column and fixed counts that UpdateDataDataArray then uses as array lengths and lower bounds.
' Both prepare methods report through OnPropertyChanged with dmPreparing, then either dmError
' (with mvarLastError filled) or dmCompleted, and never rethrow. The dimension lookups choose
' their source by mvarDisplayMode and resolve every unique name through mvarSelectedCube.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DataContext
Imports GarroTix.Strings

Partial Public Class QueryResult
    Inherits BaseObject

#Region "Variables"

#End Region

#Region "Protected Column/Data Info from CellSet Object"

    ''' <summary>
    ''' Checks the cellset and sets grid sizes from its axes. Unlike PrepareFastGridInfo, it leaves
    ''' FixedRowCount untouched when a column axis exists, and it sets mvarFixedColumnCount to 1
    ''' rather than 0 when there is no row axis.
    ''' </summary>
    Protected Overridable Sub PrepareFullGridInfo_Excel()
        'Try/Catch Error Capturing
        Try

            Call Me.ResetErrors()

            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmPreparing, Nothing)

            'Check CellSet Object
            If mvarCellSet Is Nothing Then
                ' With no cellset there is nothing to measure. The error is stored and dmError is
                ' raised, and the method leaves without raising dmCompleted, so listeners must
                ' treat dmError as the end of this run.
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 1, "Cellset Object is not defined", _
                                                               DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")

                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)
                Exit Sub

            End If

            'Check for Axes Count
            If mvarCellSet.Axes.Count > 2 Then
                ' Only cellsets with zero, one or two axes can be mapped onto a flat grid of
                ' columns and rows. A third axis is rejected with the separate error number 65535
                ' instead of 1.
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 65535, "Cellsets with more than two axes are not supported.", _
                                                               DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")

                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)
                Exit Sub

            End If

            'Check query result
            If mvarCellSet.Axes.Count > 0 AndAlso mvarCellSet.Axes(0) Is Nothing Then
                ' AndAlso short-circuits, so Axes(0) is only indexed when at least one axis
                ' exists. A cellset with zero axes therefore passes this check.
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 1, "Cellset Axes(0) is not defined.", _
                                          DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")


                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)

                Exit Sub

            End If

            'Set Column Axis
            If mvarCellSet.Axes.Count > 0 Then
                ' Axis 0 is taken as the columns and axis 1 as the rows, which matches the MDX
                ' order of ON COLUMNS and ON ROWS.
                mvarColumnAxis = mvarCellSet.Axes(0)
            End If

            'Set Row Axis
            If mvarCellSet.Axes.Count > 1 Then
                mvarRowAxis = mvarCellSet.Axes(1)
            End If

            'Set Filter Axis
            If Not mvarCellSet.FilterAxis Is Nothing Then
                mvarFilterAxis = mvarCellSet.FilterAxis
            End If

            'Set Base Grid Row and Columns Count
            If mvarColumnAxis Is Nothing Then
                ' With no column axis the grid is one data column wide with no header rows. For
                ' example, a query with no axes gives a single 1 by 1 value cell.
                Me.FixedRowCount = 0
                mvarColumnCount = 1
            Else
                ' One grid column per tuple on the column axis. For example, three measures across
                ' the columns give mvarColumnCount = 3.
                mvarColumnCount = mvarColumnAxis.Positions.Count
            End If

            If mvarRowAxis Is Nothing Then
                ' With no row axis there is a single data row, and this mode still reserves one
                ' fixed column beside it.
                mvarFixedColumnCount = 1
                mvarRowCount = 1
            Else
                mvarRowCount = mvarRowAxis.Positions.Count
            End If

            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmCompleted, Nothing)

            Exit Sub

        Catch ex As Exception

            ' Any unexpected exception is wrapped with the exception attached and reported as
            ' dmApplicationError. Callers must check mvarLastError or the dmError notification,
            ' because nothing is rethrown.
            mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmApplicationError, ErrorSeverityEnum.dmUnexpectedError, ex, DECLARED_MODULE_NAME)

            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)

        End Try
    End Sub

    ''' <summary>
    ''' Has no body here. It is Overridable, so a derived class can supply its own behavior.
    ''' </summary>
    Protected Overridable Sub PrepareFullDataArray()

    End Sub

    ''' <summary>
    ''' Runs the same checks and axis assignment as PrepareFullGridInfo_Excel. It also sizes the
    ''' header areas from the number of hierarchies on each axis, so that UpdateDataDataArray can
    ''' offset the data cells past them.
    ''' </summary>
    Protected Overridable Sub PrepareFastGridInfo()
        'Try/Catch Error Capturing
        Try

            ' Error state is reset before the dmPreparing notification, so each run starts with no
            ' stored error.
            Call Me.ResetErrors()

            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmPreparing, Nothing)

            'Check CellSet Object
            If mvarCellSet Is Nothing Then
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 1, "Cellset Object is not defined", _
                                                               DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")

                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)
                Exit Sub

            End If

            'Check for Axes Count
            If mvarCellSet.Axes.Count > 2 Then
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 65535, "Cellsets with more than two axes are not supported.", _
                                                               DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")

                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)
                Exit Sub

            End If

            'Check query result
            If mvarCellSet.Axes.Count > 0 AndAlso mvarCellSet.Axes(0) Is Nothing Then
                ' As in the full variant, this only fires when an axis exists but its first entry
                ' is Nothing. A cellset with zero axes falls through to the 1 by 1 sizing below.
                mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmError, ErrorSeverityEnum.dmUnexpectedError, 1, "Cellset Axes(0) is not defined.", _
                                                           DECLARED_MODULE_NAME, "Class: QueryResult" & vbCrLf & "Function: PrepareCompleteGridInfo()")


                'Raise PropertyChanged
                Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)

                Exit Sub

            End If

            'Set Column Axis
            If mvarCellSet.Axes.Count > 0 Then
                ' Later calls such as GetFilterMdxCommand read these axis fields, so they keep the
                ' values from the last successful prepare.
                mvarColumnAxis = mvarCellSet.Axes(0)
            End If

            'Set Row Axis
            If mvarCellSet.Axes.Count > 1 Then
                mvarRowAxis = mvarCellSet.Axes(1)
            End If

            'Set Filter Axis
            If Not mvarCellSet.FilterAxis Is Nothing Then
                mvarFilterAxis = mvarCellSet.FilterAxis
            End If

            'Set Base Grid Row and Columns Count
            If mvarColumnAxis Is Nothing Then
                ' No column axis means no column header rows, and one data column holds the single
                ' value.
                Me.FixedRowCount = 0
                mvarColumnCount = 1
            Else
                mvarColumnCount = mvarColumnAxis.Positions.Count
                If mvarColumnCount > 0 Then
                    ' One header row per hierarchy in the column set. For example, a CrossJoin of
                    ' Year and Measures on columns gives FixedRowCount = 2. When the axis has zero
                    ' positions, FixedRowCount is not assigned and keeps its earlier value.
                    Me.FixedRowCount = mvarColumnAxis.Set.Hierarchies.Count
                End If
            End If

            If mvarRowAxis Is Nothing Then
                ' Without a row axis there are no row-header columns, and one data row holds the
                ' values.
                mvarFixedColumnCount = 0
                mvarRowCount = 1
            Else
                mvarRowCount = mvarRowAxis.Positions.Count
                If mvarRowCount > 0 Then
                    ' One fixed column per hierarchy in the row set. For example, Product by
                    ' Region on rows gives mvarFixedColumnCount = 2, so row labels take two
                    ' columns before the data.
                    mvarFixedColumnCount = mvarRowAxis.Set.Hierarchies.Count
                End If
            End If

            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmCompleted, Nothing)

        Catch ex As Exception
            mvarLastError = New ErrorInfo.ApplicationError(ErrorTypeEnum.dmApplicationError, ErrorSeverityEnum.dmUnexpectedError, ex, DECLARED_MODULE_NAME)
            'Raise PropertyChanged
            Me.OnPropertyChanged(PropertyEnum.dmError, mvarLastError)

        End Try
    End Sub


    ''' <summary>
    ''' Allocates a two-dimensional QueryTableCell array whose lengths are the row and column counts
    ''' and whose lower bounds are the fixed header counts. Data cells can then be addressed by
    ''' their grid position past the headers. It depends on a prepare method having set these counts
    ''' first.
    ''' </summary>
    Protected Overridable Sub UpdateDataDataArray()
        'Declare variables
        Dim MyGridArrayDimensions() As Integer
        Dim MyGridBoundaries() As Integer

        'Set Data array
        MyGridArrayDimensions = New Integer() {Me.RowCount, Me.ColumnCount}
        ' These are lower bounds, not sizes. For example, RowCount 10, ColumnCount 4,
        ' FixedRowCount 2 and mvarFixedColumnCount 1 give valid indices of rows 2 to 11 and
        ' columns 1 to 4.
        MyGridBoundaries = New Integer() {Me.FixedRowCount, mvarFixedColumnCount}

        'Set Data Array
        If Not mvarDataArray Is Nothing Then
            ' The previous array is dropped, so no cell content carries over into the newly sized
            ' array.
            mvarDataArray = Nothing
        End If

        ' Array.CreateInstance with a lengths array and a lower-bounds array builds a
        ' non-zero-based array. Code that indexes it must use GetLowerBound and GetUpperBound, not
        ' 0 and Length - 1.
        mvarDataArray = Array.CreateInstance(GetType(QueryTableCell), MyGridArrayDimensions, MyGridBoundaries)

    End Sub

    ''' <summary>
    ''' Hands the request to the table parser for the member's axis (row or column). It returns an
    ''' empty string when that parser is missing or when the axis is neither rows nor columns. The
    ''' arguments are ByRef, so any reassignment made by the parser reaches the caller.
    ''' </summary>
    Protected Function GetDescendantMdxCommand(ByRef MyParserMember As QueryTableParserMember, ByRef MyLevel As Level) As String
        'Declare variables
        Dim MyMdxCommand As String = String.Empty

        Select Case MyParserMember.TableAxisIndex
            Case TableAxisIndexEnum.taiRow
                If mvarTableRowParser Is Nothing Then
                    Return MyMdxCommand
                Else
                    MyMdxCommand = mvarTableRowParser.GetDescendantMdxCommand(MyParserMember, MyLevel)
                End If
            Case TableAxisIndexEnum.taiColumn
                If mvarTableColumnParser Is Nothing Then
                    Return MyMdxCommand
                Else
                    MyMdxCommand = mvarTableColumnParser.GetDescendantMdxCommand(MyParserMember, MyLevel)
                End If

            Case Else
                Return MyMdxCommand

        End Select

        Return MyMdxCommand

    End Function

    ''' <summary>
    ''' Same axis dispatch as GetDescendantMdxCommand, but it calls the parser's set variant. It
    ''' also returns an empty string when no parser applies.
    ''' </summary>
    Protected Function GetDescendantSetMdxCommand(ByRef MyParserMember As QueryTableParserMember, ByRef MyLevel As Level) As String
        'Declare variables
        Dim MyMdxCommand As String = String.Empty

        Select Case MyParserMember.TableAxisIndex
            Case TableAxisIndexEnum.taiRow
                If mvarTableRowParser Is Nothing Then
                    Return MyMdxCommand
                Else
                    MyMdxCommand = mvarTableRowParser.GetDescendantSetMdxCommand(MyParserMember, MyLevel)
                End If
            Case TableAxisIndexEnum.taiColumn
                If mvarTableColumnParser Is Nothing Then
                    Return MyMdxCommand
                Else
                    MyMdxCommand = mvarTableColumnParser.GetDescendantSetMdxCommand(MyParserMember, MyLevel)
                End If
            Case Else
                Return MyMdxCommand

        End Select

        Return MyMdxCommand

    End Function

    ''' <summary>
    ''' Adds the cube hierarchies shown on the column axis to MyArrayList, in axis order. In fast or
    ''' full mode the names come from CPColumnQueryHierarchies, and in table mode from the column
    ''' parser. Existing list entries are kept, so calling it twice on the same list adds the
    ''' hierarchies twice.
    ''' </summary>
    Public Overridable Sub GetColumnDimensions(ByRef MyArrayList As ArrayList, ByVal MyEliminateMeasure As Boolean)

        'Declare variables
        Dim MyRelativePosition As Integer
        Dim MyCPStrings As New CPStrings
        Dim MyHierarchy As Server.Heirarchy
        Dim MyHierarchy_2 As Server.Heirarchy
        Dim MyParserHierarchy As QueryTableParserHeirarchy

        'Create array if not defined
        If MyArrayList Is Nothing Then
            ' The list is passed ByRef, so a caller that passes Nothing gets a new list back.
            MyArrayList = New ArrayList()
        End If

        ' Any other display mode collects no names, so the method returns without adding anything.
        Select Case mvarDisplayMode

            Case DisplayModeEnum.dmFastMode, _
                 DisplayModeEnum.dmFullMode

                If Not CPColumnQueryHierarchies Is Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                    'Add column dimensions
                    For Each MyHierarchy_2 In CPColumnQueryHierarchies
                        MyCPStrings.Add(MyHierarchy_2.UniqueName)
                    Next
                End If

            Case DisplayModeEnum.dmTableMode

                If Not mvarTableColumnParser Is Nothing Then
                    If Not mvarTableColumnParser.Hierarchies Is Nothing AndAlso mvarTableColumnParser.Hierarchies.Count > 0 Then
                        'Add column dimensions
                        For Each MyParserHierarchy In mvarTableColumnParser.Hierarchies
                            MyCPStrings.Add(MyParserHierarchy.Heirarchy.UniqueName)
                        Next
                    End If
                End If

        End Select

        ' When no names were gathered the method leaves early. The only possible change to the
        ' list is its creation above.
        If MyCPStrings.Count = 0 Then
            Exit Sub
        End If

        'Get Column Dimensions uniquename from Strings Collection
        For MyRelativePosition = 0 To MyCPStrings.Count - 1
            MyHierarchy = Nothing
            ' Each unique name is looked up again through the selected cube, so the list holds the
            ' cube's hierarchy objects. A Nothing result is skipped instead of being added.
            MyHierarchy = mvarSelectedCube.HeirarchyFromUniqueName(MyCPStrings(MyRelativePosition))
            ' With MyEliminateMeasure set, the Measures hierarchy is left out, so callers get only
            ' real dimensions.
            If MyEliminateMeasure Then
                If Not MyHierarchy Is Nothing AndAlso MyHierarchy.IsMeasureHierarchy = False Then
                    MyArrayList.Add(MyHierarchy)
                End If
            Else
                If Not MyHierarchy Is Nothing Then
                    MyArrayList.Add(MyHierarchy)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Row counterpart of GetColumnDimensions. It appends the cube hierarchies on the row axis to
    ''' MyArrayList, taking the names from CPRowQueryHierarchies or from the row parser in table
    ''' mode.
    ''' </summary>
    Public Overridable Sub GetRowDimensions(ByRef MyArrayList As ArrayList, ByVal MyEliminateMeasure As Boolean)

        'Declare variables
        Dim MyRelativePosition As Integer
        Dim MyCPStrings As New CPStrings
        Dim MyHierarchy As Server.Heirarchy
        Dim MyHierarchy_2 As Server.Heirarchy
        Dim MyParserHierarchy As QueryTableParserHeirarchy

        'Create array if not defined
        If MyArrayList Is Nothing Then
            MyArrayList = New ArrayList()
        End If

        ' Any other display mode gathers no names, and the list is left as it was, apart from
        ' possibly being created.
        Select Case mvarDisplayMode

            Case DisplayModeEnum.dmFastMode, _
                 DisplayModeEnum.dmFullMode

                If Not CPRowQueryHierarchies Is Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                    'Add row dimensions
                    For Each MyHierarchy_2 In CPRowQueryHierarchies
                        MyCPStrings.Add(MyHierarchy_2.UniqueName)
                    Next
                End If

            Case DisplayModeEnum.dmTableMode

                If Not mvarTableRowParser Is Nothing Then
                    If Not mvarTableRowParser.Hierarchies Is Nothing AndAlso mvarTableRowParser.Hierarchies.Count > 0 Then
                        'Add row dimensions
                        For Each MyParserHierarchy In mvarTableRowParser.Hierarchies
                            MyCPStrings.Add(MyParserHierarchy.Heirarchy.UniqueName)
                        Next
                    End If
                End If


        End Select

        If MyCPStrings.Count = 0 Then
            Exit Sub
        End If

        'Get Row Dimensions uniquename from Strings Collection
        For MyRelativePosition = 0 To MyCPStrings.Count - 1
            MyHierarchy = Nothing
            ' Lookup and filtering match the column version: Nothing results are skipped, and
            ' measure hierarchies are dropped when MyEliminateMeasure is set.
            MyHierarchy = mvarSelectedCube.HeirarchyFromUniqueName(MyCPStrings(MyRelativePosition))
            If MyEliminateMeasure Then
                If Not MyHierarchy Is Nothing AndAlso MyHierarchy.IsMeasureHierarchy = False Then
                    MyArrayList.Add(MyHierarchy)
                End If
            Else
                If Not MyHierarchy Is Nothing Then
                    MyArrayList.Add(MyHierarchy)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Gets the first column hierarchy that survives the same lookup and measure filtering as
    ''' GetColumnDimensions, or Nothing. For example, with columns of Measures then Date.Year,
    ''' passing True returns Date.Year and passing False returns Measures.
    ''' </summary>
    Public Overridable Function GetFirstColumnDimension(ByVal MyEliminateMeasure As Boolean) As Server.Heirarchy

        'Declare variables
        Dim MyRelativePosition As Integer
        Dim MyCPStrings As New CPStrings
        Dim MyCPQueryHierarchies As New CPQueryHierarchies
        Dim MyHierarchy As Server.Heirarchy
        Dim MyParserHierarchy As QueryTableParserHeirarchy

        Select Case mvarDisplayMode

            Case DisplayModeEnum.dmFastMode, _
                 DisplayModeEnum.dmFullMode

                If Not CPColumnQueryHierarchies Is Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                    'Add column dimensions
                    For Each MyHierarchy In CPColumnQueryHierarchies
                        MyCPStrings.Add(MyHierarchy.UniqueName)
                    Next
                End If

            Case DisplayModeEnum.dmTableMode

                If Not mvarTableColumnParser Is Nothing Then
                    If Not mvarTableColumnParser.Hierarchies Is Nothing AndAlso mvarTableColumnParser.Hierarchies.Count > 0 Then
                        'Add column dimensions
                        For Each MyParserHierarchy In mvarTableColumnParser.Hierarchies
                            MyCPStrings.Add(MyParserHierarchy.Heirarchy.UniqueName)
                        Next
                    End If
                End If

        End Select

        If MyCPStrings.Count = 0 Then
            Return Nothing
        End If

        'Get Column Dimensions uniquename from Strings Collection
        For MyRelativePosition = 0 To MyCPStrings.Count - 1
            MyHierarchy = Nothing
            MyHierarchy = mvarSelectedCube.HeirarchyFromUniqueName(MyCPStrings(MyRelativePosition))
            If MyEliminateMeasure Then
                If Not MyHierarchy Is Nothing AndAlso MyHierarchy.IsMeasureHierarchy = False Then
                    MyCPQueryHierarchies.Add(MyHierarchy)
                End If
            Else
                If Not MyHierarchy Is Nothing Then
                    MyCPQueryHierarchies.Add(MyHierarchy)
                End If
            End If

        Next

        ' Every surviving hierarchy is collected before the first one is returned. Nothing is
        ' returned when the axis has no names or when every name was skipped or filtered out.
        If MyCPQueryHierarchies.Count = 0 Then
            Return Nothing
        Else
            Return MyCPQueryHierarchies(0)
        End If

    End Function

    ''' <summary>
    ''' Row counterpart of GetFirstColumnDimension. It returns the first row-axis hierarchy left
    ''' after the cube lookup and the optional removal of measures, or Nothing.
    ''' </summary>
    Public Overridable Function GetFirstRowDimension(ByVal MyEliminateMeasure As Boolean) As Server.Heirarchy

        'Declare variables
        Dim MyRelativePosition As Integer
        Dim MyCPStrings As New CPStrings
        Dim MyCPQueryHierarchies As New CPQueryHierarchies
        Dim MyHierarchy As Server.Heirarchy
        Dim MyParserHierarchy As QueryTableParserHeirarchy

        Select Case mvarDisplayMode

            Case DisplayModeEnum.dmFastMode, _
                 DisplayModeEnum.dmFullMode

                If Not CPRowQueryHierarchies Is Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                    'Add row dimensions
                    For Each MyHierarchy In CPRowQueryHierarchies
                        MyCPStrings.Add(MyHierarchy.UniqueName)
                    Next
                End If

            Case DisplayModeEnum.dmTableMode

                If Not mvarTableRowParser Is Nothing Then
                    If Not mvarTableRowParser.Hierarchies Is Nothing AndAlso mvarTableRowParser.Hierarchies.Count > 0 Then
                        'Add row dimensions
                        For Each MyParserHierarchy In mvarTableRowParser.Hierarchies
                            MyCPStrings.Add(MyParserHierarchy.Heirarchy.UniqueName)
                        Next
                    End If
                End If


        End Select

        If MyCPStrings.Count = 0 Then
            Return Nothing
        End If

        'Get Row Dimensions uniquename from Strings Collection
        For MyRelativePosition = 0 To MyCPStrings.Count - 1
            MyHierarchy = Nothing
            MyHierarchy = mvarSelectedCube.HeirarchyFromUniqueName(MyCPStrings(MyRelativePosition))
            If MyEliminateMeasure Then
                If Not MyHierarchy Is Nothing AndAlso MyHierarchy.IsMeasureHierarchy = False Then
                    MyCPQueryHierarchies.Add(MyHierarchy)
                End If
            Else
                If Not MyHierarchy Is Nothing Then
                    MyCPQueryHierarchies.Add(MyHierarchy)
                End If
            End If

        Next

        If MyCPQueryHierarchies.Count = 0 Then
            Return Nothing
        Else
            Return MyCPQueryHierarchies(0)
        End If

    End Function

    ''' <summary>
    ''' Builds an MDX set of the other members on the chosen axis. For each query hierarchy on that
    ''' axis it collects every member in the axis positions that belongs to that hierarchy, except
    ''' MyAdomdMember itself. Each non-empty group becomes one braced set, and the groups are
    ''' combined with nested CrossJoin.
    ''' </summary>
    Public Overridable Function GetFilterMdxCommand(ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyTableAxisIndex As TableAxisIndexEnum) As String

        'Declare variables
        Dim MyOrFilterCount As Integer
        Dim MyIndex As Integer

        Dim MyOrFilterCellMembers As New ArrayList
        Dim MyQueryAdomdCellMembers As QueryAdomdCellMembers
        Dim MyHierarchyToFind As Server.Heirarchy
        Dim MyAdomdMemberHierarchy As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPositionHierarchy As Microsoft.AnalysisServices.AdomdClient.Position

        Dim MyHierarchyToFind_2 As Server.Heirarchy
        Dim MyAdomdMemberHierarchy_2 As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPositionHierarchy_2 As Microsoft.AnalysisServices.AdomdClient.Position

        Dim MyMdxCommand As String
        Dim MyMdxCommand_Temp1 As String
        Dim MyMdxCommand_Temp2 As String
        Dim MyMdxCommand_ReplaceString As String

        'Select axis
        Select Case MyTableAxisIndex
            Case TableAxisIndexEnum.taiRow
                ' When the axis was never set or has no query hierarchies, no groups are formed
                ' and the method returns an empty string. The same happens for an axis value that
                ' is neither row nor column.
                If Not mvarRowAxis Is Nothing AndAlso Not CPRowQueryHierarchies Is Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                    For Each MyHierarchyToFind In CPRowQueryHierarchies

                        'Create Filter Collection
                        MyQueryAdomdCellMembers = New QueryAdomdCellMembers

                        'Get Members for Parent Hierarchy in Row Axis
                        For Each MyPositionHierarchy In mvarRowAxis.Positions
                            For Each MyAdomdMemberHierarchy In MyPositionHierarchy.Members
                                'Get Parent Hierarchy Name
                                If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMemberHierarchy).Equals(MyHierarchyToFind.UniqueName) _
                                    AndAlso MyAdomdMemberHierarchy.UniqueName.Equals(MyAdomdMember.UniqueName) = False Then
                                    ' A member that appears in several positions is offered to the
                                    ' group once per position.
                                    Call MyQueryAdomdCellMembers.Add(MyAdomdMemberHierarchy)
                                End If
                            Next
                        Next

                        'Add QueryAdomdCellMembers
                        If MyQueryAdomdCellMembers.Count > 0 Then
                            'Add Where members
                            Call MyOrFilterCellMembers.Add(MyQueryAdomdCellMembers)
                        End If
                    Next

                End If
            Case TableAxisIndexEnum.taiColumn
                ' Mirrors the row branch, walking the column axis positions and
                ' CPColumnQueryHierarchies.
                If Not mvarColumnAxis Is Nothing AndAlso Not CPColumnQueryHierarchies Is Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                    For Each MyHierarchyToFind_2 In CPColumnQueryHierarchies

                        'Create Filter Collection
                        MyQueryAdomdCellMembers = New QueryAdomdCellMembers

                        'Get Members for Parent Hierarchy in Column Axis
                        For Each MyPositionHierarchy_2 In mvarColumnAxis.Positions
                            For Each MyAdomdMemberHierarchy_2 In MyPositionHierarchy_2.Members
                                'Get Parent Hierarchy Name
                                If mvarSelectedCube.GetParentHeirarchyUniqueName(MyAdomdMemberHierarchy_2).Equals(MyHierarchyToFind_2.UniqueName) _
                                       AndAlso MyAdomdMemberHierarchy_2.UniqueName.Equals(MyAdomdMember.UniqueName) = False Then
                                    Call MyQueryAdomdCellMembers.Add(MyAdomdMemberHierarchy_2)
                                End If
                            Next
                        Next

                        'Add QueryAdomdCellMembers
                        If MyQueryAdomdCellMembers.Count > 0 Then
                            'Add Where members
                            Call MyOrFilterCellMembers.Add(MyQueryAdomdCellMembers)
                        End If
                    Next

                End If
        End Select

        'Get Mdx Command
        'Init variables
        MyMdxCommand = ""
        ' Tokens are joined with a trailing pipe delimiter. The whole string then goes through
        ' CommonRoutines.OptimizeMdxCommand before it is returned.
        If MyOrFilterCellMembers.Count > 0 Then
            Select Case MyOrFilterCellMembers.Count
                ' With one hierarchy the result is just that group's set, built as the tokens {,
                ' members, }.
                Case 1
                    MyMdxCommand &= "{|"
                    If CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).Count > 0 Then
                        MyMdxCommand &= CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).GetHeirarchyCommand
                        MyMdxCommand &= "|"
                    End If
                    MyMdxCommand &= "}|"

                Case 2
                    ' With two hierarchies the result is CrossJoin({first}, {second}), built token
                    ' by token.
                    MyMdxCommand &= "CrossJoin|"
                    MyMdxCommand &= "(|"
                    MyMdxCommand &= "{|"
                    If CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).Count > 0 Then
                        MyMdxCommand &= CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).GetHeirarchyCommand
                        MyMdxCommand &= "|"
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ",|"
                    MyMdxCommand &= "{|"
                    If CType(MyOrFilterCellMembers(1), QueryAdomdCellMembers).Count > 0 Then
                        MyMdxCommand &= CType(MyOrFilterCellMembers(1), QueryAdomdCellMembers).GetHeirarchyCommand
                        MyMdxCommand &= "|"
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ")|"

                ' With more than two hierarchies the first two are CrossJoined in Temp1, then each
                ' later group wraps the result in another CrossJoin. For example, four groups A to
                ' D open two extra CrossJoin( prefixes, giving
                ' CrossJoin(CrossJoin(CrossJoin(A,B),C),D).
                Case Is > 2
                    MyMdxCommand_Temp1 = ""
                    MyMdxCommand_Temp2 = ""
                    MyMdxCommand_ReplaceString = "Replace_String"

                    'Temp1
                    MyMdxCommand_Temp1 &= "CrossJoin|"
                    MyMdxCommand_Temp1 &= "(|"
                    MyMdxCommand_Temp1 &= "{|"
                    If CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).Count > 0 Then
                        MyMdxCommand_Temp1 &= CType(MyOrFilterCellMembers(0), QueryAdomdCellMembers).GetHeirarchyCommand
                        MyMdxCommand_Temp1 &= "|"
                    End If
                    MyMdxCommand_Temp1 &= "}|"
                    MyMdxCommand_Temp1 &= ",|"
                    MyMdxCommand_Temp1 &= "{|"
                    If CType(MyOrFilterCellMembers(1), QueryAdomdCellMembers).Count > 0 Then
                        MyMdxCommand_Temp1 &= CType(MyOrFilterCellMembers(1), QueryAdomdCellMembers).GetHeirarchyCommand
                        MyMdxCommand_Temp1 &= "|"
                    End If
                    MyMdxCommand_Temp1 &= "}|"
                    MyMdxCommand_Temp1 &= ")|"

                    MyOrFilterCount = MyOrFilterCellMembers.Count - 3
                    If MyOrFilterCount >= 0 Then

                        'Open the outer CrossJoins
                        For MyIndex = 2 To MyOrFilterCellMembers.Count - 1
                            MyMdxCommand &= "CrossJoin|"
                            MyMdxCommand &= "(|"
                        Next

                        'Main MdxCommand
                        MyMdxCommand &= MyMdxCommand_Temp1

                        'Filter Members
                        For MyIndex = 2 To MyOrFilterCellMembers.Count - 1
                            ' Each later group adds its set as the second argument of the next
                            ' CrossJoin and then closes it. This keeps the nesting order the same
                            ' as the order of the hierarchies on the axis.
                            MyMdxCommand &= ",|"
                            MyMdxCommand &= "{|"
                            If CType(MyOrFilterCellMembers(MyIndex), QueryAdomdCellMembers).Count > 0 Then
                                MyMdxCommand &= CType(MyOrFilterCellMembers(MyIndex), QueryAdomdCellMembers).GetHeirarchyCommand
                                MyMdxCommand &= "|"
                            End If
                            MyMdxCommand &= "}|"
                            MyMdxCommand &= ")|"
                        Next

                    End If

            End Select

            'Optimize Mdx Command
            MyMdxCommand = CommonRoutines.OptimizeMdxCommand(MyMdxCommand)

            Return MyMdxCommand

        Else

            ' No hierarchy produced any other member, so there is no filter to apply.
            Return String.Empty

        End If

    End Function

#End Region

End Class
