' Builds the mini-graph configuration window: the constructor records the data source, the cube
' identity, the configuration and the measure format, then fills the type list, localizes the
' captions and shows the configuration. Many steps read the stored configuration through
' MeasureName or GraphType, so it must be assigned before DajTekstove and ShowConfiguration run.
' GetAndSet reloads another configuration into an already-built form without localizing it again.
' SelectedGraphType turns the combo position into a graph-type key, so its cases depend on the
' item order set by InitializeControls.
Imports GarroTix.MiniGraph
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FrmMiniGraphConfiguration
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Chart instance created together with the form and kept for its whole lifetime.
    ''' </summary>
    Private graph As New C1.Win.C1Chart.C1Chart

    ''' <summary>
    ''' Backing field for the SamoRenderiraj property; it is public, so callers can also set it
    ''' directly.
    ''' </summary>
    Public bSamoRenderiraj As Boolean = False

    ''' <summary>
    ''' Backing field for the public DaliSmoLoadali property.
    ''' </summary>
    Public bDaLiSmoLoadali As Boolean = False

    ''' <summary>
    ''' Server, database and cube names come either from the results table's selected cube or from
    ''' the constructor's optional name arguments.
    ''' </summary>
    Private ServerName As String = ""

    Private DataBaseName As String = ""
    Private CubeName As String = ""

    Private bColorBackgroundPrevious As Boolean = False

    Private MMG As Boolean = False

    Public WithEvents ImageList16 As System.Windows.Forms.ImageList

    ''' <summary>
    ''' The optional names Sname, DBname and Cname are only used when tblx is Nothing; otherwise the
    ''' cube identity is read from the query result.
    ''' </summary>
    Public Sub New(ByVal tblx As CubePlayerResultsTableSource, ByVal tblstaticx As CubePlayerStaticReportTableSource, ByVal sampleRenderer As IGraphRenderer, ByVal cfg As IMiniGraphConfiguration, ByVal MF As String, Optional ByVal MGType As String = "", Optional ByVal mainF As FormMain = Nothing, Optional ByVal Sname As String = "", Optional ByVal DBname As String = "", Optional ByVal Cname As String = "")
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.tbl = tblx
        ' MainFrm is assigned before DajTekstove runs, because DajTekstove takes button images and
        ' the icon from it.
        Me.tblstatic = tblstaticx
        Me.MainFrm = mainF

        ' These casts assume the results table is the interop cube table source and that its
        ' result is a QueryContext.QueryResult; any other type throws here.
        If Not Me.tbl Is Nothing Then
            Me.ServerName = CType((CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource)).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube.Server.NetworkName
            Me.DataBaseName = CType((CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource)).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube.Database.Name
            Me.CubeName = CType((CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource)).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube.Name
        Else

            Me.ServerName = Sname
            Me.DataBaseName = DBname
            Me.CubeName = Cname

        End If

        Me.sampleRenderer = sampleRenderer
        ' cfg_orig must be set before DajTekstove, because that method reads MeasureName, which
        ' comes from this configuration.
        cfg_orig = cfg

        QueryMeasureFormat = MF

        ' The type items must be added before ShowConfiguration so the combo has entries to
        ' select; the width limit is also raised first so loaded widths are not refused by the
        ' control's range.
        InitializeControls()
        numWidth.Maximum = 1000000
        DajTekstove()
        ' FirstPass is raised before ShowConfiguration, which can read it to tell the first load
        ' apart from later ones.
        FirstPass = True

        ShowConfiguration(cfg, MGType)
        ' Colors are applied last, after the configuration has been shown.
        Me.InitColors()

    End Sub

    ''' <summary>
    ''' Picks the ribbon visual style that matches the renderer currently set on ToolStripManager;
    ''' any unknown renderer falls back to the blue style.
    ''' </summary>
    Public Sub InitColors()
        Try
            ' bRenderer is always True, so each test is simply whether the renderer's type equals
            ' the given renderer class.
            Dim bRenderer As Boolean = True

            If bRenderer = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf bRenderer = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

                Me.BackColor = Color.White

            ElseIf bRenderer = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            End If

            ' The background ends up white on every branch, and also in the Catch below if
            ' anything fails.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try

    End Sub
    ''' <summary>
    ''' Reuses this form for another configuration: cfg_orig and the format are replaced and the
    ''' type list is rebuilt, but captions, the title and colors are not computed again.
    ''' </summary>
    Public Sub GetAndSet(ByVal cfg As IMiniGraphConfiguration, ByVal MF As String, Optional ByVal MGType As String = "", Optional ByVal akmitreba As String = "")
        ' The designer controls were already created by the constructor and are reused here.

        cfg_orig = cfg
        QueryMeasureFormat = MF

        ' The combo is cleared before InitializeControls adds its items again; without this the
        ' entries would appear twice and the index mapping in SelectedGraphType would shift.
        cmbType.Items.Clear()
        InitializeControls()
        numWidth.Maximum = 1000000

        ShowConfiguration(cfg, MGType)

    End Sub


    ''' <summary>
    ''' Wraps the public bSamoRenderiraj field.
    ''' </summary>
    Private Property SamoRenderiraj As Boolean
        Get
            Return Me.bSamoRenderiraj
        End Get
        Set(ByVal value As Boolean)
            Me.bSamoRenderiraj = value
        End Set
    End Property


    ''' <summary>
    ''' Set to True by the constructor just before the first ShowConfiguration.
    ''' </summary>
    Private Property FirstPass As Boolean
        Get
            Return Me.bFirstPass
        End Get
        Set(ByVal value As Boolean)
            Me.bFirstPass = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps bMRowsPrevious, which stores a previous merge-rows state.
    ''' </summary>
    Private Property MRowsPrevious As Boolean
        Get
            Return Me.bMRowsPrevious
        End Get
        Set(ByVal value As Boolean)
            Me.bMRowsPrevious = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps bMColsPrevious, which stores a previous merge-columns state.
    ''' </summary>
    Private Property MColsPrevious As Boolean
        Get
            Return Me.bMColsPrevious
        End Get
        Set(ByVal value As Boolean)
            Me.bMColsPrevious = value
        End Set
    End Property
    ''' <summary>
    ''' Sets every caption from the localization resources and builds the window title from the
    ''' measure name.
    ''' </summary>
    Private Sub DajTekstove()
        Me.CheckBoxDataBarPercentAndValue.Text = My.Resources.CubePlayerLocalization.Z00152 'Show Value and Percent 
        Dim measureNameOK As String = ""
        ' Strips the MDX wrapper from the measure name: "[Measures].[Sales]" becomes "Sales]"
        ' after the Replace, then the Substring drops the last character to give "Sales".
        measureNameOK = MeasureName.Replace("[Measures].[", "")
        measureNameOK = measureNameOK.Substring(0, measureNameOK.Length - 1)
        Me.Text = My.Resources.CubePlayerLocalization.Z00069_MiniGraf_Config + " - " + measureNameOK  'MiniGraf Config 

        Me.LabelMGType.Text = My.Resources.CubePlayerLocalization.Z00069_MG_Type 'MG Type :
        Me.btnCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL 'Cancel
        Me.btnOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT 'OK
        Me.btnReset.Text = My.Resources.CubePlayerLocalization.Z00069_Reset 'Reset
        Me.btnSchema.Text = My.Resources.CubePlayerLocalization.ELEMENT_SCHEMA 'Schema
        Me.btnSettings.Text = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS 'Settings

        Me.chKLegend.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_LEGENDS 'Show Legend 
        Me.chkXaxis.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_AXIS_X 'Show X axis 
        Me.chkYaxis.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_AXIS_Y 'Show Y axis 
        Me.chkAverage.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE 'Average 
        Me.chkInverted.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_INVERTED 'Graph2DInverted 
        Me.chkOutline.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_OUTLINE 'Graph2DOutline 
        Me.LabelFontSize.Text = My.Resources.CubePlayerLocalization.Z00069_Font_Size 'Font size 
        Me.ChkBackground.Text = My.Resources.CubePlayerLocalization.Z00069_Backgrounf 'Background  

        Me.LabelOverlap.Text = My.Resources.CubePlayerLocalization.Z00069_Bar_will_cover '  "Bar will cover "
        Me.Label9.Text = My.Resources.CubePlayerLocalization.Z00069_Percentage_of '  "Percentage of "
        Me.LabelBarSize.Text = My.Resources.CubePlayerLocalization.Z00069_Single_bar_size '  "%Single bar size:"
        Me.chkSpread.Text = My.Resources.CubePlayerLocalization.Z00069_Spred '  "Area spred"
        Me.chkMergeColumns.Text = My.Resources.CubePlayerLocalization.Z00069_Merge_columns '  "Merge columns" 
        Me.chkMergeRows.Text = My.Resources.CubePlayerLocalization.Z00069_Merge_rows '  "Merge rows"
        Me.chkMaxY.Text = My.Resources.CubePlayerLocalization.Z00069_Max_Y '  "Max Y "
        Me.LabelWidth.Text = My.Resources.CubePlayerLocalization.Z00069_Width '  "Width "
        Me.LabelHight.Text = My.Resources.CubePlayerLocalization.Z00069_Height '  "Height "
        Me.chkWidthAuto.Text = My.Resources.CubePlayerLocalization.Z00069_Automatic '  "Automatic:"
        Me.chkHightAuto.Text = My.Resources.CubePlayerLocalization.Z00069_Automatic '  "Automatic:"
        Me.chkMinMaxDots.Text = My.Resources.CubePlayerLocalization.Z00069_MinMaxDots '  "Min/max dots"
        Me.chkRedish.Text = My.Resources.CubePlayerLocalization.Z00069_Redish '  "Redish:"
        Me.chkExceptions.Text = My.Resources.CubePlayerLocalization.Z00069_Exceptions '  "Exceptions:"
        Me.LabelForecast.Text = My.Resources.CubePlayerLocalization.Z00069_Forecast '  "Forecast:"
        Me.chkMinimum.Text = My.Resources.CubePlayerLocalization.Z00069_Min '  "Min:"
        Me.chkMaximum.Text = My.Resources.CubePlayerLocalization.Z00069_Max '  "Max:"
        ' LabelFontSize was already set above; this assigns the same resource again.
        Me.LabelFontSize.Text = My.Resources.CubePlayerLocalization.Z00069_Font_Size '  "Font size"
        Me.ChkYnumbers.Text = My.Resources.CubePlayerLocalization.Z00069_Y_numbers '  "Y numbers"
        Me.ChkSingleSerieColor.Text = My.Resources.CubePlayerLocalization.Z00069_SINGLE_SERIE_COLOR '  "SINGLESERIECOLOR"
        Me.Button1.Text = My.Resources.CubePlayerLocalization.Z00070_PREVIEW '  "PREVIEW"
        Me.ChkXLabels.Text = My.Resources.CubePlayerLocalization.Z00071_XLABELS '  "XLabels"
        Me.LabelRotation.Text = My.Resources.CubePlayerLocalization.Z00071_ROTATION '  "Rotation"
        Me.ChkSrafure.Text = My.Resources.CubePlayerLocalization.Z00071_FORWARD_DIAGONAL '  "Forward diagonal"
        Me.ChkSrafure1.Text = My.Resources.CubePlayerLocalization.Z00071_BACKWARD_DIAGONAL '  "Backward diagonal"
        Me.ChkSrafure2.Text = My.Resources.CubePlayerLocalization.Z00071_HORIZONTAL '  "Horizontal"
        Me.ChkSrafure3.Text = My.Resources.CubePlayerLocalization.Z00071_VERTICAL '  "Vertical"
        Me.LablFontSizeNumerSize.Text = My.Resources.CubePlayerLocalization.Z00069_Font_Size '  "Font size:"
        Me.ChkMMValues.Text = My.Resources.CubePlayerLocalization.Z00072_MinMax '  "Min/Max"
        Me.ChkFirstLast.Text = My.Resources.CubePlayerLocalization.Z00072_FirstLast '  "First/Last"
        Me.ChkAvg.Text = My.Resources.CubePlayerLocalization.Z00072_Avg '  "Avg"
        Me.ChkPinRelativeSize.Text = My.Resources.CubePlayerLocalization.Z00072_PIN_RELATIVE '  "Pin relative value"
        Me.btnConfigurationLoad.Text = My.Resources.CubePlayerLocalization.Z00072_LOAD_CONFIG
        Me.btnConfigurationSave.Text = My.Resources.CubePlayerLocalization.Z00072_SAVE_CONGIG

        Me.ButtonAddDefaultMGforMeasure.Text = My.Resources.CubePlayerLocalization.Z00150_MG_CONF
        Me.ButtonRemoveMGforMeasure.Text = My.Resources.CubePlayerLocalization.Z00150_MG_CONF_1

        ' Image and icon assignment is wrapped in a Try, so a missing main form or a short image
        ' list leaves the buttons without images instead of failing construction.
        Try

            Me.btnOk.ImageAlign = ContentAlignment.MiddleLeft
            Me.btnCancel.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonHelp.ImageAlign = ContentAlignment.MiddleLeft

            ' Images come from fixed positions in the main form's 16-pixel image list.
            Me.btnOk.Image = MainFrm.ImageList16.Images(168)
            Me.btnCancel.Image = MainFrm.ImageList16.Images(169)
            Me.ButtonHelp.Image = MainFrm.ImageList16.Images(167)

            Me.Icon = MainFrm.Icon

        Catch ex As Exception

        End Try


    End Sub
    Public Property DaliSmoLoadali As Boolean
        Get
            Return bDaLiSmoLoadali
        End Get
        Set(ByVal value As Boolean)
            bDaLiSmoLoadali = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps MeasureFormat; the constructor and GetAndSet both set it from their MF argument.
    ''' </summary>
    Public Property QueryMeasureFormat() As String
        Get
            Return MeasureFormat
        End Get
        Set(ByVal Value As String)
            MeasureFormat = Value
        End Set
    End Property
    ''' <summary>
    ''' Wraps MeasureMax.
    ''' </summary>
    Public Property QueryMeasureMax() As Double
        Get
            Return MeasureMax
        End Get
        Set(ByVal Value As Double)
            MeasureMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps MeasureMin.
    ''' </summary>
    Public Property QueryMeasureMin() As Double
        Get
            Return MeasureMin
        End Get
        Set(ByVal Value As Double)
            MeasureMin = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the "measure" key from the original configuration, so cfg_orig must already be
    ''' assigned.
    ''' </summary>
    Private ReadOnly Property MeasureName() As String
        Get

            Return cfg_orig.GetValue(Of String)("measure")

        End Get
    End Property

    ''' <summary>
    ''' Reads the configured graph type key "cp_graph_type" from the original configuration, not
    ''' from the combo.
    ''' </summary>
    Private ReadOnly Property GraphType() As String
        Get
            Return cfg_orig.GetValue(Of String)("cp_graph_type")
        End Get
    End Property
    Private ReadOnly Property SelectedGraphType() As String
        Get
            ' The index is shifted down by one because item 0 is "Numeric": index 1 "Bar" gives 0
            ' and "bar", index 4 "Segments" gives 3 and "bar_horizontal", and index 0 or no
            ' selection (-1) falls to Case Else and "numeric".
            Select Case cmbType.SelectedIndex - 1
                Case 0
                    Return "bar"
                Case 1
                    Return "line"
                Case 2
                    Return "area"
                Case 3
                    Return "bar_horizontal"
                Case 4
                    Return "data_bar"
                Case 5
                    Return "data_bar_percent"
                Case 6
                    Return "pin"
                Case Else
                    Return "numeric"
            End Select

        End Get
    End Property

    Private Sub InitializeControls()
        ' The order of these items must match the cases in SelectedGraphType; inserting or moving
        ' an entry changes which key each position returns.
        cmbType.Items.AddRange(New Object() {"Numeric", "Bar", "Line", "Area", "Segments", "Data bar - numeric", "Data bar - percent", "Pin"})
        chkMaximum.Visible = True
    End Sub

    ''' <summary>
    ''' Enables or disables the three numeric summary options (last, sum, first) together.
    ''' </summary>
    Private Sub InitNumeric(ByVal b As Boolean)
        Me.CheckBoxNumeric_Last.Enabled = b
        Me.CheckBoxNumeric_Sum.Enabled = b
        Me.CheckBoxNumeric_First.Enabled = b
    End Sub
End Class
End Namespace
