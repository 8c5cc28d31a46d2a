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

    End Class
End Namespace
