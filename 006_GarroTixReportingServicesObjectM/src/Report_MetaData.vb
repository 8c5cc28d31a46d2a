' Reads a report's definition from the server and exposes its data sources, datasets, parameters
' and body as object collections. RDL downloads and parses the definition the first time it is
' read and then caches it. The node-list properties search that document by element name. The Get
' methods turn the matching nodes into ReportDataSource, ReportDataSet and ReportParameter objects
' held in lazily created collections. The collection properties only create those collections
' empty, so a Get method or PopulateMetaData must run before they hold anything.
Imports GarroTix.ReportingServices.ReportingServices2005

Partial Public Class Report
    Inherits CatalogItem

    Dim mvarRDL As Garrotix.Orion.Core.CubePlayerXmlDocument

#Region "Properties"
    ''' <summary>
    ''' The server's bytes are wrapped in a MemoryStream and loaded into a new document. Assigning
    ''' Nothing through the setter makes the next read download the definition again, while
    ''' assigning a document replaces it without contacting the server.
    ''' </summary>
    Public Property RDL() As Garrotix.Orion.Core.CubePlayerXmlDocument
        Get

            If mvarRDL Is Nothing Then
                Dim mbyDefinition() As Byte = Me.Server.GetReportDefinition(CatalogItem.Path)
                Dim ms As New System.IO.MemoryStream(mbyDefinition)

                mvarRDL = New Garrotix.Orion.Core.CubePlayerXmlDocument
                ' With no resolver, Load does not fetch external entities or DTDs that the
                ' definition refers to.
                mvarRDL.XmlResolver = Nothing
                mvarRDL.Load(ms)
            End If

            Return mvarRDL

        End Get
        Set(ByVal value As Garrotix.Orion.Core.CubePlayerXmlDocument)
            mvarRDL = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the first element named Body anywhere in the definition, in document order, or
    ''' Nothing when there is none.
    ''' </summary>
    Friend ReadOnly Property ReportBodyNode() As System.Xml.XmlNode
        Get
            If RDL Is Nothing Then
                Return Nothing
            End If

            Dim mNodeList As System.Xml.XmlNodeList
            mNodeList = RDL.GetElementsByTagName("Body")
            If mNodeList Is Nothing Then
                Return Nothing
            End If
            If mNodeList.Count > 0 Then
                Return mNodeList(0)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Element names are matched exactly and case-sensitively across the whole document, so this
    ''' returns DataSource elements but not a DataSources container.
    ''' </summary>
    Friend ReadOnly Property DataSourcesNodeList() As System.Xml.XmlNodeList
        Get
            If RDL Is Nothing Then
                Return Nothing
            End If
            Return RDL.GetElementsByTagName("DataSource")
        End Get
    End Property

    Friend ReadOnly Property DataSetsNodeList() As System.Xml.XmlNodeList
        Get
            If RDL Is Nothing Then
                Return Nothing
            End If
            Return RDL.GetElementsByTagName("DataSet")
        End Get
    End Property

    Friend ReadOnly Property ParameterNodeList() As System.Xml.XmlNodeList
        Get
            If RDL Is Nothing Then
                Return Nothing
            End If
            Return RDL.GetElementsByTagName("ReportParameter")
        End Get
    End Property


    Dim mvarReportDataSources As ReportDataSources
    ''' <summary>
    ''' Only creates the empty collection; GetReportDataSources fills it. The same holds for
    ''' ReportDataSets and ReportParameters below.
    ''' </summary>
    Public ReadOnly Property ReportDataSources() As ReportDataSources
        Get
            If mvarReportDataSources Is Nothing Then
                mvarReportDataSources = New ReportDataSources(Me)
            End If
            Return mvarReportDataSources
        End Get
    End Property

    Dim mvarReportDataSets As ReportDataSets
    Public ReadOnly Property ReportDataSets() As ReportDataSets
        Get
            If mvarReportDataSets Is Nothing Then
                mvarReportDataSets = New ReportDataSets(Me)
            End If
            Return mvarReportDataSets
        End Get
    End Property

    Dim mvarReportParameters As ReportParameters
    Public ReadOnly Property ReportParameters() As ReportParameters
        Get
            If mvarReportParameters Is Nothing Then
                mvarReportParameters = New ReportParameters(Me)
            End If
            Return mvarReportParameters
        End Get
    End Property

    Dim mvarReportBody As ReportBody
    ''' <summary>
    ''' Unlike the other collections, the body is built directly from the Body node on first read.
    ''' When the definition has no Body element, Nothing is returned and nothing is cached, so the
    ''' lookup repeats on the next read.
    ''' </summary>
    Public ReadOnly Property ReportBody() As ReportBody
        Get
            If mvarReportBody Is Nothing Then
                Dim mreportBodyNode As System.Xml.XmlNode = ReportBodyNode()
                If mreportBodyNode Is Nothing Then
                    Return Nothing
                End If
                mvarReportBody = New ReportBody(Me, mreportBodyNode)

            End If
            Return mvarReportBody
        End Get
    End Property

