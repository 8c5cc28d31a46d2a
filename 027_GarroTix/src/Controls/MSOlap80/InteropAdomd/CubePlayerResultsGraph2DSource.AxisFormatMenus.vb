' Builds the right-click menu for a chart axis and handles the menu item that picks a format for
' measures shown as labels. AxisFormatMenues takes the axis name ("AxisX" or "AxisY") and adds a
' text-angle submenu plus optional entries to PopupMenu. Each entry sends its Tag string to
' OnAxisTextAngle, OnAxisYTextAngle, OnAxisYReferenceLine or OnAxisYFormatLabels.
' OnAxisYFormatLabels opens a modal FrmSelectFormat and saves the chosen format both to the table
' style and to QueryTableResult. It then calls InitialiseChart2d to rebuild the chart so the new
' format is shown.
Option Explicit On


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Errors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionExplorer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Resources
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubesPlayer
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdConstants
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGridPrintable

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility.IconsManager
Imports GarroTix.Utility.StringUtils
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region "Page Level Member Variables"
#End Region

#Region "Initialization"
#End Region

#Region "Public Events"
#End Region

#Region "Private Routines"

    ''' <summary>
    ''' Adds axis-specific items to PopupMenu. CCS picks the axis, and the X and Y branches differ
    ''' only in their handler and in the extra Y-only entries. Each item's Tag carries the value
    ''' that its click handler receives, for example "-45" for an angle or "SB_ON" for the scroll
    ''' bar.
    ''' </summary>
    Private Sub AxisFormatMenues(ByVal myMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, _
                                 ByVal CCS As String)
        ' Parent "Text angle ..." item. It has no click handler of its own and only holds the five
        ' angle choices.
        Dim myMenuItem As ToolStripMenuItem
        ' The optional entries declared here stay Nothing unless their branch creates them. The Is
        ' Nothing checks near the end rely on that to decide which entries reach the popup.
        Dim myMenuScrolBar As ToolStripMenuItem
        Dim myMenuYAxisStartZero As ToolStripMenuItem
        Dim myMenuYReferenceLine As ToolStripMenuItem
        Dim myMenuItem_minus_90 As ToolStripMenuItem
        Dim myMenuItem_minus_45 As ToolStripMenuItem
        Dim myMenuItem_0 As ToolStripMenuItem
        Dim myMenuItem_45 As ToolStripMenuItem
        Dim myMenuItem_90 As ToolStripMenuItem
        Dim myMenuReferenceLowValue As ToolStripMenuItem
        Dim myMenuReferenceLineMidValue As ToolStripMenuItem
        Dim myMenuReferenceLineHighValue As ToolStripMenuItem
        Dim myMenuReferenceLineClear As ToolStripMenuItem
        Dim myMenuMeasureAsLabelFormat As ToolStripMenuItem


        ' The angle item is always added to PopupMenu below, whatever CCS holds.
        myMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_TEXT_ANGLE & " ...", Nothing)
        If CCS = "AxisX" Then
            ' Angle entries run from -90 to 90 in steps of 45, and each Tag holds the angle as
            ' text. A separator before and after "0" sets the neutral angle apart from the tilted
            ' ones.
            myMenuItem_minus_90 = New ToolStripMenuItem("-90", Nothing, AddressOf OnAxisTextAngle)
            myMenuItem_minus_90.Tag = "-90"
            myMenuItem.DropDownItems.Add(myMenuItem_minus_90)

            myMenuItem_minus_45 = New ToolStripMenuItem("-45", Nothing, AddressOf OnAxisTextAngle)
            myMenuItem_minus_45.Tag = "-45"
            myMenuItem.DropDownItems.Add(myMenuItem_minus_45)

            myMenuItem.DropDownItems.Add(New ToolStripSeparator())

            myMenuItem_0 = New ToolStripMenuItem("0", Nothing, AddressOf OnAxisTextAngle)
            myMenuItem_0.Tag = "0"
            myMenuItem.DropDownItems.Add(myMenuItem_0)

            myMenuItem.DropDownItems.Add(New ToolStripSeparator())

            myMenuItem_45 = New ToolStripMenuItem("45", Nothing, AddressOf OnAxisTextAngle)
            myMenuItem_45.Tag = "45"
            myMenuItem.DropDownItems.Add(myMenuItem_45)

            myMenuItem_90 = New ToolStripMenuItem("90", Nothing, AddressOf OnAxisTextAngle)
            myMenuItem_90.Tag = "90"
            myMenuItem.DropDownItems.Add(myMenuItem_90)

            ' ShouldIshowScrollBar always returns True, so a scroll entry is built for both axes.
            ' Its caption and Tag show the opposite of the current state. If the X scroll bar is
            ' visible, the entry reads "scroll off" with Tag "SB_OFF"; otherwise it reads "scroll
            ' on" with "SB_ON".
            If ShouldIshowScrollBar() Then
                If GraphControl.ChartArea.AxisX.ScrollBar.Visible Then
                    ' The scroll toggle goes to the same handler as the angle entries, so only its
                    ' Tag sets it apart from them.
                    myMenuScrolBar = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_OFF, Nothing, AddressOf OnAxisTextAngle)
                    myMenuScrolBar.Tag = "SB_OFF"
                Else
                    myMenuScrolBar = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_ON, Nothing, AddressOf OnAxisTextAngle)
                    myMenuScrolBar.Tag = "SB_ON"
                End If
            End If
        ElseIf CCS = "AxisY" Then
            ' The Y branch repeats the angle list, but every entry goes to OnAxisYTextAngle
            ' instead of OnAxisTextAngle.
            myMenuItem_minus_90 = New ToolStripMenuItem("-90", Nothing, AddressOf OnAxisYTextAngle)
            myMenuItem_minus_90.Tag = "-90"
            myMenuItem.DropDownItems.Add(myMenuItem_minus_90)

            myMenuItem_minus_45 = New ToolStripMenuItem("-45", Nothing, AddressOf OnAxisYTextAngle)
            myMenuItem_minus_45.Tag = "-45"
            myMenuItem.DropDownItems.Add(myMenuItem_minus_45)

            myMenuItem.DropDownItems.Add(New ToolStripSeparator())

            myMenuItem_0 = New ToolStripMenuItem("0", Nothing, AddressOf OnAxisYTextAngle)
            myMenuItem_0.Tag = "0"
            myMenuItem.DropDownItems.Add(myMenuItem_0)

            myMenuItem.DropDownItems.Add(New ToolStripSeparator())

            myMenuItem_45 = New ToolStripMenuItem("45", Nothing, AddressOf OnAxisYTextAngle)
            myMenuItem_45.Tag = "45"
            myMenuItem.DropDownItems.Add(myMenuItem_45)

            myMenuItem_90 = New ToolStripMenuItem("90", Nothing, AddressOf OnAxisYTextAngle)
            myMenuItem_90.Tag = "90"
            myMenuItem.DropDownItems.Add(myMenuItem_90)

            ' Reads the Y axis scroll bar state, not the X one, to choose the toggle text.
            If ShouldIshowScrollBar() Then
                If GraphControl.ChartArea.AxisY.ScrollBar.Visible Then
                    myMenuScrolBar = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_OFF, Nothing, AddressOf OnAxisYTextAngle)
                    myMenuScrolBar.Tag = "SB_OFF"
                Else
                    myMenuScrolBar = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_ON, Nothing, AddressOf OnAxisYTextAngle)
                    myMenuScrolBar.Tag = "SB_ON"
                End If
            End If

            ' This block always runs, so every Y-axis menu gets the start-value entry. It is
            ' tagged "Y_MIN_START" and also handled by OnAxisYTextAngle.
            If True Then
                myMenuYAxisStartZero = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_Y_AXIS_START_VALUE, Nothing, AddressOf OnAxisYTextAngle)
                myMenuYAxisStartZero.Tag = "Y_MIN_START"
            End If

            If True Then
                ' The reference-line parent has no handler. Its low, mid and high children and the
                ' clear child all go to OnAxisYReferenceLine, and a separator keeps "clear" apart
                ' from the three values.
                myMenuYReferenceLine = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_REFERENCE_LINE, Nothing)
                myMenuYReferenceLine.Tag = "Y_REFERENCE_LINE"

                myMenuReferenceLowValue = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_LOW, Nothing, AddressOf OnAxisYReferenceLine)
                myMenuReferenceLowValue.Tag = "Y_REFERENCE_LINE_LOW"

                myMenuReferenceLineMidValue = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_MID, Nothing, AddressOf OnAxisYReferenceLine)
                myMenuReferenceLineMidValue.Tag = "Y_REFERENCE_LINE_MID"

                myMenuReferenceLineHighValue = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_HIGH, Nothing, AddressOf OnAxisYReferenceLine)
                myMenuReferenceLineHighValue.Tag = "Y_REFERENCE_LINE_HIGH"

                myMenuReferenceLineClear = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_CLAER, Nothing, AddressOf OnAxisYReferenceLine)
                myMenuReferenceLineClear.Tag = "Y_REFERENCE_LINE_CLEAR"

                If Not (myMenuYReferenceLine Is Nothing) Then
                    myMenuYReferenceLine.DropDownItems.Add(myMenuReferenceLowValue)
                    myMenuYReferenceLine.DropDownItems.Add(myMenuReferenceLineMidValue)
                    myMenuYReferenceLine.DropDownItems.Add(myMenuReferenceLineHighValue)

                    myMenuYReferenceLine.DropDownItems.Add(New ToolStripSeparator())
                    myMenuYReferenceLine.DropDownItems.Add(myMenuReferenceLineClear)
                End If
            End If
            ' The label-format entry is offered only when measures are drawn as labels.
            If QueryGraph2DAllMember.IsMeasureAsLabel Then
                myMenuMeasureAsLabelFormat = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0074_MEASURE_LABEL_FORMAT, Nothing, AddressOf OnAxisYFormatLabels)
                myMenuMeasureAsLabelFormat.Tag = "LABELS_FORMAT"
            End If
        End If
        ' The final menu order is: angle submenu, then scroll toggle, Y start value, reference
        ' lines and label format. Each optional entry has its own separator in front. An X-axis
        ' menu therefore ends after the scroll toggle.
        PopupMenu.Items.Add(myMenuItem)

        If Not (myMenuScrolBar Is Nothing) Then
            PopupMenu.Items.Add(New ToolStripSeparator())
            PopupMenu.Items.Add(myMenuScrolBar)
        End If

        If Not (myMenuYAxisStartZero Is Nothing) Then
            PopupMenu.Items.Add(New ToolStripSeparator())
            PopupMenu.Items.Add(myMenuYAxisStartZero)
        End If

        If Not (myMenuYReferenceLine Is Nothing) Then
            PopupMenu.Items.Add(New ToolStripSeparator())
            PopupMenu.Items.Add(myMenuYReferenceLine)
        End If

        If Not (myMenuMeasureAsLabelFormat Is Nothing) Then
            PopupMenu.Items.Add(New ToolStripSeparator())
            PopupMenu.Items.Add(myMenuMeasureAsLabelFormat)
        End If

    End Sub
    ''' <summary>
    ''' Click handler for the "LABELS_FORMAT" entry. It lets the user choose a display format for
    ''' the measure drawn as labels, then stores the choice and redraws the chart.
    ''' </summary>
    Private Sub OnAxisYFormatLabels(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myFrmSelectFormat As FrmSelectFormat
        Dim myRetCell As Integer = 0

        ' Points the style field at this instance so the chart control below is reached through
        ' it.
        mvarIQueryGraph2DStyle = Me

        Dim myRetToolTip As String = ""
        Dim myRetCaption As String = ""
        Dim myDialogResult As System.Windows.Forms.DialogResult


        Dim myCancel As Boolean
        Dim myValueResetedToDefault As Boolean
        Dim myMeasureFormat As String = ""
        Dim myMeasureExactLabel As String = ""

        Dim myMaxValue As Double = 0.0
        Dim myMinValue As Double = 0.0

        ' The dialog is opened for the measure found under Measure2UniqueName, and
        ' "MeasureAsLabelFormat" names the setting being edited.
        myFrmSelectFormat = New FrmSelectFormat("A", "MeasureAsLabelFormat", QueryGraph2DAllMember.QueryMeasuresInMDX(QueryGraph2DAllMember.Measure2UniqueName))

        ' The dialog gets the range of the secondary Y axis (AxisY2), not of the primary one.
        myFrmSelectFormat.GrafMaxValue = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max
        myFrmSelectFormat.GrafMinValue = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Min

        ' Seeds the dialog with the saved format. With no saved format it gets the
        ' "FORMAT_DEFAULT" marker.
        If QueryTableResult.DoWeHaveMeasureAsLabelFormat Then
            myFrmSelectFormat.SetCurrentMeasureFormat(QueryTableResult.MeasureAsLabelFormat)
        Else
            myFrmSelectFormat.SetCurrentMeasureFormat("FORMAT_DEFAULT")
        End If

        myFrmSelectFormat.ImageList16 = ImageList16
        myFrmSelectFormat.SetButtonIcons()


        ' Modal call that blocks until the user closes the dialog.
        myFrmSelectFormat.ShowDialog(Me)

        myCancel = False

        myValueResetedToDefault = False

        ' MeasureFormat and ValueResetedToDefault must be read here, before Close and Dispose
        ' below release the form.
        If myFrmSelectFormat.DialogResult = Windows.Forms.DialogResult.OK Then
            myMeasureFormat = myFrmSelectFormat.MeasureFormat
            myValueResetedToDefault = myFrmSelectFormat.ValueResetedToDefault


        Else
            myCancel = True
        End If

        myFrmSelectFormat.Close()
        myFrmSelectFormat.Dispose()
        myFrmSelectFormat = Nothing

        ' On Cancel nothing is saved and the chart is not rebuilt.
        If myCancel Then
            Exit Sub
        Else
            ' A reset still writes the format the dialog returned into the table style. However,
            ' it sets the flag to False and clears QueryTableResult's format to "", so the next
            ' run of this handler seeds the dialog with "FORMAT_DEFAULT".
            If myValueResetedToDefault Then

                Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("MeasureAsLabelFormat", myMeasureFormat)
                Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveMeasureAsLabelFormat", False)
                QueryTableResult.DoWeHaveMeasureAsLabelFormat = False
                QueryTableResult.MeasureAsLabelFormat = ""
            Else
                ' The table style and QueryTableResult are set together, so the chart and the
                ' table agree on the format and on whether one is set.
                Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("MeasureAsLabelFormat", myMeasureFormat)
                Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveMeasureAsLabelFormat", True)
                QueryTableResult.DoWeHaveMeasureAsLabelFormat = True
                QueryTableResult.MeasureAsLabelFormat = myMeasureFormat
            End If
            ' Rebuilds the chart from Grid so the new or cleared format is applied.
            QueryGraph2DAllMember.InitialiseChart2d(Grid)
        End If
    End Sub
    ''' <summary>
    ''' Always returns True, so both axis menus always include a scroll bar toggle.
    ''' </summary>
    Private Function ShouldIshowScrollBar() As Boolean
        ShouldIshowScrollBar = True
    End Function
#End Region

#Region "Page Level Routines"
#End Region

#Region "Public Routines"
#End Region

#Region "Page Level Properties"
#End Region

End Class
End Namespace
