' Menu handlers for a 2D chart view that change its chart type, label rotation, visual effects,
' background, point size and line thickness. Each handler writes the choice to several places: the
' live chart control, fields on this object, the style object mvarIQueryGraphStyle, the results
' table's style store through SetValue, QueryStaticResult and QueryGraph2DAllMember. Chart-type
' handlers then call SetGraphProperties. Label, point-size and line-thickness handlers finish by
' rebuilding through QueryGraph2DAllMember.InitialiseChart2d(Grid). The IQueryGraph2DStyle part
' exposes Grid and two OnMenuStandardGraph overloads; each attaches this object to a
' QueryGraph2DAllMember, builds its chart (or clears the graph when it has no Data) and raises a
' property-changed notification.
Imports System
Imports System.Drawing

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid


Imports GarroTix.WinForms
Imports GarroTix.Common.Tooltips
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Utility

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerStaticReportGraph2DSource
        Inherits CubePlayerStaticReportBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle


#Region "Variables"


#End Region

#Region "Public methods and events"

        ''' <summary>
        ''' Switches chart group 0 to plain bars. The group, mvarShowStacked and mvarGraphType all
        ''' hold the new state before SetGraphProperties runs, and the choice is recorded on
        ''' mvarIQueryGraphStyle afterwards.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeBar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypeBar.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
            ' Stacked is cleared explicitly because the stacked-bar handler sets True on this same
            ' group. Without this line, going from stacked bar to bar would keep the bars stacked.
            Me.GraphControl.ChartGroups(0).Stacked = False
            Me.mvarShowStacked = False

            Me.mvarGraphType = Chart2DTypeEnum.Bar
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Bar
            mvarIQueryGraphStyle.ShowStacked = False

        End Sub


        ''' <summary>
        ''' Same steps as the bar handler, but for a bubble chart. Stacking is cleared on the group,
        ''' the field and the style object.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeBubble(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypeBubble.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bubble
            Me.GraphControl.ChartGroups(0).Stacked = False
            Me.mvarShowStacked = False

            Me.mvarGraphType = Chart2DTypeEnum.Bubble
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Bubble
            mvarIQueryGraphStyle.ShowStacked = False
        End Sub

        ''' <summary>
        ''' Switches to XYPlot. Stacked, mvarShowStacked and ShowStacked are not touched, so any
        ''' stacking state set earlier remains on the group and the style object.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeLine(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypeLine.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
            Me.mvarGraphType = Chart2DTypeEnum.XYPlot
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.XYPlot
        End Sub

        ''' <summary>
        ''' Unlike the other type handlers, this one sets only mvarGraphType and does not assign
        ''' ChartGroups(0).ChartType itself. It also unstacks both chart groups and calls
        ''' InitialiseGraphStyle after SetGraphProperties.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypePie(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypePie.Click

            Me.mvarGraphType = Chart2DTypeEnum.Pie

            GraphControl.ChartGroups(0).Stacked = False
            ' The second chart group may not exist, so it is checked for Nothing. When it exists,
            ' it copies group 0's Stacked value, which was just set to False.
            If GraphControl.ChartGroups(1) Is Nothing = False Then
                GraphControl.ChartGroups(1).Stacked = GraphControl.ChartGroups(0).Stacked
            End If

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Pie
            mvarIQueryGraphStyle.ShowStacked = False

            ' Here the style object is updated before SetGraphProperties and InitialiseGraphStyle
            ' run. The bar handlers do it in the other order.
            SetGraphProperties()
            InitialiseGraphStyle()
        End Sub

        ''' <summary>
        ''' Uses the same Bar chart type as the plain bar handler, so the two differ only in the
        ''' stacked flag. That flag is set to True on the group, on mvarShowStacked and on the style
        ''' object.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeStackedbar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypeStackedbar.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
            Me.GraphControl.ChartGroups(0).Stacked = True
            Me.mvarShowStacked = True

            Me.mvarGraphType = Chart2DTypeEnum.Bar
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Bar
            mvarIQueryGraphStyle.ShowStacked = True

        End Sub

        ''' <summary>
        ''' Handles the polar menu item. It sets the Polar chart type on the group, the field and
        ''' the style object, and leaves every stacking flag as it was.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeStackedPolar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypePolar.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Polar
            Me.mvarGraphType = Chart2DTypeEnum.Polar
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Polar

        End Sub

        ''' <summary>
        ''' Handles the radar menu item, in the same way as the polar handler: chart type only,
        ''' stacking untouched.
        ''' </summary>
        Public Overridable Sub OnMenuGraphTypeStackedRadar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGraphTypeRadar.Click

            Me.GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Radar
            Me.mvarGraphType = Chart2DTypeEnum.Radar
            SetGraphProperties()

            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Radar

        End Sub


        ''' <summary>
        ''' Sets labels flat (0 degrees). Because mvarIQueryGraph2DStyle is assigned Me, the Nothing
        ''' check below always passes. The live labels are rotated first, then the angle is saved to
        ''' three stores, and the chart is rebuilt.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsAngle_000(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLabelAngle_000.Click

            Try

                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    'ChartLabels  
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then


                        ' The chart's label collection and its parent must both exist and hold at
                        ' least one label; otherwise the live rotation step is skipped, but the
                        ' settings are still saved.
                        Dim label As C1.Win.C1Chart.Label
                        For Each label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            ' Only labels attached to chart group 0 are rotated. Labels without
                            ' AttachMethodData, or attached to another group, keep their current
                            ' rotation.
                            If (label.AttachMethodData Is Nothing = False AndAlso label.AttachMethodData.GroupIndex = 0) Then
                                label.Style.Rotation = RotationEnum.Flat
                            End If
                        Next
                    End If


                    ' Saves angle 0 and turns the override flag on in the results table's style
                    ' store. The same pair is then set on QueryStaticResult and
                    ' QueryGraph2DAllMember.
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 0)
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                    QueryStaticResult.doWeHaveLabelsAngle = True
                    QueryStaticResult.Labels_angle = 0

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 0

                    ' The rebuild is called last, after every store already holds the new angle.
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                ' Any exception from the steps above is shown in an error box. Values already
                ' written before the failure are not rolled back.
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence as the 0-degree handler, but with Rotate90 on the live labels and the
        ''' value 90 in every store.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsAngle_090(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLabelAngle_090.Click

            Try

                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    'ChartLabels  
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then


                        Dim label As C1.Win.C1Chart.Label
                        For Each label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If (label.AttachMethodData Is Nothing = False AndAlso label.AttachMethodData.GroupIndex = 0) Then
                                label.Style.Rotation = RotationEnum.Rotate90
                            End If
                        Next
                    End If

                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 90)
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)

                    QueryStaticResult.doWeHaveLabelsAngle = True
                    QueryStaticResult.Labels_angle = 90

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 90

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence as the 0-degree handler, but with Rotate180 on the live labels and the
        ''' value 180 in every store.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsAngle_180(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLabelAngle_180.Click

            Try
                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    'ChartLabels  
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then

                        Dim label As C1.Win.C1Chart.Label
                        For Each label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If (label.AttachMethodData Is Nothing = False AndAlso label.AttachMethodData.GroupIndex = 0) Then
                                label.Style.Rotation = RotationEnum.Rotate180
                            End If
                        Next
                    End If


                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 180)
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)

                    QueryStaticResult.doWeHaveLabelsAngle = True
                    QueryStaticResult.Labels_angle = 180

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 180

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence as the 0-degree handler, but with Rotate270 on the live labels and the
        ''' value 270 in every store.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsAngle_270(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLabelAngle_270.Click

            Try

                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    'ChartLabels  
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then

                        Dim label As C1.Win.C1Chart.Label
                        For Each label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If (label.AttachMethodData Is Nothing = False AndAlso label.AttachMethodData.GroupIndex = 0) Then
                                label.Style.Rotation = RotationEnum.Rotate270
                            End If
                        Next
                    End If


                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 270)
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)

                    QueryStaticResult.doWeHaveLabelsAngle = True
                    QueryStaticResult.Labels_angle = 270

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 270

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub


        ''' <summary>
        ''' Resets to flat labels. Unlike the angle handlers, it turns the override flag off in the
        ''' table style store and in QueryStaticResult.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsAngle_Reset(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLabelAngle_Reset.Click

            Try
                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    'ChartLabels  
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False _
                    AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then

                        Dim label As C1.Win.C1Chart.Label
                        For Each label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If label.AttachMethodData Is Nothing = False AndAlso label.AttachMethodData.GroupIndex = 0 Then
                                label.Style.Rotation = RotationEnum.Flat
                            End If
                        Next
                    End If

                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 0)
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", False)

                    QueryStaticResult.doWeHaveLabelsAngle = False
                    QueryStaticResult.Labels_angle = 0

                    ' Here QueryGraph2DAllMember gets its flag set to True with angle 0, while the
                    ' two stores above record False.
                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 0

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)


                End If


            Catch ex As Exception
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Each click toggles the first visual-effect style on the chart and copies the result into
        ''' CPGraph2DSetting. Exceptions are swallowed without any message.
        ''' </summary>
        Public Overridable Sub OnMenuGraphStyleVisualStyles(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleVisualStyle.Click

            Try
                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                    ' This reads the value after the toggle, so the saved setting always matches
                    ' what the control now shows.
                    CPGraph2DSetting.CPGraph2DVisualEffects.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled

                End If

            Catch ex As Exception

            Finally

            End Try

        End Sub


        ''' <summary>
        ''' Sets both gradient colours of the chart area and of the plot area to white, and mirrors
        ''' each into CPGraph2DSetting. There is no rebuild call, and errors are swallowed silently.
        ''' </summary>
        Public Overridable Sub OnMenuGraphStyleBackground(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleBackground.Click

            Try
                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = Color.White
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = Color.White

                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor1 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor2 = Color.White

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = Color.White
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2 = Color.White

                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor1 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor2 = Color.White

                End If

            Catch ex As Exception

            Finally

            End Try

        End Sub


        ''' <summary>
        ''' Opens Dialog_Size in "POINT_SIZE" mode. The dialog's DoWeLineThickness and FrozenColumns
        ''' properties carry the point-size flag and value in both directions. Settings change only
        ''' when the user confirms.
        ''' </summary>
        Public Overridable Sub OnMenuPoint_size(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStylePointSize.Click

            Try
                mvarIQueryGraph2DStyle = Me

                If mvarIQueryGraph2DStyle Is Nothing = False Then
                    Dim dialog As New Dialog_Size("POINT_SIZE", "")

                    dialog.DoWeLineThickness = QueryStaticResult.doWeHavePointSize
                    dialog.FrozenColumns = QueryStaticResult.PointSize

                    dialog.ImageList16 = ImageList16
                    dialog.ImageList16Olap = ImageList16Olap

                    dialog.SetButtonIcons()

                    ' The dialog is modal, so the code below runs only after the user closes it.
                    dialog.ShowDialog()

                    Dim bOk As Boolean = False
                    Dim bResetToDefault As Boolean = False
                    ' The default of 1 is never used, because a cancelled dialog exits before
                    ' freeze is read. A confirmed dialog always overwrites it.
                    Dim freeze As Integer = 1

                    If dialog.DialogOk = True Then
                        bOk = True
                        freeze = dialog.FrozenColumns
                        bResetToDefault = dialog.ResetToDefault
                    End If

                    ' The dialog is closed and disposed before the cancel check, so it is released
                    ' on both the OK and the cancel path.
                    dialog.Close()
                    dialog.Dispose()
                    dialog = Nothing

                    If bOk = False Then Exit Sub

                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_point_size", freeze)
                    ' The flag is stored as the inverse of ResetToDefault, but the size is saved
                    ' either way. For example, OK with 5 and no reset gives flag True and size 5;
                    ' OK with reset gives flag False and whatever size the dialog returned.
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHavePointSize", bResetToDefault = False)

                    QueryStaticResult.doWeHavePointSize = bResetToDefault = False
                    QueryStaticResult.PointSize = freeze

                    QueryGraph2DAllMember.doWeHavePointSize = bResetToDefault = False
                    QueryGraph2DAllMember.PointSize = freeze

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                ' Failures in the dialog or in the rebuild are reported in this box. Settings
                ' written before the failure stay as they are.
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as the point-size handler, but in "LINE_THICKNESS" mode, reading and writing
        ''' the line-thickness flag and value.
        ''' </summary>
        Public Overridable Sub OnMenuLabelsLine_thickness(ByVal sender As Object, ByVal e As EventArgs) Handles menuGraphStyleLineThicknes.Click

            Try
                mvarIQueryGraph2DStyle = Me
                If mvarIQueryGraph2DStyle Is Nothing = False Then

                    Dim dialog As New Dialog_Size("LINE_THICKNESS", "")

                    dialog.DoWeLineThickness = QueryStaticResult.doWeHaveLineThickness
                    dialog.FrozenColumns = QueryStaticResult.LineThickness

                    dialog.ImageList16 = ImageList16
                    dialog.ImageList16Olap = ImageList16Olap

                    dialog.SetButtonIcons()

                    dialog.ShowDialog()

                    Dim bOk As Boolean = False
                    Dim bResetToDefault As Boolean = False
                    Dim freeze As Integer = 1

                    If dialog.DialogOk = True Then
                        bOk = True
                        freeze = dialog.FrozenColumns
                        bResetToDefault = dialog.ResetToDefault
                    End If

                    dialog.Close()
                    dialog.Dispose()
                    dialog = Nothing

                    If bOk = False Then Exit Sub

                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_line_thickness", freeze)
                    ' As with point size, the thickness value is saved even on reset; only the
                    ' flag records whether it overrides the default.
                    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveLineThickness", bResetToDefault = False)

                    QueryStaticResult.doWeHaveLineThickness = bResetToDefault = False
                    QueryStaticResult.LineThickness = freeze

                    QueryGraph2DAllMember.doWeHaveLineThickness = bResetToDefault = False
                    QueryGraph2DAllMember.LineThickness = freeze


                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If

            Catch ex As Exception
                MessageBox.Show("Label rotation error" & ControlChars.NewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try

        End Sub

#End Region

#Region "IQueryGraph2DStyle Interface Methods."

#Region "IQueryGraph2DStyle Interface Methods."

        ''' <summary>
        ''' Shows the localized resource message as information for the IQueryGraph2DStyle contract.
        ''' It changes no state.
        ''' </summary>
        Public Sub ErrorMsgEmpty() Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle.ErrorMsgEmpty
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Backed by mvarGrid. This grid is passed to every InitialiseChart2d call in this class.
        ''' </summary>
        Public Property Grid() As C1FlexGrid Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle.Grid
            Set(ByVal Value As C1FlexGrid)
                mvarGrid = Value
            End Set
            Get
                Return mvarGrid
            End Get
        End Property

        ''' <summary>
        ''' Takes the member directly. This object becomes its style owner only when it has none, so
        ''' an existing owner is kept. Caption and menuSelectedMeasure.Tag are updated even when the
        ''' graph then turns out to have no data.
        ''' </summary>
        Public Overridable Sub OnMenuStandardGraph(ByRef MyMdxGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle.OnMenuStandardGraph


            If MyMdxGraph2DAllMember.IQueryGraph2DStyle Is Nothing Then
                MyMdxGraph2DAllMember.IQueryGraph2DStyle = Me
            End If

            Me.Caption = MyMdxGraph2DAllMember.GraphName

            Me.menuSelectedMeasure.Tag = MyMdxGraph2DAllMember

            ' With no Data, the graph is cleared and nothing is built or announced.
            If MyMdxGraph2DAllMember.Data Is Nothing Then
                ClearGraph()
                Exit Sub
            End If

            ' AddPeriods is True only while InitialiseChart2d runs. There is no Try/Finally, so an
            ' exception during the build would leave it True.
            MyMdxGraph2DAllMember.AddPeriods = True

            ' The member receives QueryStaticResult's list of graph members before it builds.
            MyMdxGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryStaticResult.QueryGraph2DAllMembers
            MyMdxGraph2DAllMember.InitialiseChart2d(Grid)

            MyMdxGraph2DAllMember.AddPeriods = False

            ' The property-changed notification is raised only after a successful build.
            OnPropertyChanged(PropertyEnum.QueryGraph2DAllMember, MyMdxGraph2DAllMember)

        End Sub


        ''' <summary>
        ''' Event form of the same action. It acts only when the sender's type is exactly
        ''' ToolStripMenuItem and its Tag's type is exactly QueryGraph2DAllMember. Any other sender,
        ''' a subclass, or a missing Tag returns silently.
        ''' </summary>
        Public Overridable Sub OnMenuStandardGraph(ByVal sender As Object, ByVal e As EventArgs) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle.OnMenuStandardGraph


            If sender Is Nothing Then Exit Sub
            If sender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub

            Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If menuItem Is Nothing Then Exit Sub
            If menuItem.Tag Is Nothing Then Exit Sub

            If menuItem.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                Dim MyMdxGraph2DAllMember = DirectCast(menuItem.Tag, QueryGraph2DAllMember)

                If MyMdxGraph2DAllMember.IQueryGraph2DStyle Is Nothing Then
                    MyMdxGraph2DAllMember.IQueryGraph2DStyle = Me
                End If

                Me.Caption = MyMdxGraph2DAllMember.GraphName

                ' Unlike the ByRef overload, this one copies the trend, forecast, average, max,
                ' min and stacking settings from QueryStaticResult onto the member before
                ' building.
                MyMdxGraph2DAllMember.DoWeHaveTrends = QueryStaticResult.DoWeHaveTrends
                MyMdxGraph2DAllMember.ForecastType = QueryStaticResult.ForecastType
                MyMdxGraph2DAllMember.ForecastPeriod = QueryStaticResult.ForecastPeriods
                MyMdxGraph2DAllMember.DoWeHaveAverage = QueryStaticResult.DoWeHaveAverage
                MyMdxGraph2DAllMember.DoWeHaveMax = QueryStaticResult.DoWeHaveMax
                MyMdxGraph2DAllMember.DoWeHaveMin = QueryStaticResult.DoWeHaveMin

                MyMdxGraph2DAllMember.IfStacked = QueryStaticResult.IfStacked

                MyMdxGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryStaticResult.QueryGraph2DAllMembers

                ' The tag is set before the Data check, so it points at this member even when the
                ' graph is then cleared.
                Me.menuSelectedMeasure.Tag = MyMdxGraph2DAllMember

                If MyMdxGraph2DAllMember.Data Is Nothing Then
                    ClearGraph()
                    Exit Sub
                End If

                MyMdxGraph2DAllMember.AddPeriods = True
                ' The same AddPeriods bracket as in the ByRef overload, again without Try/Finally.
                MyMdxGraph2DAllMember.InitialiseChart2d(Grid)
                MyMdxGraph2DAllMember.AddPeriods = False

                ' Only this overload calls PrepareGraph3D, after the 2D chart is built and before
                ' the change notification.
                PrepareGraph3D()

                OnPropertyChanged(PropertyEnum.QueryGraph2DAllMember, MyMdxGraph2DAllMember)

            End If


        End Sub


#End Region

#End Region

    End Class
End Namespace
