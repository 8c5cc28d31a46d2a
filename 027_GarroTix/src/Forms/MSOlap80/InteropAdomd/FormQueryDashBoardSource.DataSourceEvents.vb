Namespace Forms.MSOlap80.InteropAdomd
    Partial Public Class FormQueryDashBoardSource

        ''' <summary>
        ''' Handles the PropertyChanged events of the dashboard's panel sources. Table and graph
        ''' events go on to the result handlers with their child property; an activated panel, or
        ''' a click on a panel or its header, makes that panel the current one.
        ''' </summary>
        Protected Overridable Sub OnQueryDocumentDataSource(ByRef MySender As Object, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)
            Select Case MyProperty
                Case GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.QueryTableSource
                    OnQueryResultsTableSource(CType(MySender, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource), CType(MyChildProperty, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource.PropertyEnum), MyData)
                Case GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.QueryGraphSource
                    OnQueryResultsGraph2DSource(CType(MySender, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource), CType(MyChildProperty, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource.PropertyEnum), MyData)
                Case GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Activated, _
                     GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Panel, _
                     GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Header
                    If TypeOf MySender Is GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource Then
                        mvarCurrentPanelSource = CType(MySender, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Each dashboard panel shows its query in a dashboard data source, the only control of its
        ''' smart panel (the dashboard's query run, group changes and exports read Controls(0)), as
        ''' the static report's panels get theirs.
        ''' </summary>
        Protected Overrides Sub AddPanelSource(ByRef MySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel)
            If MySmartPanel Is Nothing OrElse MySmartPanel.Tag Is Nothing Then Exit Sub
            If Not MySmartPanel.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) Then Exit Sub
            Dim myPanelSource As New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource(CType(MySmartPanel.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel))
            myPanelSource.Dock = DockStyle.Fill
            myPanelSource.ImageList16 = Me.ImageList16
            myPanelSource.ImageList16Olap = Me.ImageList16Olap
            myPanelSource.ImageList16KPI = Me.ImageList16KPI
            myPanelSource.ImageList32KPI = Me.ImageList32KPI
            myPanelSource.SelectedLanguage = SelectedLanguage
            myPanelSource.InitialiseControlState()
            AddHandler myPanelSource.PropertyChanged, AddressOf OnQueryDocumentDataSource
            MySmartPanel.Controls.Add(myPanelSource)
        End Sub

    End Class
End Namespace
