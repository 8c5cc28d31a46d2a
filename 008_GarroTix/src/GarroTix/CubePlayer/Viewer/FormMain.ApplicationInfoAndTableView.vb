' Exposes the main window to the Orion application host and routes ribbon commands to whichever
' docked document is active. Most members branch on the active document form's full type name.
' They then reach that document's settings in one of two ways. For a query designer, editor or
' history item they go through the form's Tag. For dashboards and multi-source static reports they
' climb five Parent levels from the results table source to a panel held in a Tag. The MG-preset
' toggle writes an AK string through AKString and then calls RefreshActiveDocument, while
' BlockMGLoadDefaults lets one PressedChanged event pass without doing so. Unmatched form types
' fall through, leaving results empty or Nothing.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.DockingManager
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.Forms
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization, IApplication, IParticle

#Region " IApplication "

    ''' <summary>
    ''' Created with the form, so Extensions is not Nothing unless the host assigns Nothing.
    ''' </summary>
    Private varExtensions As New ApplicationExtensions

    Public Property Extensions() As GarroTix.Orion.Applications.ApplicationExtensions Implements GarroTix.Orion.Applications.IApplication.Extensions
        Get
            Return varExtensions
        End Get
        Set(ByVal Value As GarroTix.Orion.Applications.ApplicationExtensions)
            varExtensions = Value
        End Set
    End Property

    Public Property Caption() As String Implements GarroTix.Orion.Applications.IApplication.Caption
        Get
            ' Caption is the form's Text, so the host's caption and the window title are the same
            ' value.
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public Property Description() As String Implements GarroTix.Orion.Applications.IApplication.Description
        Get
            ' Fixed text; the setter discards its value, so the host cannot change the
            ' description.
            Return "GarroTix Tetral CubePlayer"
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property Key() As String Implements GarroTix.Orion.Applications.IApplication.Key
        Get
            ' Fixed key; assignments are ignored for the same reason.
            Return "CP2"
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property Identification() As GarroTix.Orion.Core.IPID Implements GarroTix.Orion.Applications.IApplication.Identification
        Get
            ' No identification, connections or configuration are provided: these getters return
            ' Nothing and their setters do nothing, so host code reading them has to cope with
            ' Nothing.
            Return Nothing
        End Get
        Set(ByVal Value As GarroTix.Orion.Core.IPID)
        End Set
    End Property

    Public Property Connections() As DataSources Implements IApplication.Connections
        Get
            Return Nothing
        End Get
        Set(ByVal Value As DataSources)
        End Set
    End Property

    Public Property Configuration() As IApplicationConfiguration Implements IApplication.Configuration
        Get
            Return Nothing
        End Get
        Set(Value As IApplicationConfiguration)

        End Set
    End Property

    Public Property UserInterface() As IWin32Window Implements IApplication.UserInterface
        Get
            ' The form itself serves as the host's window; a value set by the host is ignored.
            Return Me
        End Get
        Set(ByVal value As System.Windows.Forms.IWin32Window)

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Docks the passed form as a document in this window's DockingManager panel. f must be a
    ''' DockContent, otherwise CType throws InvalidCastException. Limiting DockAreas to Document and
    ''' hinting DockState.Document keeps it a document rather than a side or floating pane.
    ''' </summary>
    Public Sub ShowWindow(ByVal f As Form) Implements GarroTix.Orion.Applications.IApplication.ShowWindow
        With CType(f, DockContent)
            .DockAreas = DockAreas.Document
            .DockPadding.All = 0
            .CloseButton = True
            .DockPanel = DockingManager
            .ShowHint = DockState.Document
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Syncs the toggle from an AK string. Only the exact, case-sensitive value "MGPreset" presses
    ''' it; anything else, including empty or Nothing, releases it. Only the button changes. If that
    ''' raises PressedChanged, the handler writes AKString back unless BlockMGLoadDefaults was set
    ''' first.
    ''' </summary>
    Public Sub MG_RB_OutsideSet(ByVal MojAkString As String)

        If MojAkString = "MGPreset" Then
            rbtMGLoadDefaults.Pressed = True
        Else
            rbtMGLoadDefaults.Pressed = False
        End If

    End Sub

    ''' <summary>
    ''' One-shot suppression flag: rbtMGLoadDefaults_PressedChanged clears it and returns on the
    ''' first event it sees while it is True.
    ''' </summary>
    Property BlockMGLoadDefaults() As Boolean
        Get
            Return varBlockMGLoadDefaults
        End Get
        Set(ByVal Value As Boolean)
            varBlockMGLoadDefaults = Value
        End Set
    End Property

    Public Sub rbtMGLoadDefaults_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtMGLoadDefaults.PressedChanged

        ' Consumes the flag, so exactly one event is swallowed and later ones proceed normally.
        If varBlockMGLoadDefaults Then
            BlockMGLoadDefaults = False
            Exit Sub
        End If

        ' With no active document, or one without a Tag, there is nowhere to store the preset, so
        ' the event is ignored and nothing refreshes.
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

        ' Pressed stores the marker "MGPreset"; released stores an empty string, the same value
        ' AKString reports when it finds no target.
        If rbtMGLoadDefaults.Pressed Then
            Me.AKString = "MGPreset"
        Else
            Me.AKString = String.Empty
        End If

        ' Redraws so the active document applies the new AK string; RefreshActiveDocument relies
        ' on the checks above, because it does not test for a missing active document itself.
        Me.RefreshActiveDocument()

    End Sub

    ''' <summary>
    ''' Reads and writes the AK string of the object behind the active document, chosen by the
    ''' form's full type name. A designer form uses its QueryDesigner Tag. A results form uses its
    ''' Tag when that is a QueryHistory, or a QueryEditor once a results table exists. A dashboard
    ''' form uses the QueryDashBoardPanel five parents above its table source. Other forms, or any
    ''' missing link, read as empty and ignore writes.
    ''' </summary>
    Property AKString() As String
        Get
            Dim varValue As String = String.Empty

            If Me.DockingManager.ActiveDocument Is Nothing Then Return varValue
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return varValue

            ' Matching on the full type name string means derived or unlisted form types,
            ' including static reports, fall through to Case Else.
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    ' The designer's value is read only once a results table source exists; before
                    ' that the getter returns empty.
                    If Not (CType(Me.DockingManager.ActiveDocument, GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        varValue = (CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).Tag, QueryDesigner).AkString)
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    ' A results window holds the query editor it runs, or the history item or query
                    ' parameter it was opened from; the editor and the history item keep an AK string.
                    If TypeOf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is QueryHistory Then
                        varValue = CType(Me.DockingManager.ActiveDocument.DockHandler.Form.Tag, QueryHistory).AkString
                    ElseIf TypeOf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is QueryEditor AndAlso Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        varValue = (CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).Tag, QueryEditor).AkString)
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing) Then
                        Dim varCubePlayerResultsTableSource As CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                        ' Climbs five Parent levels from the results table to the control whose
                        ' Tag holds the dashboard panel. Each level is checked, so a table not yet
                        ' placed in the full control tree yields empty instead of throwing.
                        If Not (varCubePlayerResultsTableSource.Parent Is Nothing) Then
                            If Not (varCubePlayerResultsTableSource.Parent.Parent Is Nothing) Then
                                If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent Is Nothing) Then
                                    If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent Is Nothing) Then
                                        If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent Is Nothing) Then
                                            If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag Is Nothing) Then
                                                ' CType throws InvalidCastException if that Tag
                                                ' holds anything other than a QueryDashBoardPanel.
                                                Dim varCSBase As QueryDashBoardPanel = _
                                                               CType(varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag, QueryDashBoardPanel)
                                                varValue = varCSBase.AkString
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case Else
            End Select
            Return varValue
        End Get
        Set(ByVal value As String)

            ' Writes go nowhere without an active document that has a Tag, mirroring the getter's
            ' early returns.
            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Property
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Property
            End If

            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).Tag, QueryDesigner).AkString = (value)
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    ' A history item takes the value with no table check, while an editor also
                    ' needs a results table source, the same as in the getter.
                    If TypeOf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is QueryHistory Then
                        CType(Me.DockingManager.ActiveDocument.DockHandler.Form.Tag, QueryHistory).AkString = value
                    ElseIf TypeOf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is QueryEditor AndAlso Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).Tag, QueryEditor).AkString = value
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing) Then
                        Dim varCubePlayerResultsTableSource As CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                        If Not (varCubePlayerResultsTableSource.Parent Is Nothing) Then
                            If Not (varCubePlayerResultsTableSource.Parent.Parent Is Nothing) Then
                                If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent Is Nothing) Then
                                    If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent Is Nothing) Then
                                        If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent Is Nothing) Then
                                            If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag Is Nothing) Then
                                                Dim varCSBase As QueryDashBoardPanel = _
                                                CType(varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag, QueryDashBoardPanel)
                                                ' Besides the panel, the dashboard's table source
                                                ' receives the same value through IsAk; the other
                                                ' branches update only the Tag object.
                                                varCSBase.AkString = (value)

                                                varCubePlayerResultsTableSource.IsAk = (value)

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case Else
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Calls the active document's OnRefresh with this form as sender, but only when its results
    ''' table source exists. Assumes DockingManager.ActiveDocument is not Nothing, so callers must
    ''' check first. Forms of other types are left alone.
    ''' </summary>
    Public Sub RefreshActiveDocument()

        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If Not (CType(Me.DockingManager.ActiveDocument, GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnRefresh(Me, Nothing)
                End If

            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnRefresh(Me, Nothing)
                End If

            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing) Then
                    Dim varCubePlayerResultsTableSource As CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                    CType(Me.DockingManager.ActiveDocument, FormQueryMultiResultsSource).OnRefresh(Me, Nothing)
                End If

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Returns the table style governing the active document. Returns Nothing when there is no
    ''' document, no Tag, no results table, a broken parent chain, or an unlisted form type. Unlike
    ''' AKString it also covers both static report forms. For single-source reports and the
    ''' designer, the Tag is the style. Multi-source reports and dashboards yield the panel found
    ''' five parents up, used directly as IQueryTableStyle.
    ''' </summary>
    Public ReadOnly Property ActiveQueryTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
        Get
            Dim varQueryTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle = Nothing

            If Me.DockingManager.ActiveDocument Is Nothing Then Return varQueryTableStyle
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return varQueryTableStyle

            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing) Then
                        varQueryTableStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle)
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing) Then
                        Dim varCubePlayerResultsTableSource As CubePlayerStaticReportTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                        ' Same five-level climb as for dashboards, ending at a
                        ' QueryStaticReportPanel held in the Tag.
                        If Not (varCubePlayerResultsTableSource.Parent Is Nothing) Then
                            If Not (varCubePlayerResultsTableSource.Parent.Parent Is Nothing) Then
                                If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent Is Nothing) Then
                                    If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent Is Nothing) Then
                                        If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent Is Nothing) Then
                                            If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag Is Nothing) Then
                                                Dim varCSSRBP As QueryStaticReportPanel = CType(varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag, QueryStaticReportPanel)
                                                varQueryTableStyle = varCSSRBP
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        varQueryTableStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle)
                    End If

                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                        ' The style the window's query ran with: its editor or history item, or a parameter's query.
                        varQueryTableStyle = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource.IQueryTableStyle
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing) Then
                        Dim varCubePlayerResultsTableSource As CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                        If Not (varCubePlayerResultsTableSource.Parent Is Nothing) Then
                            If Not (varCubePlayerResultsTableSource.Parent.Parent Is Nothing) Then
                                If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent Is Nothing) Then
                                    If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent Is Nothing) Then
                                        If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent Is Nothing) Then
                                            If Not (varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag Is Nothing) Then
                                                Dim varCSBase As QueryDashBoardPanel = _
                                                CType(varCubePlayerResultsTableSource.Parent.Parent.Parent.Parent.Parent.Tag, QueryDashBoardPanel)
                                                varQueryTableStyle = varCSBase
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case Else
            End Select
            Return varQueryTableStyle
        End Get
    End Property

#Region " Menu Rerult Table "

    ''' <summary>
    ''' Resets a static report to normal display. It clears Display on every measure style and
    ''' measure, then redisplays results and optionally clears the added MG configuration. Finally
    ''' it rebuilds the panel's measure styles and the MG menu. Only single- and multi-source static
    ''' report documents are handled; anything else exits. It has no Handles clause, so it runs only
    ''' when attached with AddHandler.
    ''' </summary>
    Private Sub rbtNormalView_Click_Static(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim varStaticReportTable As CubePlayerStaticReportTableSource

        ' Select Case True runs the first Case whose TypeOf test holds, so a form passing both
        ' tests would be treated as single-source.
        Select Case True

            Case TypeOf ActiveDocument Is FormQueryStaticReportSingleSource
                varStaticReportTable = CType(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
            Case TypeOf ActiveDocument Is FormQueryStaticReportMultiSource
                varStaticReportTable = CType(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
            Case Else
                Exit Sub
        End Select

        Dim varMiniGraph As GarroTix.MiniGraph.MiniGraphEngine = ActiveMiniGraph

        If Not (varStaticReportTable Is Nothing) Then

            Try

                ' Without a style there are no measure styles to clear, so the reset stops before
                ' changing anything.
                If varStaticReportTable.IQueryTableStyle Is Nothing Then Exit Sub

                ' Display is cleared on both the style's measures and the result's measures before
                ' redisplay, so neither keeps an earlier Display setting.
                For Each varMeasureStyle As QueryMeasureStyle In varStaticReportTable.IQueryTableStyle.QueryMeasureStyles

                    varMeasureStyle.Display = Nothing
                Next

                For Each varMeasure As QueryMeasure In varStaticReportTable.QueryStaticResult.QueryMeasures

                    varMeasure.Display = Nothing
                Next


                OnMenuTableResultsDisplayQueryResults(sender, e)


                ' The style's "DoWeHaveAddMGconfig" value decides whether the user is asked.
                ' Answering No keeps that configuration while the rest of the reset still runs.
                Dim varAddConfigMGValue As Boolean = varStaticReportTable.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig")


                If varAddConfigMGValue Then

                    Dim varResult As Boolean = (MessageBox.Show(My.Resources.CubePlayerLocalization.Z00151_CLEAR_ADD_CONFIG_MG + _
                                                                     "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z00151_CLEAR_ADD_CONFIG_MG_1 + "?", "CubePlayer", _
                                                                      MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
                    If varResult Then
                        varStaticReportTable.RendererMGAddConfigClearAll()
                    End If
                End If

                ' Runs whether or not the user cleared the configuration, rebuilding the panel's
                ' measure styles from the just-cleared measures; the MG menu is then reinitialized
                ' to match.
                varStaticReportTable.QueryStaticResult.QueryStaticReportPanel.AddMeasureStyles(varStaticReportTable.QueryStaticResult.QueryMeasures)

                Me.InitializeMiniGraphMenu()

                Exit Sub
            Catch ex As Exception
                ' Any exception in the steps above, such as a Nothing QueryStaticResult, goes to
                ' the shared Orion error handler instead of propagating; steps already done stay
                ' done.
                GarroTix.Orion.Utility.E(ex)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Toggles the designer's all-members flag. Only an exact FormQueryDesignerSource qualifies,
    ''' because GetType Is compares the runtime type. Derived forms and every other document type
    ''' are ignored, as in the short-names and cell-properties handlers below.
    ''' </summary>
    Private Sub rbtAllMembers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtAllMembers.Click

        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then
            Dim varResultsQueryDesignerSource As FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
            If varResultsQueryDesignerSource Is Nothing Then
                Exit Sub
            End If
            ' Each click inverts the form's current value rather than reading the button's state.
            varResultsQueryDesignerSource.IsAllMembers = Not varResultsQueryDesignerSource.IsAllMembers
        End If

    End Sub

    Private Sub rbtShortNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtShortNames.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If


        If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then
            Dim varResultsQueryDesignerSource As FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
            If varResultsQueryDesignerSource Is Nothing Then
                Exit Sub
            End If
            ' Short names are flipped the same way, on the designer only.
            varResultsQueryDesignerSource.IsShortNames = Not varResultsQueryDesignerSource.IsShortNames
        End If
    End Sub

    Public Sub rbtCell_Properties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtCELL_PROPERTIES.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If


        If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then
            Dim varResultsQueryDesignerSource As FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
            If varResultsQueryDesignerSource Is Nothing Then
                Exit Sub
            End If
            ' Cell-properties use is flipped the same way, on the designer only.
            varResultsQueryDesignerSource.IsUseCell_Properties = Not varResultsQueryDesignerSource.IsUseCell_Properties
        End If
    End Sub

    ''' <summary>
    ''' Clears the active results grid, then asks the active document to redraw its table as a
    ''' dissipation view. The grid reset runs for any document with a Tag, before the type switch. A
    ''' print document therefore gets only the reset, and unlisted types get no dissipation call.
    ''' </summary>
    Private Sub MenuTableResultsDisplayDissapation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTableResultsDisplayDissapation.Click

        If _
        Me.DockingManager.ActiveDocument Is Nothing Then


            Exit Sub

        End If

        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

            Exit Sub

        End If

        If Not (ActiveCubePlayerResultsTableSource Is Nothing) Then

            ActiveCubePlayerResultsTableSource.ResetGrid()

        End If

        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                ' Each form is given a Nothing sender and EventArgs.Empty, as if its own command
                ' had fired.
                CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsDissipationInSet(Nothing, System.EventArgs.Empty)
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsDissipationInSet(Nothing, System.EventArgs.Empty)
            Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsDissipationInSet(Nothing, System.EventArgs.Empty)
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnTableShowAsDissipationInSet(Nothing, System.EventArgs.Empty)

            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableShowAsDissipationInSet(Nothing, System.EventArgs.Empty)
        End Select

    End Sub

#End Region

    Private Sub FormMain_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

    End Sub


End Class

End Namespace
