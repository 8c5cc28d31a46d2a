' Ribbon and menu click handlers on the main form that act on whichever document is active in the
' docking manager. Each handler first requires an active document whose form has a non-null Tag.
' It then reads that form's full type name and picks a branch by exact string comparison. The four
' graph handlers flip one boolean axis setting (X or Y visibility, X or Y reversal) on the
' document's 2D graph source, calling SetGraph2DSettings(False) before the flip and
' SetGraph2DSettings(True) after it. The local cube and cell properties handlers act only on the
' query designer document, need its table source, and end by setting the main form's cursor back
' to the default.
Imports C1.Win.C1Ribbon

Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region "Menu DATA"

#Region "Graph"

    ''' <summary>
    ''' Flips AxisXVisible on the active document's 2D graph. The value is read into AxisVisible and
    ''' written back negated, so a True axis becomes False and the next click makes it True again.
    ''' There is no fixed target state; the result depends only on the graph's current value.
    ''' </summary>
    Private Sub OnMenuGraph2DShowAxisX(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShowAxisX.Click

        Dim AxisVisible As Boolean
        Dim sDocClass As String

        ' The empty branches act as the guard. With no active document, or with a form whose Tag
        ' is Nothing, the handler does nothing at all, not even the SetGraph2DSettings calls.
        If DockingManager.ActiveDocument Is Nothing Then

        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

        Else
            ' Called with False before the type dispatch and with True at the end of the Else
            ' branch. The pair runs on every click that passes the guards, even when the type name
            ' matches no branch or the graph has no selected measure.
            Call SetGraph2DSettings(False)

            ' The type name comes from DockHandler.Form, while the casts below apply to
            ' ActiveDocument itself. The branches rely on both referring to a form of the same
            ' class.
            sDocClass = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            ' Exact FullName comparison: a subclass, or a renamed class or namespace, matches none
            ' of these strings. Such a click then passes through with only the SetGraph2DSettings
            ' pair run.
            If (sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource") Then
                ' Each branch repeats the same two checks: the document must have a graph source,
                ' and that graph must have a SelectedMeasure. If either is Nothing, the axis
                ' setting is left unchanged.
                If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        ' Read and negate are two statements on the same property; with
                        ' AxisXVisible True, this branch stores False.
                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisXVisible
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisXVisible = Not AxisVisible

                    End If
                End If

            ElseIf (sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource") Then
                ' The designer document is reached through the FormQueryResultsSource type of the
                ' Forms.MSOlap80.InteropAdomd namespace, not through FormQueryDesignerSource.
                ' CType succeeds only if the active document converts to that type; otherwise it
                ' raises InvalidCastException.
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXVisible
                        CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXVisible = Not AxisVisible

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                ' Here the unqualified FormQueryResultsSource name is resolved from the enclosing
                ' namespace and the imports. The designer branch above instead names the
                ' InteropAdomd type explicitly.
                If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXVisible
                        CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXVisible = Not AxisVisible

                    End If
                End If


            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                ' Static report documents, single source and multi source, follow the same guarded
                ' toggle; only the cast type differs between branches.
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisXVisible
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisXVisible = Not AxisVisible

                    End If
                End If
            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisXVisible
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisXVisible = Not AxisVisible

                    End If
                End If
            End If

            ' Closes the pair begun before the dispatch, and also runs when nothing was toggled.
            Call SetGraph2DSettings(True)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the X-axis visibility handler, but it reads and negates AxisYVisible; with
    ''' AxisYVisible False, a click stores True.
    ''' </summary>
    Private Sub OnMenuGraph2DShowAxisY(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShowAxisY.Click

        Dim AxisVisible As Boolean
        Dim sDocClass As String

        If DockingManager.ActiveDocument Is Nothing Then

        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

        Else
            ' No path returns early between this False call and the True call at the end of the
            ' Else branch, so the pair always completes once started.
            Call SetGraph2DSettings(False)
            sDocClass = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            ' These are the same five class names as in the other graph handlers. A new document
            ' class needs a branch here and in each of the other three graph handlers, or this
            ' command ignores it.
            If sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisYVisible
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisYVisible = Not AxisVisible

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                ' The designer branch again uses the InteropAdomd FormQueryResultsSource cast for
                ' both null checks and for the toggle.
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYVisible
                        CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYVisible = Not AxisVisible

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYVisible
                        CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYVisible = Not AxisVisible

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisYVisible
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisYVisible = Not AxisVisible

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisVisible = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisYVisible
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisYVisible = Not AxisVisible

                    End If
                End If
            End If

            Call SetGraph2DSettings(True)
        End If
    End Sub

    ''' <summary>
    ''' Flips AxisXReversed instead of a visibility flag. The guards, the dispatch and the
    ''' SetGraph2DSettings bracket match the visibility handlers; only the property read and written
    ''' differs.
    ''' </summary>
    Private Sub OnMenuGraph2DShowAxisXReversed(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShowAxisXReversed.Click

        Dim AxisReversed As Boolean
        Dim sDocClass As String

        If DockingManager.ActiveDocument Is Nothing Then

        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

        Else
            Call SetGraph2DSettings(False)
            sDocClass = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        ' With AxisXReversed False, AxisReversed is False and True is stored; a
                        ' second click stores False again.
                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisXReversed
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisXReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXReversed
                        CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXReversed
                        CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisXReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisXReversed
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisXReversed = Not AxisReversed

                    End If
                End If
            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisXReversed
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisXReversed = Not AxisReversed

                    End If
                End If
            End If

            ' Runs once per click that passed the guards, after at most one branch has toggled.
            Call SetGraph2DSettings(True)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Creates a local cube from the active document, and only when its form is a
    ''' FormQueryDesignerSource. Other document classes go straight to the cursor reset.
    ''' </summary>
    Private Sub OnMenuCreateLocalCube(ByVal sender As Object, ByVal e As EventArgs) Handles RBCLCube.Click

        Dim sFullName As String

        If DockingManager.ActiveDocument Is Nothing Then
        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
        Else
            sFullName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            ' Unlike the graph handlers, there is a single branch and no SetGraph2DSettings
            ' bracket.
            If sFullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                ' The null check reads CubePlayerResultsTableSource through the InteropAdomd
                ' FormQueryResultsSource type, while the call below casts to
                ' FormQueryDesignerSource. The active document must therefore convert to both
                ' types.
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).LOCAL_CUBE_CreateLocalCube()
                End If
            End If

            ' Sets the cursor back to the default after the branch, whether or not a cube was
            ' created. It is skipped only when the guard found no usable document.
            MainForm.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Runs the cell properties selection on the designer document, passing both image lists from
    ''' MainForm. It then sets the ribbon button's pressed state from the document's
    ''' IsUseCell_Properties flag.
    ''' </summary>
    Private Sub OnMenuCellProperties(ByVal sender As Object, ByVal e As EventArgs) Handles RBCellProperties.Click
        Dim ImageList16 As ImageList
        Dim ImageList16Olap As ImageList

        Dim sFullName As String

        If DockingManager.ActiveDocument Is Nothing Then
        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
        Else
            ' The image lists are read from MainForm only after the guards pass, and are passed to
            ' CELL_PROPERTIES_Select as they are.
            ImageList16 = MainForm.ImageList16
            ImageList16Olap = MainForm.ImageList16Olap

            sFullName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            If sFullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CELL_PROPERTIES_Select(ImageList16, ImageList16Olap)
                    ' Pressed reflects the document's flag as it stands after the selection,
                    ' rather than flipping on each click. If the document is not a designer, or it
                    ' has no table source, Pressed keeps its previous state.
                    If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).IsUseCell_Properties = True Then
                        RBCellProperties.Pressed = True
                    Else
                        RBCellProperties.Pressed = False
                    End If
                End If
            End If

            ' Same cursor reset as the local cube handlers, run for every document that passed the
            ' guards.
            MainForm.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Edits the designer document's local cube. It is gated exactly like the create handler:
    ''' designer class name, non-null table source, then the cursor reset.
    ''' </summary>
    Private Sub OnMenuEditLocalCube(ByVal sender As Object, ByVal e As EventArgs) Handles RBCLCubeEdit.Click

        Dim sFullName As String

        If DockingManager.ActiveDocument Is Nothing Then
        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
        Else
            sFullName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            If sFullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).LOCAL_CUBE_EditLocalCube()
                End If
            End If

            ' Reached even when the class name differs or the table source is Nothing.
            MainForm.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Last of the four axis toggles: it negates AxisYReversed on the active graph, inside the same
    ''' guards and SetGraph2DSettings bracket as the others.
    ''' </summary>
    Private Sub OnMenuGraph2DShowAxisYReversed(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShowAxisYReversed.Click

        Dim AxisReversed As Boolean
        Dim sDocClass As String

        If DockingManager.ActiveDocument Is Nothing Then

        ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

        Else
            Call SetGraph2DSettings(False)
            sDocClass = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        ' AxisYReversed True becomes False here, and the reverse on the next
                        ' click.
                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisYReversed
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.AxisYReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                ' Same InteropAdomd cast as the other designer branches; the cast must succeed
                ' before any null check can run.
                If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYReversed
                        CType(DockingManager.ActiveDocument, Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYReversed
                        CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.AxisYReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisYReversed
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.AxisYReversed = Not AxisReversed

                    End If
                End If

            ElseIf sDocClass = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then

                        AxisReversed = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisYReversed
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.AxisYReversed = Not AxisReversed

                    End If
                End If
            End If

            ' Final True call of the bracket, reached on every path through the Else branch.
            Call SetGraph2DSettings(True)
        End If

    End Sub

#End Region

End Class
End Namespace
