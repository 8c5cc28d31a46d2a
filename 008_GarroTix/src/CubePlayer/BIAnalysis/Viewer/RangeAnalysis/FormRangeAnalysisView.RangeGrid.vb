' The range grid's clicks and the settings panel of the view, as FormRangeAnalysisViewStatic.Run.vb (kept
' for the SG4 version only) has them for the Static view.
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Public Class FormRangeAnalysisView

        ''' <summary>
        ''' Clicks on the header row or on column 0 are dropped after the first sync. The first
        ''' CheckValues call stores the current check marks and loads the row that is now current
        ''' into the settings panel. The second call runs after column 2 is flipped, so the new
        ''' value reaches the Range's IsSelected and the button states follow it.
        ''' </summary>
        Private Sub OnGridRangeMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridRange.MouseUp
            Dim MyMouseRow As Integer = Me.GridRange.MouseRow
            Dim MyMouseColumn As Integer = Me.GridRange.MouseCol

            Call Me.CheckValues()

            If MyMouseRow <= 0 Then Exit Sub
            If MyMouseColumn <= 0 Then Exit Sub

            If MyMouseColumn = 2 Then
                Dim myIsSelected As Boolean

                ' Selecting the clicked cell first makes its row current, so the later CheckValues
                ' call loads this row's Range into the panel.
                Me.GridRange.Select(MyMouseRow, MyMouseColumn)

                ' CBool of an empty cell gives False, so an unset check becomes True on the first
                ' click.
                myIsSelected = CBool(Me.GridRange(MyMouseRow, 2))
                Me.GridRange(MyMouseRow, 2) = Not myIsSelected
            End If

            Call Me.CheckValues()

        End Sub

        ''' <summary>
        ''' Copies every data row's check cell (column 2) into the exact Range held in that row's
        ''' UserData. It then enables the settings panel, and fills it from the current row, only
        ''' when a data row is current. Both Try blocks swallow errors, so the button states are
        ''' still set when the first part fails. mvarIsPreparingRangeGrid stays raised for the whole
        ''' call.
        ''' </summary>
        Private Sub CheckValues()
            mvarIsPreparingRangeGrid = True

            Try

                If Me.GridRange.Rows.Count > 1 Then
                    Dim myIndex As Integer
                    Dim myRange As Range

                    For myIndex = 1 To Me.GridRange.Rows.Count - 1
                        If Not CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                            CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(Range) Then
                            myRange = CType(CType(Me.GridRange.Rows(myIndex), C1.Win.C1FlexGrid.RowCol).UserData, Range)
                            myRange.IsSelected = CBool(Me.GridRange(myIndex, 2))
                        End If
                    Next myIndex
                End If

                If Me.GridRange.Row <= 0 Then
                    Me.PanelRangeSettings.Enabled = False

                Else
                    Me.PanelRangeSettings.Enabled = True
                    Call Me.InitialiseSelectedItem()

                End If
            Catch ex As Exception

            End Try

            Try

                Me.RBCheckAll.Enabled = (Me.GridRange.Rows.Count > 1)
                Me.RBUncheckAll.Enabled = (Me.GridRange.Rows.Count > 1)
                ' This runs after the panel's EnabledChanged handler has set the delete button, so
                ' this rule decides the button's final state.
                Me.RBDeleteRange.Enabled = (Me.GridRange.Rows.Count > 1 AndAlso Me.GridRange.Row > 0)

            Catch ex As Exception

            End Try

            mvarIsPreparingRangeGrid = False

        End Sub

        Private Sub InitialiseSelectedItem()
            Dim myRange As Range

            Try
                If Not CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData Is Nothing AndAlso _
                                                                       CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData.GetType Is GetType(Range) Then
                    myRange = CType(CType(Me.GridRange.Rows(Me.GridRange.Row), C1.Win.C1FlexGrid.RowCol).UserData, Range)

                    Me.txtGroupName.Text = myRange.Name
                    Me.TextBoxMinimumFontHeader.Font = myRange.Font
                    Me.TextBoxMinimumFontHeader.Text = myRange.Font.FontFamily.Name

                    Me.TextBoxMinimumBackColorHeader.BackColor = myRange.BackColor
                    Me.TextBoxMinimumForeColorHeader.BackColor = myRange.ForeColor

                    Me.C1MinimumValue.Value = myRange.LowValue
                    Me.C1MaximumValue.Value = myRange.HighValue
                End If

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Keeps the delete button in step with the panel outside the first pass. When the change
        ''' comes from CheckValues, CheckValues sets the button again right after.
        ''' </summary>
        Private Sub PanelRangeSettings_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelRangeSettings.EnabledChanged

            If mvarFirstPass Then Exit Sub

            Me.RBDeleteRange.Enabled = Me.PanelRangeSettings.Enabled

        End Sub

    End Class
End Namespace
