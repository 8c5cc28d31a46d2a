Imports System.Windows.Forms
Imports GarroTix.ReportingServices.ReportingServices2005
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
''' <summary>
''' Wraps the report server web service with a server name, a connection URL and a cached list
''' of the root catalog items. Connecting only assigns Credentials and Url; the catalog calls
''' below go through the inherited service methods.
''' </summary>
Public Class Server
    Inherits GarroTix.ReportingServices.ReportingServices2005.ReportingService2005

#Region " Member Variables "
    Private mvarServerName As String
    Private mvarUrl As String
    Private mvarCatalogItems As CatalogItems
    Private mvarIsConnected As Boolean
#End Region

    ''' <summary>
    ''' Used only by Connect_OLD to detect whether the URL already names a service endpoint.
    ''' String.Contains is case-sensitive, so the path must match this casing exactly.
    ''' </summary>
    Private Const wsdl2005 As String = "/ReportService2005.asmx"
    Private Const wsdl2000 As String = "/ReportService.asmx"

#Region " Construction/Initialisation "
    ''' <summary>
    ''' Nothing is contacted here. RegisteredUrl starts as the given URL, and IsConnected stays
    ''' False until Connect succeeds.
    ''' </summary>
    Public Sub New(ByVal MyServerName As String, ByVal MyURL As String)
        mvarServerName = MyServerName
        mvarUrl = MyURL
        mvarIsConnected = False
        mvarRegisteredUrl = MyURL
    End Sub
#End Region

#Region " Connection Methods "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Connects to the report server.
    ''' </summary>
    ''' <param name="MyCredentials">The credentials to use for the connection</param>
    ''' <param name="MyErrorInfo">The error object to be populated if the operation fails</param>
    ''' <remarks>If no credentials are supplied then the application will be connected
    ''' using the Network Identity of the Application Pool that hosts the application.</remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Connect(ByRef MyCredentials As System.Net.ICredentials, ByRef MyErrorInfo As VirtualErrorInfoBase)
        Try
            ' In VB an unset string compares equal to "", so a missing name or URL also
            ' returns here. IsConnected stays as it was and MyErrorInfo is left untouched, so
            ' the caller sees no error.
            If mvarServerName = "" Then Exit Sub
            If mvarUrl = "" Then Exit Sub

            ' -- if the credentials supplied are nothing then
            ' use the credentials of the application pool that
            ' hosts the application.

            If Not (MyCredentials Is Nothing) Then
                Credentials = MyCredentials
            Else

                Credentials = System.Net.CredentialCache.DefaultCredentials

            End If

            ' The URL is used exactly as given, with no endpoint path appended. The caller
            ' must pass the full service address.
            Me.Url = mvarUrl

            ' connection established...
            mvarIsConnected = True
        Catch ex As Exception
            ' -- failed to connect
            MyErrorInfo = New ApplicationError( _
                ErrorTypeEnum.Application, _
                ErrorSeverityEnum.Retry, _
                ex, _
                Me.GetType.FullName)

            ' Severity Retry marks the failure as one the caller may try again.
            mvarIsConnected = False
        End Try
    End Sub
    ''' <summary>
    ''' Differs from Connect in that it prefers the values already on the base Url and Name
    ''' properties and appends an endpoint path when none is present.
    ''' </summary>
    Public Sub Connect_OLD(ByRef MyCredentials As System.Net.ICredentials, ByRef MyErrorInfo As VirtualErrorInfoBase)
        Try
            Dim myServer As String = Me.Name
            Dim myUrl As String = Me.Url

            ' -- set local variables to the mvar version
            ' if the property is empty.

            If String.IsNullOrEmpty(myServer) Then myServer = mvarServerName
            If myServer = "" Then Exit Sub

            ' A base Url left from an earlier connect takes precedence over the URL given to
            ' the constructor.
            If String.IsNullOrEmpty(myUrl) Then myUrl = mvarUrl
            If myUrl = "" Then Exit Sub

            ' -- detect which version of WSDL should be used.

            Dim IsUp2005wsdl As Boolean = False

            ' The flag is True when the URL contains either the 2005 or the 2000 path, and
            ' either one leaves the URL unchanged.
            IsUp2005wsdl = myUrl.Contains(wsdl2005)

            If IsUp2005wsdl = False Then

                IsUp2005wsdl = myUrl.Contains(wsdl2000)

            End If

            ' For example, ".../ReportServer" becomes
            ' ".../ReportServer/ReportService2005.asmx".
            If IsUp2005wsdl = False Then myUrl = myUrl & wsdl2005

            ' -- if the credentials supplied are nothing then
            ' use the credentials of the application pool that
            ' hosts the application.

            If Not (MyCredentials Is Nothing) Then
                Credentials = MyCredentials
            Else

                Credentials = System.Net.CredentialCache.DefaultCredentials

            End If

            Me.Url = myUrl

            ' connection established...
            mvarIsConnected = True
        Catch ex As Exception
            ' -- failed to connect
            MyErrorInfo = New ApplicationError( _
                ErrorTypeEnum.Application, _
                ErrorSeverityEnum.Retry, _
                ex, _
                Me.GetType.FullName)
        End Try
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Disconnects from the reporting server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Disconnect()
        ' Emptying the cached root list makes the next CatalogItems read load it again from
        ' the server. Any exception here is swallowed.
        Try

            If Not (mvarCatalogItems Is Nothing) Then
                If mvarCatalogItems.Count > 0 Then
                    mvarCatalogItems.Clear()
                End If
            End If


            ' -- connection released...
            mvarIsConnected = False
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Properties "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a value that indicates whether the application is connected with the Server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mvarIsConnected
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets/Sets the Name of the Reporting Server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Property Name() As String
        Get
            Return mvarServerName
        End Get
        Set(ByVal value As String)
            mvarServerName = value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the CatalogItems at the root level.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property CatalogItems() As CatalogItems
        Get
            ' Parent is set to the server so that Remove on this list deletes "/" followed by
            ' the item name on the server.
            If mvarCatalogItems Is Nothing Then
                mvarCatalogItems = New CatalogItems
                mvarCatalogItems.Parent = Me
            End If
            Try

                ' The list is loaded only while it is empty, so after the first load it is
                ' cached until Disconnect. An empty root folder is queried again on every
                ' read.
                If mvarCatalogItems.Count = 0 Then
                    ' -- populate
                    For Each myCatalogItem As GarroTix.ReportingServices.ReportingServices2005.CatalogItem In ListChildren("/", False)
                        Dim item As CatalogItem
                        ' Any item type not listed here becomes Unknown, so every child still
                        ' gets an entry.
                        Select Case myCatalogItem.Type
                            Case ItemTypeEnum.DataSource
                                item = New DataSource
                            Case ItemTypeEnum.Folder
                                item = New Folder
                            Case ItemTypeEnum.LinkedReport
                                item = New LinkedReport
                            Case ItemTypeEnum.Model
                                item = New Model
                            Case ItemTypeEnum.Report
                                item = New Report
                            Case ItemTypeEnum.Resource
                                item = New Resource
                            Case Else
                                item = New Unknown
                        End Select

                        ' set the item
                        item.Catalogitem = myCatalogItem

                        ' the server property is important to set as first.
                        item.Server = Me

                        ' add the item
                        mvarCatalogItems.Add(item)

                    Next
                End If

            Catch ex As Exception
                ' Disconnect clears whatever was added before the failure and sets IsConnected
                ' to False. The same, now empty, collection is still returned.
                MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Disconnect()
            End Try

            Return mvarCatalogItems
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the CatalogItem by its Name.
    ''' </summary>
    ''' <param name="MyName">A String representing the name of the CatalogItem to be 
    ''' retrieved</param>
    ''' -----------------------------------------------------------------------------
    Public Function GetCatalogItemByName(ByVal MyName As String) As CatalogItem
        ' This always queries the server and ignores the cached CatalogItems. Only root-level
        ' items are searched.
        Dim iCatalogItem As CatalogItem = Nothing
        Try

            For Each myCatalogItem As GarroTix.ReportingServices.ReportingServices2005.CatalogItem In ListChildren("/", False)
                Select Case myCatalogItem.Type
                    Case ItemTypeEnum.DataSource
                        iCatalogItem = New DataSource
                    Case ItemTypeEnum.Folder
                        iCatalogItem = New Folder
                    Case ItemTypeEnum.LinkedReport
                        iCatalogItem = New LinkedReport
                    Case ItemTypeEnum.Model
                        iCatalogItem = New Model
                    Case ItemTypeEnum.Report
                        iCatalogItem = New Report
                    Case ItemTypeEnum.Resource
                        iCatalogItem = New Resource
                    Case Else
                        iCatalogItem = New Unknown
                End Select


                ' set the item
                iCatalogItem.Catalogitem = myCatalogItem

                ' the server property is important to set as first.
                iCatalogItem.Server = Me

                ' return the item if the name matches
                If iCatalogItem.Name.ToUpper.Equals(MyName.ToUpper) Then
                    ' The first name match wins, compared case-insensitively. Children after
                    ' the match are not wrapped.
                    Return iCatalogItem
                End If
            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the CatalogItems located at the specified path.
    ''' </summary>
    ''' <param name="MyPath">A String representing the Path within the Reporting Server 
    ''' tree to list the CatalogItems.</param>
    ''' -----------------------------------------------------------------------------
    Public Function GetCatalogItemsByPath(ByVal MyPath As String) As CatalogItems
        ' A new collection is built on each call and nothing is cached. If the listing fails
        ' partway, the items added so far are still returned.
        Dim myCatalogItems As New CatalogItems
        Dim iCatalogItem As CatalogItem
        myCatalogItems.Parent = Me
        Try

            For Each myCatalogItem As GarroTix.ReportingServices.ReportingServices2005.CatalogItem In ListChildren(MyPath, False)
                Select Case myCatalogItem.Type
                    Case ItemTypeEnum.DataSource
                        iCatalogItem = New DataSource
                    Case ItemTypeEnum.Folder
                        iCatalogItem = New Folder
                    Case ItemTypeEnum.LinkedReport
                        iCatalogItem = New LinkedReport
                    Case ItemTypeEnum.Model
                        iCatalogItem = New Model
                    Case ItemTypeEnum.Report
                        iCatalogItem = New Report
                    Case ItemTypeEnum.Resource
                        iCatalogItem = New Resource
                    Case Else
                        iCatalogItem = New Unknown
                End Select


                ' set the item
                iCatalogItem.Catalogitem = myCatalogItem

                ' the server property is important to set as first.
                iCatalogItem.Server = Me

                ' add the item
                myCatalogItems.Add(iCatalogItem)
            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return myCatalogItems
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets/Sets the Uniform Resource Locator (Url) used to connected to the underlying 
    ''' Reporting Server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private mvarRegisteredUrl As String
    ''' <summary>
    ''' Only the constructor and this setter change the value. The connect methods read mvarUrl
    ''' and the base Url, not this property.
    ''' </summary>
    Public Property RegisteredUrl() As String
        Get
            Return mvarRegisteredUrl
        End Get
        Set(ByVal value As String)
            mvarRegisteredUrl = value
        End Set
    End Property

#End Region

End Class
