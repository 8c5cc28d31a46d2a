' Holds one named data source of a report. Its connection details are read straight from a
' Reporting Services 2005 DataSourceDefinition, and it carries two caller-set values recording
' whether it links to a shared data source and under which name.
Option Strict On
Option Explicit On 

Imports GarroTix.ReportingServices.ReportingServices2005.DataSourceDefinition
Public Class ReportDataSource
    Private mvarName As String
    Private mvarReport As Report
    ''' <summary>
    ''' ConnectionString, DataProvider and IntegratedSecurity read this object on every access, so
    ''' if it is Nothing each of them throws.
    ''' </summary>
    Private mvarDatasourceDefinition As GarroTix.ReportingServices.ReportingServices2005.DataSourceDefinition
    Private mvarSharedDataSourceName As String
    Private mvarIsLikedToSharedDS As Boolean
    Public Sub New(ByVal MyReport As Report, ByVal MyName As String, ByVal MyDataSourceDefinition As GarroTix.ReportingServices.ReportingServices2005.DataSourceDefinition)
        mvarReport = MyReport
        mvarDatasourceDefinition = MyDataSourceDefinition
        mvarName = MyName
        mvarSharedDataSourceName = ""
        mvarIsLikedToSharedDS = False
    End Sub


    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property


    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property


    Public ReadOnly Property Server() As Server
        Get
            Return mvarReport.Server
        End Get
    End Property


    Public ReadOnly Property DatasourceDefinition() As GarroTix.ReportingServices.ReportingServices2005.DataSourceDefinition
        Get
            Return mvarDatasourceDefinition
        End Get
    End Property


    Public ReadOnly Property ConnectionString() As String
        Get
            Return mvarDatasourceDefinition.ConnectString
        End Get
    End Property


    ''' <summary>
    ''' Returns the definition's Extension, the name of the data processing extension that serves as
    ''' the provider.
    ''' </summary>
    Public ReadOnly Property DataProvider() As String
        Get
            Return mvarDatasourceDefinition.Extension
        End Get
    End Property


    ''' <summary>
    ''' True when the definition's WindowsCredentials flag is set.
    ''' </summary>
    Public ReadOnly Property IntegratedSecurity() As Boolean
        Get
            Return mvarDatasourceDefinition.WindowsCredentials
        End Get
    End Property

    ''' <summary>
    ''' Starts empty and changes only through this setter; nothing here checks it against
    ''' ISLinkedToSharedDS.
    ''' </summary>
    Public Property SharedDataSourceName() As String
        Get
            Return mvarSharedDataSourceName
        End Get
        Set(ByVal Value As String)
            mvarSharedDataSourceName = Value
        End Set
    End Property

    Public Property ISLinkedToSharedDS() As Boolean
        Get
            Return mvarIsLikedToSharedDS
        End Get
        Set(ByVal Value As Boolean)
            mvarIsLikedToSharedDS = Value
        End Set
    End Property
End Class
