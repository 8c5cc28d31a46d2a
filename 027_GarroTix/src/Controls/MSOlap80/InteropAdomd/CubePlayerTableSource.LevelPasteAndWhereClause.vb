' Pastes a hierarchy taken from an external clipboard into the cube player grid, and builds slicer
' strings from the filter axis of the current result. The paste handler reads the shared
' PasteExternalHierarchy, PasteExternalMDX and PasteExternalWithMDX state. It picks an axis from
' the mouse position, asks the user where to place the hierarchy, then builds and runs the new MDX
' through GetAddDimensionMdx and LetsExecute. The three where-clause functions walk
' QueryTableResult.CellSet.FilterAxis and join member unique names with " ,|". Members in the
' hierarchy of the given level or clipboard member are left out.
Imports GarroTix.Common

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Orion

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region "  Works For Play SUMA, AVG  "

#End Region

#Region "  We Paste From External As Addheirarchy Only In rows"
        ''' <summary>
        ''' Handles the paste key on a level. It always replaces mvarQueryInternalBase with a new
        ''' paste history entry, even when the user cancels a dialog later on. MDX is built and run
        ''' only when PasteExternalMDX is non-empty.
        ''' </summary>
        Private Sub OnLevelClicked_CTRL_V(ByVal MySender As Object, ByVal e As EventArgs)
            Dim TempQueryTableResult As QueryTableResult
            Dim SourceLevelForFilter As Level = Nothing

            Dim PasteExternalHierarchyMDX As String = ""
            Dim MannullyMDX As String = ""
            Dim MyAxisIndex As TableAxisIndexEnum
            Dim CheckClipBoardWithOldSyntax As Boolean = False
            Dim MyPasteHierarchy As Heirarchy = Nothing
            Dim SourceHierarchyForName As Heirarchy = Nothing

            Dim MannullyDimensionName As String = ""

            ' The history entry is assigned before any dialog, so an Exit Sub on cancel still
            ' leaves this entry in place.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ildtPaste)
            mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD
            mvarQueryInternalBase.ItemUniqueName = My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & _
                                                 My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD & _
                                                 ")"

            ' The grid position decides the axis. For example, with FixedRowCount = 2, MouseRow 1
            ' over a data column gives Column, while MouseRow 5 gives Roue whatever the column.
            If MouseRow < QueryTableResult.FixedRowCount AndAlso GridQueryControl.Col >= QueryTableResult.FixedColumnCount Then
                MyAxisIndex = TableAxisIndexEnum.Column
            Else
                If MouseRow >= QueryTableResult.FixedRowCount Then
                    MyAxisIndex = TableAxisIndexEnum.Roue
                Else
                    ' The top-left fixed corner also maps to the column axis, so every MouseRow
                    ' below FixedRowCount ends up on Column.
                    If MouseRow < QueryTableResult.FixedRowCount AndAlso GridQueryControl.Col < QueryTableResult.FixedColumnCount Then
                        MyAxisIndex = TableAxisIndexEnum.Column
                    End If

                End If

            End If

            ' The same hierarchy is kept twice: SourceHierarchyForName only gates the placement
            ' dialogs, while MyPasteHierarchy goes to the MDX builder.
            SourceHierarchyForName = PasteExternalHierarchy


            PasteExternalHierarchyMDX = PasteExternalMDX

            MyPasteHierarchy = PasteExternalHierarchy



            ' When table operations are active and the style holds a base MDX, the new dimension
            ' is added to a result rebuilt from that base query rather than to the displayed one.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim MyClipBoardMDX As String
                MyClipBoardMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The rebuilt result reuses the live row and column hierarchy collections and
                ' takes over the live display mode and operations list.
                TempQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, MyClipBoardMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                TempQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
                TempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    ' Measures whose captions contain SUMA_STRING or AVG_STRING are skipped. Any
                    ' exception ends the copy silently, keeping only the measures added so far.
                    For Each objItem As QueryMeasure In QueryTableResult.QueryMeasures
                        If objItem.MeasureCaption.Contains(SUMA_STRING) OrElse objItem.MeasureCaption.Contains(AVG_STRING) Then
                        Else
                            TempQueryTableResult.QueryMeasures.Add(objItem)

                        End If

                    Next
                Catch ex As Exception
                End Try

            Else
                ' Without a base MDX, the live result itself builds the new query.
                TempQueryTableResult = Me.QueryTableResult
            End If
            If Not PasteExternalHierarchyMDX = "" Then
                ' MyMode 1 stands for the second option of the placement dialog (right or bottom).
                ' It becomes 0 when the first option is chosen or the target axis is still empty.
                ' With no pasted hierarchy it stays 1 and no dialog appears.
                Dim MyMode As Integer = 1
                If Not SourceHierarchyForName Is Nothing Then
                    Select Case MyAxisIndex
                        Case TableAxisIndexEnum.Roue
                            '**************************************************************
                            'CP-818 Whereclause lost with adding dimenion to rows
                            '**************************************************************
                            If Me.QueryTableResult.CPRowQueryHierarchies.Count = 0 Then
                                ' The non-empty question is asked only for an empty row axis. Yes
                                ' sets the flag that is passed to GetAddDimensionMdx.
                                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00003_APPLY_NONEMPTY_IN_ROWS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                    CheckClipBoardWithOldSyntax = True
                                End If
                            End If
                            If Me.QueryTableResult.CPRowQueryHierarchies.Count >= 1 Then
                                ' Cancelling the row placement dialog leaves the handler, so no
                                ' MDX is built or executed.
                                Using MyForm As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectOption("CubePlayer", "R", My.Resources.Resources.AddToRowsLeft, My.Resources.Resources.AddRowsRight)
                                    If Not MyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                        Exit Sub
                                    End If
                                    If MyForm.FirstSelected Then
                                        MyMode = 0
                                    End If
                                End Using
                            Else
                                ' With no row hierarchies yet there is nothing to place beside, so
                                ' mode 0 is used without asking.
                                MyMode = 0
                            End If


                        Case TableAxisIndexEnum.Column
                            If Me.QueryTableResult.CPColumnQueryHierarchies.Count >= 1 Then
                                ' Column placement works like rows but never asks the non-empty
                                ' question; cancelling here also ends the handler.
                                Using MyForm As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectOption("CubePlayer", "C", My.Resources.Resources.AddToColumnsTop, My.Resources.Resources.AddToColumnsBottom)
                                    If Not MyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                        Exit Sub
                                    End If
                                    If MyForm.FirstSelected Then
                                        MyMode = 0
                                    End If
                                End Using
                            Else
                                MyMode = 0
                            End If
                    End Select

                End If

                ' The MDX is built from TempQueryTableResult, with the chosen axis and mode.
                MannullyMDX = TempQueryTableResult.GetAddDimensionMdx(MyPasteHierarchy, PasteExternalHierarchyMDX, PasteExternalWithMDX, MyAxisIndex, CheckClipBoardWithOldSyntax, MyMode)
                MannullyMDX = CommonRoutines.OptimizeMdxCommand(MannullyMDX)
            End If
            If Not SourceLevelForFilter Is Nothing Then
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ildtPaste)
                ' When a level's hierarchy differs from its dimension, the history names combine
                ' dimension and hierarchy; otherwise the dimension alone is used.
                If Not SourceLevelForFilter.DimensionUniqueName = SourceLevelForFilter.HierarchyUniqueName Then
                    mvarQueryInternalBase.ShortName = SourceLevelForFilter.Dimension.Name & "." & SourceLevelForFilter.Heirarchy.Name
                    mvarQueryInternalBase.ItemUniqueName = SourceLevelForFilter.Dimension.UniqueName & "." & _
                                                           SourceLevelForFilter.Heirarchy.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & _
                                                         "(" & SourceLevelForFilter.Caption & " from " & _
                                                         mvarQueryInternalBase.ShortName & " )"
                Else
                    mvarQueryInternalBase.ShortName = SourceLevelForFilter.Dimension.Name
                    mvarQueryInternalBase.ItemUniqueName = SourceLevelForFilter.Dimension.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & _
                                                         "(" & SourceLevelForFilter.Caption & " from " & _
                                                         mvarQueryInternalBase.ShortName & " )"

                End If

            End If

            If Not MannullyMDX = "" Then
                ' Nothing runs when no MDX was built, which happens when the pasted MDX was empty.
                LetsExecute(MannullyMDX)
            End If
        End Sub

        ''' <summary>
        ''' Creates WhereClause From Slice 
        ''' </summary>
        Friend Overloads Function GetWhereClause(ByRef MyLevel As Level) As String
            ' Every guard returns the empty string. Callers therefore get "" both when there is no
            ' slicer and when no member qualifies.
            Dim ReturnString As String = ""

            If QueryTableResult Is Nothing Then
                Return ReturnString
            End If


            If mvarCurrentCube Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet.FilterAxis Is Nothing Then
                Return ReturnString
            End If
            ' Each filter-axis member is kept only if its hierarchy differs from MyLevel's and its
            ' unique name appears as text in the current WhereClause. Members are joined with "
            ' ,|". For example, filter members [A].[x] and [C].[z], both in WhereClause and
            ' outside MyLevel's hierarchy, give "[A].[x] ,|[C].[z]". A member is written once, though
            ' a slicer of several tuples repeats it in each position.
            For Each CurPosition As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                For Each CurMember As Microsoft.AnalysisServices.AdomdClient.Member In CurPosition.Members
                    ' A member whose level the cube cannot resolve gives Nothing here. It is then
                    ' never treated as part of MyLevel's hierarchy and is kept if the WhereClause
                    ' text contains it.
                    Dim SourceLevelForFilter As Level = mvarCurrentCube.LevelFromUniqueName(CurMember.LevelName)
                    Dim IsSpecialLevel As Boolean = False

                    If Not SourceLevelForFilter Is Nothing AndAlso _
                                              SourceLevelForFilter.Heirarchy.UniqueName.Equals(MyLevel.Heirarchy.UniqueName) Then
                        IsSpecialLevel = True
                    End If

                    If Not IsSpecialLevel AndAlso QueryTableResult.WhereClause.Contains(CurMember.UniqueName) AndAlso _
                       Array.IndexOf(Split(ReturnString, " ,|"), CurMember.UniqueName) < 0 Then
                        If Not ReturnString = "" Then
                            ReturnString &= " ,|"
                        End If
                        ReturnString &= CurMember.UniqueName

                    End If

                Next

            Next
            If Not ReturnString = "" Then
                Return ReturnString
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Starts the result with the clipboard member's own unique name, then appends filter
        ''' members outside its hierarchy that appear in WhereClause. For example, clipboard member
        ''' [P].[a] and slicer member [A].[x] give "[P].[a] ,|[A].[x]". Unlike the level overload,
        ''' there is no duplicate check, so a member repeated across slicer tuples is appended each
        ''' time.
        ''' </summary>
        Friend Overloads Function GetWhereClause(ByRef MyQueryClipBoardMember As QueryClipBoardMember) As String
            Dim ReturnString As String = ""

            If QueryTableResult Is Nothing Then
                Return ReturnString
            End If


            If mvarCurrentCube Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet.FilterAxis Is Nothing Then
                Return ReturnString
            End If
            ' The seed is set only after the guards. With no cell set or filter axis the result is
            ' "", not the member's name.
            ReturnString = MyQueryClipBoardMember.UniqueName
            For Each CurPosition As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                For Each CurMember As Microsoft.AnalysisServices.AdomdClient.Member In CurPosition.Members
                    Dim SourceLevelForFilter As Level = mvarCurrentCube.LevelFromUniqueName(CurMember.LevelName)
                    Dim IsSpecialLevel As Boolean = False

                    If Not SourceLevelForFilter Is Nothing AndAlso _
                                              SourceLevelForFilter.Heirarchy.UniqueName.Equals(MyQueryClipBoardMember.Level.Heirarchy.UniqueName) Then
                        IsSpecialLevel = True
                    End If

                    If Not IsSpecialLevel AndAlso QueryTableResult.WhereClause.Contains(CurMember.UniqueName) Then
                        If Not ReturnString = "" Then
                            ReturnString &= " ,|"
                        End If
                        ReturnString &= CurMember.UniqueName
                    End If
                Next
            Next
            If Not ReturnString = "" Then
                Return ReturnString
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Used such a way Take just the Whereclause For Another heirarchy In The filter axis , Does Not or heirarchy The members of Same Heirarchy
        ''' </summary>
        Friend Function GetSpecialWhereClause(ByRef MyQueryClipBoardMember As QueryClipBoardMember) As String
            ' Joins every filter-axis member outside the clipboard member's hierarchy, whether or
            ' not WhereClause contains it. Nothing is seeded and duplicates are not removed.
            Dim ReturnString As String = ""

            If QueryTableResult Is Nothing Then
                Return ReturnString
            End If

            If mvarCurrentCube Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet Is Nothing Then
                Return ReturnString
            End If
            If QueryTableResult.CellSet.FilterAxis Is Nothing Then
                Return ReturnString
            End If
            For Each CurPosition As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                For Each CurMember As Microsoft.AnalysisServices.AdomdClient.Member In CurPosition.Members

                    Dim SourceLevelForFilter As Level = mvarCurrentCube.LevelFromUniqueName(CurMember.LevelName)
                    Dim IsSpecialLevel As Boolean = False

                    If Not SourceLevelForFilter Is Nothing AndAlso _
                                              SourceLevelForFilter.Heirarchy.UniqueName.Equals(MyQueryClipBoardMember.Level.Heirarchy.UniqueName) Then
                        IsSpecialLevel = True
                    End If

                    ' Members whose level cannot be resolved also count as outside the hierarchy,
                    ' so they are always included.
                    If Not IsSpecialLevel Then
                        If Not ReturnString = "" Then
                            ReturnString &= " ,|"
                        End If
                        ReturnString &= CurMember.UniqueName
                    End If


                Next
            Next
            If Not ReturnString = "" Then
                Return ReturnString
            End If
            Return ""
        End Function

#End Region

    End Class

End Namespace
