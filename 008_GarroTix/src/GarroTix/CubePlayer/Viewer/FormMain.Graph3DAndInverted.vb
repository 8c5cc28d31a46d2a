' Handles two Graph2D menu commands on the main form: one toggles the 3D view and the other
' toggles the inverted view of the chart in the active docked document. Both handlers choose the
' graph source by the exact runtime type name of the active document's form. They act only when
' that source and its selected measure are set, and they wrap the change between
' SetGraph2DSettings(False) and SetGraph2DSettings(True). The inverted toggle also turns the saved
' data-label compass value by two steps within 0 to 7 through
' OnMenuGraph2DShowInvertedReturnDataLabelCompass. It then pushes that value onto the chart's
' labels through OnMenuGraph2DShowInverted_NewDataLabelCompass and finally calls
' OnMenuViewGraph2DSettings_NoClick.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
  Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Pannels & toolbars management "
#End Region

#Region " Form Management "
#Region " Menu and toolbar managment "
#Region " Menu & Toolbar - Dashboard Source "
#Region " Menu & Toolbar - Dashboard Source - Graph2D Settings "
#Region " Menu & Toolbar - Dashboard Source - Graph2D Settings - Show 3D "
  ''' <summary>
  ''' Flips Show3D on the active document's graph source. Nothing happens when there is no active
  ''' document or its form has no Tag. A form whose type name matches none of the five cases still
  ''' passes through the SetGraph2DSettings(False)/(True) pair, with no change in between.
  ''' </summary>
  Private Sub OnMenuGraph2DShow3D(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShow3D.Click
    If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
    If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

    Me.SetGraph2DSettings(False)
    ' The match is on the exact full type name of DockHandler.Form, while the casts below are
    ' applied to ActiveDocument itself, so a form of a derived type falls through every case.
    Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
      Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          ' The toggle needs both a graph source and a selected measure; a source with no selected
          ' measure is left as it is.
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            ' Reads the current value and writes its negation, so running the command twice
            ' returns Show3D to where it started.
            Dim Show3D As Boolean = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D
            CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D = Not Show3D
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            Dim Show3D As Boolean = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D
            CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D = Not Show3D
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            Dim Show3D As Boolean = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D
            CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).Show3D = Not Show3D
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          ' These two static report forms expose the graph source without the
          ' CubePlayerGraph2DSource cast used for the other three forms.
          If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
            Dim Show3D As Boolean = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.Show3D
            CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.Show3D = Not Show3D
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
            Dim Show3D As Boolean = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.Show3D
            CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.Show3D = Not Show3D
          End If
        End If
    End Select
    ' Reached on every path past the two guards at the top, unless one of the calls above throws.
    Me.SetGraph2DSettings(True)
  End Sub
#End Region

#Region " Menu & Toolbar - Dashboard Source - Graph2D Settings - Show Inverted "
  ''' <summary>
  ''' Rotates a compass value by two steps within the ring 0 to 7. mystatus is the ShowInverted
  ''' value read before the toggle. When it is False the result is (c+2) mod 8, e.g. 3 gives 5 and 6
  ''' gives 0. When it is True the result is (c+6) mod 8, i.e. back two, e.g. 5 gives 3 and 0 gives
  ''' 6. The two directions undo each other, so inverting twice restores the starting compass.
  ''' </summary>
  Private Function OnMenuGraph2DShowInvertedReturnDataLabelCompass(ByVal mystatus As Boolean, ByVal compass As Integer) As Integer
    If Not mystatus Then
      If compass = 0 Then
        compass = 2
      ElseIf compass = 1 Then
        compass = 3
      ElseIf compass = 2 Then
        compass = 4
      ElseIf compass = 3 Then
        compass = 5
      ElseIf compass = 4 Then
        compass = 6
      ElseIf compass = 5 Then
        compass = 7
      ElseIf compass = 6 Then
        compass = 0
      ElseIf compass = 7 Then
        compass = 1
      ElseIf compass = 8 Then
        compass = 8
      ElseIf compass = 9 Then
        compass = 9
      ElseIf compass = 10 Then
        compass = 10
      End If
    Else
      If compass = 0 Then
        compass = 6
      ElseIf compass = 1 Then
        compass = 7
      ElseIf compass = 2 Then
        compass = 0
      ElseIf compass = 3 Then
        compass = 1
      ElseIf compass = 4 Then
        compass = 2
      ElseIf compass = 5 Then
        compass = 3
      ElseIf compass = 6 Then
        compass = 4
      ElseIf compass = 7 Then
        compass = 5
      ElseIf compass = 8 Then
        compass = 8
      ElseIf compass = 9 Then
        compass = 9
      ElseIf compass = 10 Then
        compass = 10
      End If
    End If
    Return compass
  End Function

  ''' <summary>
  ''' Sets the label's Compass by casting the integer straight to LabelCompassEnum for 0 to 7 and
  ''' 10, but crosses 8 and 9: an input of 8 writes enum value 9, and 9 writes 8. Any other input
  ''' leaves the label untouched. The same label object that came in is returned.
  ''' </summary>
  Private Function OnMenuGraph2DShowInverted_NewDataLabelCompass(ByVal myLabel As C1.Win.C1Chart.Label, ByVal compass As Integer) As C1.Win.C1Chart.Label
    ' A failure while setting Compass is caught and ignored, so the label keeps its previous
    ' compass and is still returned.
    Try
      If compass = 0 Then
        myLabel.Compass = CType(0, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 1 Then
        myLabel.Compass = CType(1, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 2 Then
        myLabel.Compass = CType(2, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 3 Then
        myLabel.Compass = CType(3, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 4 Then
        myLabel.Compass = CType(4, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 5 Then
        myLabel.Compass = CType(5, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 6 Then
        myLabel.Compass = CType(6, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 7 Then
        myLabel.Compass = CType(7, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 8 Then
        ' The only crossed pair; every other handled value passes through with the same number.
        myLabel.Compass = CType(9, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 9 Then
        myLabel.Compass = CType(8, C1.Win.C1Chart.LabelCompassEnum)
      ElseIf compass = 10 Then
        myLabel.Compass = CType(10, C1.Win.C1Chart.LabelCompassEnum)
      End If
    Catch ex As Exception

    End Try
    Return myLabel
  End Function

  ''' <summary>
  ''' Flips ShowInverted on the active document's graph source. When the chart has a label
  ''' collection, it also rotates the stored label compass and applies it to each label. The guards
  ''' and the type-name dispatch are the same as in the Show3D handler.
  ''' </summary>
  Private Sub OnMenuGraph2DShowInverted(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DShowInverted.Click
    ' Both locals are shared by all cases; compass stays 0 whenever no case reaches the label
    ' step.
    Dim compass As Integer = 0
    Dim CP3Label As C1.Win.C1Chart.Label = Nothing

    If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
    If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

    Me.SetGraph2DSettings(False)
    Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
      Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            Dim myForm As FormQueryDashboardSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)
            ' ShowInverted keeps the value from before the toggle, and that value sets the
            ' rotation direction: False turns the compass forward two steps, True turns it back
            ' two.
            Dim ShowInverted As Boolean = CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted
            CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted = Not ShowInverted
            ' Both ChartLabels and its LabelsCollection must exist. Otherwise the stored compass
            ' and the labels are left unchanged and only ShowInverted is toggled.
            If CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then
              ' Worked example: a stored compass of 7 with ShowInverted False becomes (7+2) mod 8
              ' = 1. That 1 is written to the settings and onto each label, and the next toggle,
              ' now with ShowInverted True, turns 1 back to 7.
              compass = CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass
              compass = Me.OnMenuGraph2DShowInvertedReturnDataLabelCompass(ShowInverted, compass)
              ' Writing the rotated value back keeps the saved setting in step with the labels,
              ' and the next toggle reads it as its starting point.
              CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = compass
              ' An exception inside the loop silently ends it. Labels already visited keep the new
              ' compass, while the stored setting has already moved.
              Try
                For Each CP3Label In CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                  ' The label is changed in place and the returned reference is the same object,
                  ' so assigning it back to the loop variable has no further effect.
                  CP3Label = Me.OnMenuGraph2DShowInverted_NewDataLabelCompass(CP3Label, compass)
                Next
              Catch ex As Exception
              End Try
            End If
            ' Writes the same negated value already set before the label step, this time after the
            ' labels have been updated.
            CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted = Not ShowInverted
          End If
        End If
      ' Here the toggle is written before myForm is taken; the order of toggle, label step, then
      ' second write matches the dashboard case.
      Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            Dim ShowInverted As Boolean = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted
            CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted = Not ShowInverted
            Dim myForm As FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
            If CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then
              compass = CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass
              compass = Me.OnMenuGraph2DShowInvertedReturnDataLabelCompass(ShowInverted, compass)
              CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = compass
              Try
                For Each CP3Label In CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                  CP3Label = Me.OnMenuGraph2DShowInverted_NewDataLabelCompass(CP3Label, compass)
                Next
              Catch ex As Exception
              End Try
            End If
            CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted = Not ShowInverted
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
            Dim myForm As FormQueryResultsSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource)
            ' For this source ShowInverted is not written before the label step, so the final
            ' assignment below is the only toggle. The rotation still uses the value read here,
            ' before the toggle.
            Dim ShowInverted As Boolean = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted
            If CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then
              compass = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass
              compass = Me.OnMenuGraph2DShowInvertedReturnDataLabelCompass(ShowInverted, compass)
              CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = compass
              Try
                For Each CP3Label In CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                  CP3Label = Me.OnMenuGraph2DShowInverted_NewDataLabelCompass(CP3Label, compass)
                Next
              Catch ex As Exception
              End Try
            End If
            ' The single write of the toggled value for the results source, made after the labels
            ' are updated.
            CType(myForm.CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowInverted = Not ShowInverted
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
            Dim myForm As FormQueryStaticReportSingleSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
            Dim ShowInverted As Boolean = myForm.CubePlayerResultsGraph2DSource.ShowInverted
            myForm.CubePlayerResultsGraph2DSource.ShowInverted = Not ShowInverted
            ' The static report forms follow the dashboard order: toggle first, then the label
            ' step, then the same value written again.
            If myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then
              compass = myForm.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass
              compass = Me.OnMenuGraph2DShowInvertedReturnDataLabelCompass(ShowInverted, compass)
              myForm.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = compass
              Try
                ' The label collection is reached directly on these forms' graph source, without
                ' the cast the first three cases use.
                For Each CP3Label In myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                  CP3Label = Me.OnMenuGraph2DShowInverted_NewDataLabelCompass(CP3Label, compass)
                Next
              Catch ex As Exception
              End Try
            End If
            myForm.CubePlayerResultsGraph2DSource.ShowInverted = Not ShowInverted
          End If
        End If
      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
        If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
          If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
            Dim myForm As FormQueryStaticReportMultiSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
            Dim ShowInverted As Boolean = myForm.CubePlayerResultsGraph2DSource.ShowInverted
            myForm.CubePlayerResultsGraph2DSource.ShowInverted = Not ShowInverted
            If myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then
              compass = myForm.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass
              compass = Me.OnMenuGraph2DShowInvertedReturnDataLabelCompass(ShowInverted, compass)
              myForm.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = compass
              Try
                For Each CP3Label In myForm.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.IQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                  CP3Label = Me.OnMenuGraph2DShowInverted_NewDataLabelCompass(CP3Label, compass)
                Next
              Catch ex As Exception
              End Try
            End If
            myForm.CubePlayerResultsGraph2DSource.ShowInverted = Not ShowInverted
          End If
        End If
    End Select
    ' Closes the bracket opened by SetGraph2DSettings(False), for whichever case ran, including
    ' when none matched.
    Me.SetGraph2DSettings(True)
    ' OnMenuViewGraph2DSettings_NoClick runs only after the inverted toggle, not after the Show3D
    ' toggle. It receives the original sender and Nothing for the event args.
    Me.OnMenuViewGraph2DSettings_NoClick(sender, Nothing)
  End Sub
#End Region
#End Region
#End Region
#End Region
#End Region
End Class
End Namespace
