' Hosts query results in a tab control with a hidden tab strip, showing a grid on page 0 and a
' graph on page 1. InitialiseControlState first checks how many GDI objects are free, then creates
' the table source and the graph source, gives them the host's image lists and language, and adds
' each to its page. The graph is linked to the table source's grid, so the table source must be
' created first. When initialisation succeeds it sets mvarIsInitialised, and tab selection changes
' are ignored until that flag is set. A change to SelectedLanguage sets a culture and then runs
' ResetLocalization, which passes the language on to both sources; most other Overridable members
' are empty here.
Option Compare Binary
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Utility
Imports GarroTix.Orion

Imports GarroTix.Common.CWA
Imports GarroTix.Common.CWA.CPEditionProperties
Imports GarroTix.Common.CWA.CPEditionsProperties
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd

    ''' <summary>
    ''' Because the constructor hides the tab strip, users cannot pick a page by its tab;
    ''' SelectedDisplay reports the page that is currently shown.
    ''' </summary>
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Public Class CubePlayerMultiResultsDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTab
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

        'std
        Public Enum PropertyEnum
            ''' <summary>
            ''' Members take implicit values from zero in declaration order, so inserting a member
            ''' shifts the number of every later member wherever the value is stored or compared as
            ''' an integer.
            ''' </summary>
            CubePlayerLayoutDataSource
            QueryTableSource
            QueryGraphSource
            QueryHeaderClick
            QueryPanelChanged
            QueryHeaderDoubleClick
            ' Further names that this project's files use.
            Panel
            Header
            QueryExecuted
            RESULT_VIEW
            ListPropertyChanged
            Activated
        End Enum
        ''' <summary>
        ''' MySender and MyData are passed ByRef, so a handler can replace the objects the caller
        ''' sees after the call; MyChildProperty carries an integer sub-code alongside MyProperty.
        ''' </summary>
        Public Delegate Sub PropertyChangeHandler(ByRef MySender As Object, ByVal MyProperty As PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)

        'Contructor
        Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            TabMainControl.HideTabs = True
            ' Page 0 is TAB_PAGE_GRID, so a new control opens on the grid page, which stays empty
            ' until InitialiseControlState adds the sources.
            TabMainControl.SelectedPageIndex = 0
        End Sub

        'Var
        Protected mvarIsInitialised As Boolean

        'tabPages Const
        Public Const TAB_PAGE_GRID As Integer = 0
        ''' <summary>
        ''' These values match the SelectedPageIndex values that SelectedDisplay returns.
        ''' </summary>
        Public Const TAB_PAGE_GRAPH2D As Integer = 1

        'Properties