#End Region


#Region "Methods"


    ''' <summary>
    ''' A data source counts as shared when it has a DataSourceReference child element. The indexer
    ''' returns the first such child, or Nothing if there is none.
    ''' </summary>
    Private Function IsSharedDataSource(ByVal MyDataSourceNode As System.Xml.XmlNode) As Boolean
        Try

            Dim mvarStockStatusNode As System.Xml.XmlNode
            mvarStockStatusNode = MyDataSourceNode("DataSourceReference")
            If mvarStockStatusNode Is Nothing Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Matches each DataSource element to the server's list of data sources for this report by
    ''' case-insensitive name, keeping a ReportDataSource for each match that resolves to a
    ''' definition. The work happens only while the collection is empty, so a second call returns
    ''' the first result unchanged. It returns an empty collection when the definition has no
    ''' DataSource elements or the server returns none. After an exception it returns whatever was
    ''' added so far.
    ''' </summary>
    Public Function GetReportDataSources() As ReportDataSources
        If mvarReportDataSources Is Nothing Then
            mvarReportDataSources = New ReportDataSources(Me)
        End If

        If mvarReportDataSources.Count = 0 Then
            Try
                Dim x As Garrotix.Orion.Core.CubePlayerXmlDocument = RDL
                If x Is Nothing Then
                    Return mvarReportDataSources
                End If

                Dim dsNodeList As System.Xml.XmlNodeList = DataSourcesNodeList
                If dsNodeList Is Nothing Then
                    Return mvarReportDataSources
                End If
                If dsNodeList.Count <= 0 Then
                    Return mvarReportDataSources
                End If
                ' Each server entry carries either an embedded definition or a reference, and the
                ' connection details are resolved from it.
                Dim mavailableSoftlyBondedDSNames() As ReportingServices2005.DataSource = Server.GetItemDataSources(CatalogItem.Path)
                If mavailableSoftlyBondedDSNames Is Nothing Then Return mvarReportDataSources
                If mavailableSoftlyBondedDSNames.Length <= 0 Then Return mvarReportDataSources
                Dim sharedDS As String = ""
                Dim isLinkedToSharedDS As Boolean = False

                For Each MyDataSourceNode As System.Xml.XmlNode In dsNodeList

                    Dim MyDS As DataSourceDefinition = Nothing
                    Dim myname As String = ""
                    ' Both values are reset for each node so that a shared node's settings never
                    ' carry into the next one.
                    isLinkedToSharedDS = False
                    sharedDS = ""
                    If IsSharedDataSource(MyDataSourceNode) Then
                        myname = MyDataSourceNode("DataSourceReference").InnerText

                        '---------------------------------------------------------------------------
                        'If it is a Refence DataSource, the DataSource Reference parameter contaings
                        'the name of my datasource.  MyDatasource Is a shared dataset.  We therefore
                        'need to get the correct name by reading the name attribute and then
                        'use the information in the reference parameter to look up the full path
                        'name for that dataset.    The full path name will be in my data source
                        'collection
                        '----------------------------------------------------------------------------
                        Try
                            ' Example: a node with Name="Main" and DataSourceReference "SalesDB"
                            ' ends with myname "Main", sharedDS "SalesDB" and the shared flag set.
                            ' If the Name attribute is missing or empty, myname stays "SalesDB",
                            ' sharedDS stays "" and the flag stays False.
                            sharedDS = MyDataSourceNode.Attributes("Name").InnerText
                            If sharedDS <> "" Then
                                myname = sharedDS
                                sharedDS = MyDataSourceNode("DataSourceReference").InnerText
                                isLinkedToSharedDS = True
                            End If
                        Catch ex As Exception
                        End Try

                    Else
                        ' If a node of this kind has no Name attribute, the exception ends the
                        ' whole loop, and only the sources added before it are kept.
                        myname = MyDataSourceNode.Attributes("Name").InnerText
                    End If

                    For Each drd As ReportingServices2005.DataSource In mavailableSoftlyBondedDSNames

                        ' Only the first server entry with a matching name is used, because of the
                        ' Exit For below.
                        If drd.Name.ToUpper().Equals(myname.ToUpper()) Then
                            Select Case True
                                ' An invalid reference leaves MyDS as Nothing, so that node adds
                                ' no ReportDataSource.
                                Case drd.Item.GetType() Is GetType(InvalidDataSourceReference)

                                Case drd.Item.GetType() Is GetType(DataSourceDefinition)
                                    MyDS = CType(drd.Item, DataSourceDefinition)
                                ' Any other item is treated as a DataSourceReference. Its
                                ' Reference path is passed to the server to fetch the shared
                                ' source's definition.
                                Case Else
                                    MyDS = Server.GetDataSourceContents(CType(drd.Item, DataSourceReference).Reference)

                            End Select

                            Exit For
                        End If
                    Next

                    ' Nodes with no matching server entry, or with an invalid reference, are
                    ' dropped here.
                    If MyDS IsNot Nothing Then
                        Dim rds As New ReportDataSource(Me, myname, MyDS)
                        rds.ISLinkedToSharedDS = isLinkedToSharedDS
                        rds.SharedDataSourceName = sharedDS
                        mvarReportDataSources.Add(rds)
                    End If
                Next

            Catch ex As Exception

            End Try
        End If

        Return mvarReportDataSources
    End Function

    ''' <summary>
    ''' Builds a ReportDataSet for every DataSet element in the definition and keeps only those that
    ''' report themselves valid. As with data sources, the work happens only while the collection is
    ''' empty, and a partly filled collection is returned if an exception occurs.
    ''' </summary>
    Public Function GetReportDataSets() As ReportDataSets
        If mvarReportDataSets Is Nothing Then
            mvarReportDataSets = New ReportDataSets(Me)
        End If

        If mvarReportDataSets.Count = 0 Then
            Try
                Dim x As Garrotix.Orion.Core.CubePlayerXmlDocument = RDL
                If x Is Nothing Then
                    Return mvarReportDataSets
                End If

                Dim dsNodeList As System.Xml.XmlNodeList = DataSetsNodeList
                If dsNodeList Is Nothing Then
                    Return mvarReportDataSets
                End If
                If dsNodeList.Count <= 0 Then
                    Return mvarReportDataSets
                End If


                For Each mDataSetNode As System.Xml.XmlNode In dsNodeList
                    Dim dsvar As New ReportDataSet(Me, mDataSetNode)
                    If dsvar.IsValid Then
                        mvarReportDataSets.Add(dsvar)
                    End If
                Next

            Catch ex As Exception

            End Try
        End If

        Return mvarReportDataSets
    End Function

    ''' <summary>
    ''' Same pattern for ReportParameter elements: one object per node, only valid ones kept, and
    ''' the collection is filled only while it is empty.
    ''' </summary>
    Public Function GetReportParameters() As ReportParameters
        If mvarReportParameters Is Nothing Then
            mvarReportParameters = New ReportParameters(Me)
        End If

        If mvarReportParameters.Count = 0 Then
            Try
                Dim x As Garrotix.Orion.Core.CubePlayerXmlDocument = RDL
                If x Is Nothing Then
                    Return mvarReportParameters
                End If

                Dim dsNodeList As System.Xml.XmlNodeList = ParameterNodeList
                If dsNodeList Is Nothing Then
                    Return mvarReportParameters
                End If
                If dsNodeList.Count <= 0 Then
                    Return mvarReportParameters
                End If


                For Each mNode As System.Xml.XmlNode In dsNodeList
                    Dim reportParameter As New ReportParameter(Me, mNode)
                    If reportParameter.IsValid Then
                        mvarReportParameters.Add(reportParameter)
                    End If
                Next

            Catch ex As Exception

            End Try
        End If

        Return mvarReportParameters
    End Function

    ''' <summary>
    ''' Fills the three cached collections in turn, so the ReportDataSources, ReportDataSets and
    ''' ReportParameters properties then return populated results. The definition is downloaded at
    ''' most once, because the first call caches RDL.
    ''' </summary>
    Public Sub PopulateMetaData()
        Dim datasources As ReportDataSources = GetReportDataSources()
        Dim datasets As ReportDataSets = GetReportDataSets()
        Dim Parameters As ReportParameters = GetReportParameters()
    End Sub


#End Region


End Class
