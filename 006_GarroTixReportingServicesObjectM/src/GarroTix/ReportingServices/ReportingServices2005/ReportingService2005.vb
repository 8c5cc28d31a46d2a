' Declares a SOAP client for the report server's web service, along with the XML-serializable
' types its messages carry. Each method hands its arguments to Invoke under an action built from
' ServiceNamespace plus the method name, using document/literal wrapped style. A method with a
' result casts the first element of Invoke's returned array. Methods marked with the
' BatchHeaderValue header carry the batch: CreateBatch returns an ID, the caller places it in a
' BatchHeader, then CreateReport, CreateFolder and DeleteItem go out under it, and ExecuteBatch
' sends the same header to run them. DataSource.Item holds one of three
' DataSourceDefinitionOrReference subclasses, chosen by element name.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.GarroTix.ReportingServices.ReportingServices2005

    ''' <summary>
    ''' SOAP 1.1 client of the report server web service, with the methods the object model and
    ''' the viewer call. Server inherits it and sets Url and Credentials on Connect.
    ''' </summary>
    <WebServiceBinding(Name:="ReportingService2005Soap", [Namespace]:=ReportingService2005.ServiceNamespace)>
    Partial Public Class ReportingService2005
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Every binding, method and XmlType attribute uses this constant. Changing it changes the
        ''' request elements, response elements and SOAP actions of all calls at once.
        ''' </summary>
        Public Const ServiceNamespace As String = "http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices"

        ''' <summary>
        ''' While set, the server queues the batched calls under its BatchID until ExecuteBatch.
        ''' </summary>
        Public BatchHeaderValue As BatchHeader

        ''' <summary>
        ''' Invoke returns the response's out values as an array, and index 0 is the return value.
        ''' The CatalogItems array element is read into CatalogItem objects, and the CType still
        ''' checks the cast at run time.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/ListChildren", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ListChildren(ByVal Item As String, ByVal Recursive As Boolean) As <XmlArray("CatalogItems")> CatalogItem()
            Return CType(Me.Invoke("ListChildren", New Object() {Item, Recursive})(0), CatalogItem())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "/GetReportDefinition", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetReportDefinition(ByVal Report As String) As <XmlElement("Definition", DataType:="base64Binary")> Byte()
            Return CType(Me.Invoke("GetReportDefinition", New Object() {Report})(0), Byte())
        End Function

        ''' <summary>
        ''' The SoapHeader attribute ties this call to BatchHeaderValue. While that field is
        ''' Nothing, no batch header is sent and the call runs on its own.
        ''' </summary>
        <SoapHeader("BatchHeaderValue"), SoapDocumentMethod(ServiceNamespace & "/CreateReport", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function CreateReport(ByVal Report As String, ByVal Parent As String, ByVal Overwrite As Boolean, <XmlElement(DataType:="base64Binary")> ByVal Definition As Byte(), ByVal Properties As [Property]()) As <XmlArray("Warnings")> Warning()
            Return CType(Me.Invoke("CreateReport", New Object() {Report, Parent, Overwrite, Definition, Properties})(0), Warning())
        End Function

        <SoapHeader("BatchHeaderValue"), SoapDocumentMethod(ServiceNamespace & "/CreateFolder", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Sub CreateFolder(ByVal Folder As String, ByVal Parent As String, ByVal Properties As [Property]())
            ' The response carries no values, so Invoke's result is dropped.
            Me.Invoke("CreateFolder", New Object() {Folder, Parent, Properties})
        End Sub

        <SoapHeader("BatchHeaderValue"), SoapDocumentMethod(ServiceNamespace & "/DeleteItem", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Sub DeleteItem(ByVal Item As String)
            Me.Invoke("DeleteItem", New Object() {Item})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "/GetItemDataSources", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetItemDataSources(ByVal Item As String) As <XmlArray("DataSources")> DataSource()
            Return CType(Me.Invoke("GetItemDataSources", New Object() {Item})(0), DataSource())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "/GetDataSourceContents", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetDataSourceContents(ByVal DataSource As String) As <XmlElement("Definition")> DataSourceDefinition
            Return CType(Me.Invoke("GetDataSourceContents", New Object() {DataSource})(0), DataSourceDefinition)
        End Function

        ''' <summary>
        ''' CreateBatch carries no batch header, so it can be called before BatchHeaderValue is set.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "/CreateBatch", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function CreateBatch() As <XmlElement("BatchID")> String
            Return CType(Me.Invoke("CreateBatch", New Object() {})(0), String)
        End Function

        ''' <summary>
        ''' ExecuteBatch needs the header so the server knows which batch to run. Nothing here
        ''' clears BatchHeaderValue afterwards, so later header-bearing calls keep the same BatchID
        ''' until the caller resets it.
        ''' </summary>
        <SoapHeader("BatchHeaderValue"), SoapDocumentMethod(ServiceNamespace & "/ExecuteBatch", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Sub ExecuteBatch()
            Me.Invoke("ExecuteBatch", New Object() {})
        End Sub
    End Class

    ''' <summary>
    ''' IsNullable False means the header element is never written as a nil root.
    ''' </summary>
    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace), XmlRoot([Namespace]:=ReportingService2005.ServiceNamespace, IsNullable:=False)>
    Public Class BatchHeader
        Inherits SoapHeader
        ''' <summary>
        ''' This ID comes from CreateBatch and links the queued calls to ExecuteBatch.
        ''' </summary>
        Public Property BatchID As String
    End Class

    ''' <summary>
    ''' Values are serialized by member name, so the names must match the service's strings exactly.
    ''' Their order has no effect on the XML.
    ''' </summary>
    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Enum ItemTypeEnum
        Unknown
        Folder
        Report
        Resource
        LinkedReport
        DataSource
        Model
    End Enum

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class CatalogItem
        Public Property Name As String
        Public Property Path As String
        Public Property Type As ItemTypeEnum
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class [Property]
        Public Property Name As String
        Public Property Value As String
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class Warning
        Public Property Message As String
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Enum CredentialRetrievalEnum
        Prompt
        Store
        Integrated
        None
    End Enum

    ''' <summary>
    ''' XmlInclude registers the three derived types with the serializer, which otherwise cannot
    ''' write or read them where the base type is declared.
    ''' </summary>
    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    <XmlInclude(GetType(DataSourceDefinition)), XmlInclude(GetType(DataSourceReference)), XmlInclude(GetType(InvalidDataSourceReference))>
    Public Class DataSourceDefinitionOrReference
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class DataSourceDefinition
        Inherits DataSourceDefinitionOrReference
        Public Property Extension As String
        Public Property ConnectString As String
        ''' <summary>
        ''' This picks how the server obtains credentials for the connection. Its values are those
        ''' of CredentialRetrievalEnum.
        ''' </summary>
        Public Property CredentialRetrieval As CredentialRetrievalEnum
        Public Property WindowsCredentials As Boolean
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class DataSourceReference
        Inherits DataSourceDefinitionOrReference
        Public Property Reference As String
    End Class

    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class InvalidDataSourceReference
        Inherits DataSourceDefinitionOrReference
    End Class

    ''' <summary>
    ''' A report's data source: an embedded definition, a reference to a shared one, or an
    ''' invalid reference.
    ''' </summary>
    <XmlType([Namespace]:=ReportingService2005.ServiceNamespace)>
    Public Class DataSource
        Public Property Name As String
        ''' <summary>
        ''' When reading, the element name selects which subclass is created. When writing, the
        ''' runtime type of Item selects the element name, so any other subclass cannot be
        ''' serialized.
        ''' </summary>
        <XmlElement("DataSourceDefinition", GetType(DataSourceDefinition)), XmlElement("DataSourceReference", GetType(DataSourceReference)), XmlElement("InvalidDataSourceReference", GetType(InvalidDataSourceReference))>
        Public Property Item As DataSourceDefinitionOrReference
    End Class

    ''' <summary>
    ''' Each of these event-args classes only passes the error, the cancellation flag and the user
    ''' state to AsyncCompletedEventArgs. The Friend constructors limit creating them to this
    ''' assembly.
    ''' </summary>
    Public Class SetModelDefinitionCompletedEventArgs
        Inherits AsyncCompletedEventArgs
        Friend Sub New(ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Class SetReportDefinitionCompletedEventArgs
        Inherits AsyncCompletedEventArgs
        Friend Sub New(ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Class ValidateExtensionSettingsCompletedEventArgs
        Inherits AsyncCompletedEventArgs
        Friend Sub New(ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

End Namespace
