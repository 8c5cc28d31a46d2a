' Drives the report object model against the report server of ReportServerFixture. Rdl builds a
' report definition with one data source, data set and parameter. The tests publish it into
' folders and read back listings, data sources, parameters and data sets. They also delete a
' report and read a data source linked to the seeded Shared source. The server process and its
' catalog last for the whole class, so each test publishes under its own folder or report name.
Imports System.Text
Imports GarroTix.ReportingServices.ObjectModel
Imports GarroTix.ReportingServices.ReportingServices2005
Imports Xunit

''' <summary>
''' The report object model against the report server stand-in: folders list their children, and a
''' report published from an RDL gives back its data sources and parameters and can be deleted.
''' </summary>
Public Class ReportingServicesTests
    Implements IClassFixture(Of ReportServerFixture)

    ''' <summary>
    ''' Only written into the definition and compared with the connection string read back.
    ''' </summary>
    Private Const ConnectString As String = "Data Source=http://127.0.0.1:8765/xmla;Catalog=Sales"
    Private ReadOnly mvarServer As Server

    Public Sub New(ByVal fixture As ReportServerFixture)
        ' xUnit builds a class instance per test, so each test gets its own connected Server over
        ' the shared process.
        mvarServer = New Server("Local", fixture.Url)
        mvarServer.Connect(Nothing, Nothing)
    End Sub

    ''' <summary>An RDL in the shape the query designer publishes: one data source, data set and parameter.</summary>
    Private Shared Function Rdl() As Byte()
        ' VB XML literal; the embedded expression writes ConnectString, and the namespace marks a
        ' 2005 report definition.
        Dim report = <Report xmlns="http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition">
                         <DataSources>
                             <DataSource Name="DS1">
                                 <ConnectionProperties>
                                     <DataProvider>OLEDB</DataProvider>
                                     <ConnectString><%= ConnectString %></ConnectString>
                                     <IntegratedSecurity>true</IntegratedSecurity>
                                 </ConnectionProperties>
                             </DataSource>
                         </DataSources>
                         <DataSets>
                             <DataSet Name="Set1">
                                 <Query><CommandText>SELECT [Measures].[Amount] ON 0 FROM [Sales]</CommandText><DataSourceName>DS1</DataSourceName></Query>
                             </DataSet>
                         </DataSets>
                         <ReportParameters>
                             <ReportParameter Name="Year"><DataType>String</DataType><Prompt>Year</Prompt></ReportParameter>
                         </ReportParameters>
                         <Body><ReportItems/><Height>1cm</Height></Body>
                     </Report>
        ' CreateReport takes the definition as bytes, so the element's text is encoded as UTF-8.
        Return Encoding.UTF8.GetBytes(report.ToString())
    End Function

    <Fact>
    Public Sub Folder_ListsTheReportsPublishedIntoIt()
        ' The folder goes under the root "/", and the report under the new folder's path.
        mvarServer.CreateFolder("Sales", "/", Nothing)
        mvarServer.CreateReport("Monthly", "/Sales", False, Rdl(), Nothing)

        Dim folder = Assert.IsType(Of Folder)(mvarServer.GetCatalogItemByName("Sales"))
        Dim report = Assert.IsType(Of Report)(Assert.Single(folder.CatalogItems))
        Assert.Equal("Monthly", report.Name)
        Assert.Equal("/Sales/Monthly", report.CatalogItem.Path)
    End Sub

    <Fact>
    Public Sub Report_ReadsBackDataSourcesAndParameters_ThenIsDeleted()
        mvarServer.CreateFolder("Finance", "/", Nothing)
        mvarServer.CreateReport("Budget", "/Finance", False, Rdl(), Nothing)
        Dim folder = CType(mvarServer.GetCatalogItemByName("Finance"), Folder)
        ' Published as Budget and looked up as budget, so a folder's lookup by name ignores case.
        Dim report = Assert.IsType(Of Report)(folder.GetCatalogItemByName("budget"))

        Dim source As ReportDataSource = Assert.Single(report.GetReportDataSources())
        Assert.Equal("DS1", source.Name)
        Assert.Equal("OLEDB", source.DataProvider)
        Assert.Equal(ConnectString, source.ConnectionString)
        ' IntegratedSecurity true in the definition comes back as Integrated credential retrieval.
        Assert.Equal(CredentialRetrievalEnum.Integrated, source.DatasourceDefinition.CredentialRetrieval)
        Dim parameter As ReportParameter = Assert.Single(report.GetReportParameters())
        Assert.Equal("Year", parameter.Name)
        Assert.Equal("Set1", Assert.Single(report.GetReportDataSets()).Name)

        ' Removing the report from the folder's collection deletes it on the server, which the
        ' path listing then shows as empty.
        folder.CatalogItems.Remove(report)
        Assert.Empty(mvarServer.GetCatalogItemsByPath("/Finance"))
    End Sub

    <Fact>
    Public Sub Report_ReadsASharedDataSourceThroughItsReference()
        ' A definition without namespace whose only data source refers to the seeded Shared source
        ' by name.
        Dim rdl = <Report><DataSources><DataSource Name="DS1"><DataSourceReference>Shared</DataSourceReference></DataSource></DataSources></Report>
        mvarServer.CreateReport("Linked", "/", False, Encoding.UTF8.GetBytes(rdl.ToString()), Nothing)

        Dim source As ReportDataSource = Assert.Single(CType(mvarServer.GetCatalogItemByName("Linked"), Report).GetReportDataSources())
        Assert.Equal("DS1", source.Name)
        Assert.True(source.ISLinkedToSharedDS)
        Assert.Equal("Shared", source.SharedDataSourceName)
        ' Provider and credential retrieval come from Shared.rds: its Extension OLEDB-MD, and None
        ' as it defines no credentials.
        Assert.Equal("OLEDB-MD", source.DataProvider)
        Assert.Equal(CredentialRetrievalEnum.None, source.DatasourceDefinition.CredentialRetrieval)
    End Sub
End Class
