Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDashBoardSource

        ''' <summary>
        ''' The dashboard item this window shows.
        ''' </summary>
        Public ReadOnly Property QueryDashBoard() As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard
            Get
                Return mvarQueryDashBoard
            End Get
        End Property

        ''' <summary>
        ''' The data source of the panel last activated; the main form reads it for the panel
        ''' commands.
        ''' </summary>
        Public ReadOnly Property CurrentPanelSource() As Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
            Get
                Return mvarCurrentPanelSource
            End Get
        End Property

        ''' <summary>
        ''' Remove Group acts on the current panel's group (FormMain's OnMenuWindowsRemoveGroup).
        ''' </summary>
        Public Overrides ReadOnly Property IsRemoveGroupEnabled() As Boolean
            Get
                Return IsRemovePanelEnabled AndAlso mvarCurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Remove Panel acts on the current panel (FormMain's OnMenuWindowsRemovePanel).
        ''' </summary>
        Public Overrides ReadOnly Property IsRemovePanelEnabled() As Boolean
            Get
                Return mvarCurrentPanelSource IsNot Nothing AndAlso mvarCurrentPanelSource.QueryDashBoardPanel IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' True when the current panel shows its 2D graph (its graph page is selected).
        ''' </summary>
        Public Overrides Function IsGraphPanelPresent() As Boolean
            Return IsGraph2DEnabled AndAlso mvarCurrentPanelSource.SelectedDisplay = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.TAB_PAGE_GRAPH2D
        End Function

        ''' <summary>
        ''' Runs the dashboard under its linked parameters. The base runs every panel; the viewer's
        ''' dashboard overrides it to apply the parameter named paramName first.
        ''' </summary>
        Protected Overridable Sub ExecuteLinkedParameters(Optional ByVal paramName As String = Nothing)
            ExecuteWithLinkedParameters()
        End Sub

    End Class

    ''' <summary>
    ''' Settings the dashboard files are written with.
    ''' </summary>
    Public NotInheritable Class StaticPreferences
        ''' <summary>
        ''' The encoding of the program's files (015's EncodingUtility); its HeaderName goes into
        ''' the XML declaration.
        ''' </summary>
        Public Shared ReadOnly Property CubePlayerEncoding() As System.Text.Encoding
            Get
                Return GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding()
            End Get
        End Property
    End Class

End Namespace