#Region "Friend - Properties"
#Region "Friend - ADOMD components"
        ''' <summary>
        ''' WithEvents makes the Handles clauses below attach as soon as these fields are assigned;
        ''' both stay Nothing until InitialiseControlState runs, which is why several members test
        ''' them first.
        ''' </summary>
        Protected WithEvents QueryTableSource As CubePlayerResultsTableSource
        Protected WithEvents QueryGraph2DSource As CubePlayerResultsGraph2DSource
#End Region
#End Region

        'Provate
        ' Methods

#Region "Friend - Methods"
#Region "Friend - Initialisation"
        ''' <summary>
        ''' Builds both sources in a fixed order: the table source is created before
        ''' InitializeGraph2Dand3D runs, because that method links the graph to the table source's
        ''' grid.
        ''' </summary>
        Friend Overridable Sub InitialiseControlState()
            Try

                Dim GDIManager As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GDICounter = New QueryContext.GDICounter

                If GDIManager Is Nothing Then Exit Sub

                ' Keeps a margin of 200 objects. For example, with GDICount 9850 and
                ' RegistryGDICount 10000, the sum 10050 exceeds the limit, so the user is warned,
                ' nothing is created and mvarIsInitialised stays False.
                If (GDIManager.GDICount + 200) > GDIManager.RegistryGDICount Then
                    Dim myMessage As String = String.Empty
                    myMessage = "Executing new panel would exceede the maximum number of available GDI objects on your system." & vbCrLf
                    myMessage += "To execute new panel, please increase your registry setting:" & vbCrLf
                    myMessage += "Software\Microsoft\Windows NT\CurrentVersion\Windows\GDIProcessHandleQuota" & vbCrLf
                    myMessage += "to 16384 instead of the default value, or contact your administrator." & vbCrLf
                    myMessage += "If you do not succeed,please close the already opened document." & vbCrLf
                    myMessage += vbCrLf
                    myMessage += "Statistics: " & vbCrLf
                    myMessage += "Current Usage of GDI by CubePlayer is : " & GDIManager.GDICount.ToString() & vbCrLf
                    myMessage += "System default Usage of GDI is : " & GDIManager.RegistryGDICount.ToString
                    MessageBox.Show(myMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                QueryTableSource = New CubePlayerResultsTableSource

                Dim myLicense As String = ""

                ' Edition, version and formatting settings come from the QueryDashBoard stored in
                ' the parent form's Tag. If there is no parent form, Tag or client, the table
                ' source keeps its own settings; a Tag of another type fails the conversion and
                ' ends in the Catch below.
                If Not Me.ParentForm Is Nothing AndAlso Not Me.ParentForm.Tag Is Nothing Then
                    Dim MyQueryDashBoard As QueryDashBoard = Me.ParentForm.Tag
                    If Not MyQueryDashBoard Is Nothing AndAlso Not MyQueryDashBoard.Client Is Nothing Then
                        QueryTableSource.CPEditionSet = MyQueryDashBoard.Client.CPEditionShortSet
                        QueryTableSource.CPVersionSet = MyQueryDashBoard.Client.CPEditionVersion

                        QueryTableSource.IsCPNonFormatedValue = MyQueryDashBoard.Client.SetIsCubePlayerUseNonFormatedValue
                    End If
                End If

                QueryTableSource.Dock = DockStyle.Fill
                QueryTableSource.ShowHeaders = False
                ' The image lists are assigned before PreparePopupMenuImages, so that call runs
                ' with the host's lists already in place.
                QueryTableSource.ImageList16 = ImageList16
                QueryTableSource.ImageList16Olap = ImageList16Olap
                QueryTableSource.ImageList16KPI = ImageList16KPI
                QueryTableSource.ImageList32KPI = ImageList32KPI
                QueryTableSource.PreparePopupMenuImages()
                ' Localization
                QueryTableSource.SelectedLanguage = Me.SelectedLanguage
                tpGrid.Controls.Add(QueryTableSource)

                ' The graph source is created before InitializeGraph2Dand3D because that method
                ' sets it up without checking it for Nothing.
                QueryGraph2DSource = New CubePlayerResultsGraph2DSource
                Me.InitializeGraph2Dand3D()
                tpGraph2D.Controls.Add(QueryGraph2DSource)

                mvarIsInitialised = True
            Catch ex As Exception
                ' Any failure is shown in a message box and swallowed; mvarIsInitialised stays
                ' False, while controls already added to the pages stay there.
                System.Windows.Forms.MessageBox.Show("InitialiseControlState" & vbCrLf & ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End Sub
        ''' <summary>
        ''' Sets up the graph source that InitialiseControlState has just created and links it to
        ''' the table source's grid; its own errors are shown in a message box rather than passed to
        ''' the caller.
        ''' </summary>
        Private Sub InitializeGraph2Dand3D()
            Try
                'Basic, Default 3D Chart type
                Dim useGraph3D As Boolean = True

                If (useGraph3D = True) Then

                    ' In this branch both the 2D and the 3D graph controls are visible, and the 3D
                    ' one is docked to fill the source.
                    QueryGraph2DSource.Dock = DockStyle.Fill
                    QueryGraph2DSource.ShowHeaders = False
                    QueryGraph2DSource.ImageList16 = ImageList16
                    QueryGraph2DSource.ImageList16Olap = ImageList16Olap
                    QueryGraph2DSource.PreparePopupMenuImages()
                    QueryGraph2DSource.SelectedLanguage = Me.SelectedLanguage
                    QueryGraph2DSource.GraphControl.Visible = True
                    QueryGraph2DSource.GraphControl3D.Visible = True

                    QueryGraph2DSource.GraphControl3D.Dock = DockStyle.Fill

                Else '2D Chart

                    ' Here only the 2D graph control is visible, and neither graph control is
                    ' given a Dock setting.
                    QueryGraph2DSource.Dock = DockStyle.Fill
                    QueryGraph2DSource.ShowHeaders = False
                    QueryGraph2DSource.ImageList16 = ImageList16
                    QueryGraph2DSource.ImageList16Olap = ImageList16Olap
                    QueryGraph2DSource.PreparePopupMenuImages()
                    QueryGraph2DSource.SelectedLanguage = Me.SelectedLanguage
                    QueryGraph2DSource.GraphControl.Visible = True
                    QueryGraph2DSource.GraphControl3D.Visible = False

                End If

                ' If reading the table source's grid fails, the error is shown and Grid is set to
                ' Nothing, so the graph goes on without a link to the grid.
                Try
                    'FQRS 605
                    QueryGraph2DSource.Grid = Me.CubePlayerResultsTableSource.GridQueryControl
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("InitializeGraph2Dand3D - FQRS 605" & vbCrLf & ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    QueryGraph2DSource.Grid = Nothing

                End Try

            Catch ex As Exception
                'FQRS 622
                System.Windows.Forms.MessageBox.Show("Grid to GraphControl - FQRS 622" & vbCrLf & ex.Message, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

            End Try

        End Sub
#End Region
#Region "Friend - Header image"
        ''' <summary>
        ''' Empty here; OnTabMainControlSelectionChanged calls it after each page change once the
        ''' control is initialised.
        ''' </summary>
        Friend Overridable Sub SetHeaderImage()

        End Sub
#End Region
#End Region

#Region "Public - Properties"
        ' Properites

#Region "Public - Query Properties"
        ' Properties
        Public ReadOnly Property SelectedDisplay() As Integer
            Get
                ' Returns TAB_PAGE_GRID (0) or TAB_PAGE_GRAPH2D (1).
                Return TabMainControl.SelectedPageIndex
            End Get
        End Property

        Public Overridable ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
            Get
                Return QueryTableSource
            End Get
        End Property
        Public Overridable ReadOnly Property CubePlayerResultsGraph2DSource() As CubePlayerResultsGraph2DSource
            Get
                Return QueryGraph2DSource
            End Get
        End Property

#End Region
        'Public

#Region "Public - Properties"
        ' Properties
        Public Overridable ReadOnly Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
            Get
                ' Returns Nothing both before initialisation and when the table source holds no
                ' result.
                If QueryTableSource Is Nothing Then Return Nothing
                Return QueryTableSource.QueryTableResult
            End Get
        End Property
        Public Overridable ReadOnly Property IsInitialised() As Boolean
            Get
                Return mvarIsInitialised
            End Get
        End Property
        ''' <summary>
        ''' A cell set with one or two axes gives True; one with zero or three axes gives False, as
        ''' does a missing table source, result or cell set.
        ''' </summary>
        Public Overridable ReadOnly Property IsGraph2DEnabled() As Boolean
            Get
                If QueryTableSource Is Nothing Then Return False
                If QueryTableSource.QueryTableResult Is Nothing Then Return False
                If QueryTableSource.QueryTableResult.CellSet Is Nothing Then Return False
                If QueryTableSource.QueryTableResult.CellSet.Axes.Count > 2 Or _
                   QueryTableSource.QueryTableResult.CellSet.Axes.Count < 1 Then Return False
                Return True
            End Get
        End Property
#End Region

        'Public

#Region "Public - Initialisation Methods"
        ''' <summary>
        ''' Empty here, so calling it does nothing unless a derived class overrides it.
        ''' </summary>
        Public Overridable Sub ExecuteQuery( _
            Optional ByVal MyInternalQuery As Boolean = False, _
            Optional ByVal MyQueryClipBoardMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember = Nothing _
            )
        End Sub
#End Region
        'Public

#Region "Public - Display Methods"
        Public Overridable Sub ShowGrid()
        End Sub
        Public Overridable Sub ShowGraph2D()
        End Sub
#End Region
        'Public

#Region "Public - PropertyChanged event Handlers"
        Public Overridable Sub OnPanelChanged(ByVal MyValue As Boolean)
        End Sub
        Public Overridable Sub OnPanelNameChanged()
        End Sub
#End Region
        'Private

#Region "Protected - Sources event Handlers"
        ''' <summary>
        ''' The Handles clauses route PropertyChanged from both WithEvents sources here, but the
        ''' events are ignored unless a derived class overrides these methods.
        ''' </summary>
        Protected Overridable Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryTableSource.PropertyChanged
        End Sub
        Protected Overridable Sub OnQueryResultsGraph2DSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryGraph2DSource.PropertyChanged
        End Sub
#End Region

#Region "Protected - Sources Methods"
        ''' <summary>
        ''' Header click and double-click from the base class arrive here and are ignored unless a
        ''' derived class overrides them.
        ''' </summary>
        Protected Overridable Sub OnHeaderClick(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs) Handles MyBase.HeaderClick
        End Sub
        Protected Overridable Sub OnHeaderDoubleClick(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs) Handles MyBase.HeaderDoubleClick
        End Sub
        ''' <summary>
        ''' Only the table source receives busy clicks; the graph source is never told about them,
        ''' and the click is dropped before initialisation.
        ''' </summary>
        Protected Overridable Sub OnBusyClick(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs) Handles MyBase.BusyClick
            If Not QueryTableSource Is Nothing Then
                QueryTableSource.OnBusyClick(Sender, e)
            End If
        End Sub
#End Region
        'Protected

#Region "Protected - Vizual elements event handlers"
#End Region
        'Protected

#Region "Protected - Vizual elements methods"
#End Region
        'protected

#Region "Protected - hot spot event handler"
        ''' <summary>
        ''' Any selection change raised before InitialiseControlState completes is ignored, so
        ''' SetHeaderImage never runs while the sources are missing.
        ''' </summary>
        Protected Overrides Sub OnTabMainControlSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not mvarIsInitialised Then Exit Sub
            SetHeaderImage()
        End Sub
#End Region
        'protected

#Region "Friend - Localization"
        ''' <summary>
        ''' Applies mvarCulture to the shared resource class, which affects every user of those
        ''' resources, then passes the language to each source that exists. Sources created later
        ''' get the language when InitialiseControlState assigns SelectedLanguage.
        ''' </summary>
        Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
            If Not mvarCulture Is Nothing Then Global.GarroTix.My.Resources.CubePlayerLocalization.Culture = mvarCulture
            If Not QueryTableSource Is Nothing Then QueryTableSource.SelectedLanguage = Me.SelectedLanguage
            If Not QueryGraph2DSource Is Nothing Then QueryGraph2DSource.SelectedLanguage = Me.SelectedLanguage
        End Sub

        ''' <summary>
        ''' Starts at 0, so setting SelectedLanguage to the enum member with value 0 is treated as
        ''' no change and leaves mvarCulture as Nothing.
        ''' </summary>
        Protected mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = 0
        Protected mvarCulture As System.Globalization.CultureInfo
        Public Overridable Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
            Get
                Return mvarSelectedLanguage
            End Get
            Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
                ' Setting the same language again returns without touching the culture or the
                ' sources.
                If mvarSelectedLanguage <> Value Then
                    mvarSelectedLanguage = Value
                    ' CurrentCulture is kept as the culture when the new language matches none of
                    ' the cases below.
                    If mvarCulture Is Nothing Then
                        mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    End If


                    'bug fix 1053 - language tab was not updating
                    Select Case mvarSelectedLanguage
                        Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                        Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croation
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                        Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                        Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                        Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")

                    End Select

                    ' Runs only when the language has actually changed, after mvarCulture has been
                    ' updated.
                    ResetLocalization()
                End If
            End Set
        End Property
#End Region

#End Region
    End Class
End Namespace
