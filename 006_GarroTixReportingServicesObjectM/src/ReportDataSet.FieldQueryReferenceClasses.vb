' Parses pieces of a report definition's XML into read-only wrappers: a dataset field, a dataset
' query, its query parameters, and a parameter's dataset reference. Each constructor stores its
' parent object and XML node, then calls a private initialiser. The initialiser walks the node's
' children, matches element names case-insensitively with any namespace prefix stripped, and
' copies their text into fields. Every initialiser swallows exceptions, so IsValid is the only
' sign of success and stays False unless parsing runs to its end. Links to data sources, report
' parameters and datasets are looked up by name through the owning Report only when first read,
' and kept once found.
Option Strict On
Option Explicit On 

Imports System.Xml

''' <summary>
''' Wraps one field element of a dataset. Server and Report are reached through the owning
''' ReportDataSet, so reading either of them throws if the field was built with no dataset.
''' </summary>
Public Class ReportDataSetField
    Private mvarReportDataSet As ReportDataSet
    Private mvarRootNode As XmlNode
    Private mvarIsValid As Boolean
    Private mvarName As String
    Private mvarFieldType As FieldTypeEnum
    Private mvarUniqueName As String

    ''' <summary>
    ''' The field kinds; a new instance starts as Unknown.
    ''' </summary>
    Public Enum FieldTypeEnum As Integer
        Unknown = 0
        Level = 1
        Measure = 2
    End Enum

    Public Sub New(ByVal MyReportDataSet As ReportDataSet, ByVal MyNode As XmlNode)
        mvarReportDataSet = MyReportDataSet
        mvarRootNode = MyNode
        mvarIsValid = False
        mvarName = ""
        mvarFieldType = FieldTypeEnum.Unknown
        mvarUniqueName = ""
        Me.InitialseDocument()
    End Sub

    ''' <summary>
    ''' Validity needs a node with at least one attribute, a non-empty Name attribute and at least
    ''' one child; any earlier exit leaves IsValid False. If the Name attribute is missing, the
    ''' indexer yields Nothing and .Value throws, so the Catch leaves IsValid False and Name empty.
    ''' </summary>
    Private Sub InitialseDocument()
        Try
            Dim sTmp As String
            mvarIsValid = False
            mvarName = ""
            If mvarRootNode Is Nothing = True Then
                Exit Sub
            End If
            If mvarRootNode.Attributes Is Nothing = True Then
                Exit Sub
            End If

            If mvarRootNode.Attributes.Count <= 0 Then
                Exit Sub
            End If

            mvarName = mvarRootNode.Attributes("Name").Value
        
            If mvarName = "" Then
                Exit Sub
            End If

            If mvarRootNode.ChildNodes Is Nothing = True Then
                Exit Sub
            End If

            If mvarRootNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            Dim ChildNode As XmlNode
            Dim sNodeName As String
            For Each ChildNode In mvarRootNode.ChildNodes
                sNodeName = ChildNode.Name
                ' When an element carries a namespace prefix, its local name is compared instead,
                ' so rd:DataField and DataField are treated alike.
                If ChildNode.Prefix Is Nothing = False AndAlso ChildNode.Prefix <> "" Then
                    If ChildNode.LocalName Is Nothing = False AndAlso ChildNode.LocalName <> "" Then
                        sNodeName = ChildNode.LocalName

                    End If
                End If
                ' Both sides are upper-cased, making the match case-insensitive: datafield and
                ' DataField both become DATAFIELD.
                sTmp = sNodeName.ToUpper
                If sTmp = "DataField".ToUpper Then
                End If
            Next

            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property


    Public ReadOnly Property FieldType() As FieldTypeEnum
        Get
            Return mvarFieldType
        End Get
    End Property
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property
    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            Return mvarReportDataSet
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarReportDataSet.Server
        End Get
    End Property
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReportDataSet.Report()
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property
End Class


''' <summary>
''' Wraps a dataset's query element: the command text, the data source name, the raw QueryParameters
''' node and an optional MDX query wrapper, all read once at construction.
''' </summary>
Public Class ReportDataSetQuery
    Private mvarReportDataSet As ReportDataSet
    Private mvarQueryNode As XmlNode
    Private mvarIsValid As Boolean
    Private mvarCommandText As String
    Private mvarReportDataSource As ReportDataSource
    Private mvarDataSourceName As String
    ''' <summary>
    ''' Kept unparsed here; the parameter collection is built from it on the first read of
    ''' ReportDataSetQueryParameters.
    ''' </summary>
    Private mvarQueryParemetersNode As XmlNode
    Private mvarReportDataSetQueryParameters As ReportDataSetQueryParameters
    Private mvarReportMdxQuery As ReportMdxQuery

    Public Sub New(ByRef MyReportDataSet As ReportDataSet, ByRef MyQueryNode As XmlNode)
        mvarReportDataSet = MyReportDataSet
        mvarQueryNode = MyQueryNode
        mvarIsValid = False
        mvarCommandText = ""
        mvarDataSourceName = ""
        mvarReportDataSource = Nothing
        mvarQueryParemetersNode = Nothing

        InitaliseDocument()
    End Sub

    ''' <summary>
    ''' Needs a node with at least one child; unrecognised elements are skipped. If an element
    ''' appears twice, the later one overwrites the value taken from the earlier one.
    ''' </summary>
    Private Sub InitaliseDocument()
        Try
            Dim sTmp As String
            mvarIsValid = False
            mvarCommandText = ""
            mvarDataSourceName = ""
            If mvarQueryNode Is Nothing = True Then
                Exit Sub
            End If
            If mvarQueryNode.ChildNodes Is Nothing = True Then
                Exit Sub
            End If

            If mvarQueryNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            Dim ChildNode As XmlNode
            Dim sNodeName As String
            For Each ChildNode In mvarQueryNode.ChildNodes
                sNodeName = ChildNode.Name
                If ChildNode.Prefix Is Nothing = False AndAlso ChildNode.Prefix <> "" Then
                    If ChildNode.LocalName Is Nothing = False AndAlso ChildNode.LocalName <> "" Then
                        sNodeName = ChildNode.LocalName
                    End If
                End If
                sTmp = sNodeName.ToUpper
                If sTmp = "CommandText".ToUpper Then
                    mvarCommandText = ChildNode.InnerText
                ElseIf sTmp = "CommandType".ToUpper Then

                ElseIf sTmp = "DataSourceName".ToUpper Then
                    mvarDataSourceName = ChildNode.InnerText

                ElseIf sTmp = "QueryParameters".ToUpper Then
                    mvarQueryParemetersNode = ChildNode

                ElseIf sTmp = "Timeout".ToUpper Then

                ElseIf sTmp = "MdxQuery".ToUpper Then
                    ' The query passes itself as the parent, and a repeated MdxQuery element
                    ' replaces the wrapper built for the earlier one.
                    mvarReportMdxQuery = New ReportMdxQuery(Me, ChildNode)
                End If
            Next

            ' Reached only when no child threw, so a query lacking CommandText or DataSourceName
            ' is still valid and holds empty strings for them.
            mvarIsValid = True
        Catch ex As Exception
        End Try
    End Sub
    Public ReadOnly Property ReportMdxQuery() As ReportMdxQuery
        Get
            Return mvarReportMdxQuery
        End Get
    End Property


    Public ReadOnly Property CommandText() As String
        Get
            Return mvarCommandText
        End Get
    End Property


    ''' <summary>
    ''' Resolves DataSourceName against the report's ReportDataSources on first use and keeps the
    ''' result. An empty name, a missing report or an empty collection returns Nothing without
    ''' storing anything, so a later read tries again.
    ''' </summary>
    Public ReadOnly Property ReportDataSource() As ReportDataSource
        Get
            If mvarReportDataSource Is Nothing = False Then
                Return mvarReportDataSource
            End If
            If mvarDataSourceName = "" Then
                Return Nothing
            End If
            If Report Is Nothing = True Then
                Return Nothing
            End If
            If Report.ReportDataSources Is Nothing = True Then
                Return Nothing

            End If
            If Report.ReportDataSources.Count <= 0 Then
                Return Nothing
            End If
            ' If this lookup yields Nothing, the stored value stays Nothing and the next read
            ' repeats the lookup.
            mvarReportDataSource = Report.ReportDataSources(mvarDataSourceName)
            Return mvarReportDataSource
        End Get
    End Property


    ''' <summary>
    ''' Goes through ReportDataSet, so for a query built with no dataset both this and Server throw.
    ''' </summary>
    Public ReadOnly Property Report() As Report
        Get
            Return ReportDataSet.Report
        End Get
    End Property


    Public ReadOnly Property Server() As Server
        Get
            Return Report.Server
        End Get
    End Property


    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            Return mvarReportDataSet
        End Get
    End Property


    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property


    ''' <summary>
    ''' The collection is created once, then filled from the stored QueryParameters node while it is
    ''' still empty. Only children whose IsValid is True are added. If none qualify, every read
    ''' walks the node again and returns the same empty collection.
    ''' </summary>
    Public ReadOnly Property ReportDataSetQueryParameters() As ReportDataSetQueryParameters
        Get
            If mvarReportDataSetQueryParameters Is Nothing = True Then
                mvarReportDataSetQueryParameters = New ReportDataSetQueryParameters(Me)
            End If
            If mvarReportDataSetQueryParameters.Count = 0 Then
                If mvarQueryParemetersNode Is Nothing Then
                    Return mvarReportDataSetQueryParameters
                End If
                If mvarQueryParemetersNode.ChildNodes Is Nothing = True Then
                    Return mvarReportDataSetQueryParameters
                End If
                If mvarQueryParemetersNode.ChildNodes.Count <= 0 Then
                    Return mvarReportDataSetQueryParameters
                End If
                Dim ChildNode As XmlNode
                Dim Parem As ReportDataSetQueryParameter
                For Each ChildNode In mvarQueryParemetersNode.ChildNodes
                    ' Each parameter gets this query as its parent and reaches the dataset and
                    ' report through it.
                    Parem = New ReportDataSetQueryParameter(Me, ChildNode)
                    If Parem.IsValid = True Then
                        mvarReportDataSetQueryParameters.Add(Parem)

                    End If
                Next
            End If
            Return mvarReportDataSetQueryParameters
        End Get
    End Property


End Class

''' <summary>
''' Wraps one query parameter element: its Name attribute, the text of its Value child, and a link
''' to the report parameter of the same name that is looked up only when first read.
''' </summary>
Public Class ReportDataSetQueryParameter
    Private mvarReportDataSetQuery As ReportDataSetQuery
    Private mvarName As String
    Private mvarValue As String
    Private mvarIsValid As Boolean
    Private mvarRootNode As XmlNode
    Private mvarReportParameter As ReportParameter
    Public Sub New(ByRef MyReportDataSetQuery As ReportDataSetQuery, ByRef MyNode As XmlNode)
        mvarReportDataSetQuery = MyReportDataSetQuery
        mvarRootNode = MyNode
        mvarIsValid = False
        mvarName = ""
        mvarValue = ""
        mvarReportParameter = Nothing

        Me.InitaliseDocument()
    End Sub
    ''' <summary>
    ''' Needs at least one attribute and one child; a missing Name attribute throws on .Value and
    ''' the Catch leaves IsValid False. Value is read before the name check, so an element with an
    ''' empty Name still gets its Value filled but stays invalid.
    ''' </summary>
    Private Sub InitaliseDocument()
        Try
            Dim sTmp As String
            mvarIsValid = False
            If mvarRootNode Is Nothing = True Then
                Exit Sub
            End If
            If mvarRootNode.Attributes Is Nothing = True Then
                Exit Sub
            End If
            If mvarRootNode.Attributes.Count <= 0 Then
                Exit Sub
            End If
            mvarName = mvarRootNode.Attributes("Name").Value

            If mvarRootNode.ChildNodes Is Nothing = True Then
                Exit Sub
            End If
            If mvarRootNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If
            Dim ChildNode As XmlNode
            Dim sNodeName As String
            For Each ChildNode In mvarRootNode.ChildNodes
                sNodeName = ChildNode.Name
                If ChildNode.Prefix Is Nothing = False AndAlso ChildNode.Prefix <> "" Then
                    If ChildNode.LocalName Is Nothing = False AndAlso ChildNode.LocalName <> "" Then
                        sNodeName = ChildNode.LocalName
                    End If
                End If
                sTmp = sNodeName.ToUpper
                If sTmp = "Value".ToUpper Then
                    mvarValue = ChildNode.InnerText

                End If
            Next
            If mvarName = "" Then
                Exit Sub
            End If

            mvarIsValid = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the report parameter with this name and keeps it. An empty name, a missing report
    ''' or a report with no parameters returns Nothing and stores nothing.
    ''' </summary>
    Public ReadOnly Property ReportParameter() As ReportParameter
        Get
            If mvarReportParameter Is Nothing = False Then
                Return mvarReportParameter
            End If
            If mvarName = "" Then
                Return Nothing
            End If
            If Report Is Nothing = True Then
                Return Nothing
            End If
            If Report.ReportParameters Is Nothing = True Then
                Return Nothing
            End If
            If Report.ReportParameters.Count <= 0 Then
                Return Nothing
            End If
            mvarReportParameter = Report.ReportParameters(mvarName)
            Return mvarReportParameter
        End Get
    End Property


    ''' <summary>
    ''' Follows the chain from parameter to query to dataset to report; every link must be set or
    ''' this throws.
    ''' </summary>
    Public ReadOnly Property Report() As Report
        Get
            Return ReportDataSet.Report
        End Get
    End Property


    Public ReadOnly Property Server() As Server
        Get
            Return Report.Server
        End Get
    End Property


    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            Return ReportDataSetQuery.ReportDataSet
        End Get
    End Property


    Public ReadOnly Property ReportDataSetQuery() As ReportDataSetQuery
        Get
            Return mvarReportDataSetQuery
        End Get
    End Property


    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property


    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property


    Public ReadOnly Property Value() As String
        Get
            Return mvarValue
        End Get
    End Property


End Class

''' <summary>
''' Holds the dataset name, value field name and label field name read from a report parameter's
''' dataset reference element, plus the dataset those refer to.
''' </summary>
Public Class ReportDataSetReference
    Private mvarValueField As String
    Private mvarLabelField As String
    Private mvarReportDataSet As ReportDataSet
    Private mvarReportParameter As ReportParameter
    Private mvarRootNode As XmlNode
    Private mvarIsValid As Boolean
    Private mvarDataSetName As String

    Public Sub New(ByVal MyReportParameter As ReportParameter, ByVal MyNode As XmlNode)
        mvarValueField = ""
        mvarLabelField = ""
        mvarDataSetName = ""
        mvarReportParameter = MyReportParameter
        mvarRootNode = MyNode
        mvarReportDataSet = Nothing
        mvarIsValid = False
        InitaliseDocument()
    End Sub


    ''' <summary>
    ''' Needs only at least one child. IsValid becomes True once the walk ends even if none of
    ''' DataSetName, ValueField or LabelField was present; any that are absent stay empty.
    ''' </summary>
    Private Sub InitaliseDocument()
        Try
            Dim sTmp As String
            If mvarRootNode Is Nothing = True Then
                Exit Sub
            End If


            If mvarRootNode.ChildNodes Is Nothing = True Then
                Exit Sub
            End If

            If mvarRootNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            Dim ChildNode As XmlNode
            Dim sNodeName As String
            For Each ChildNode In mvarRootNode.ChildNodes
                sNodeName = ChildNode.Name
                If ChildNode.Prefix Is Nothing = False AndAlso ChildNode.Prefix <> "" Then
                    If ChildNode.LocalName Is Nothing = False AndAlso ChildNode.LocalName <> "" Then
                        sNodeName = ChildNode.LocalName

                    End If
                End If
                sTmp = sNodeName.ToUpper
                If sTmp = "DataSetName".ToUpper Then
                    mvarDataSetName = ChildNode.InnerText
                ElseIf sTmp = "ValueField".ToUpper Then
                    mvarValueField = ChildNode.InnerText
                ElseIf sTmp = "LabelField".ToUpper Then
                    mvarLabelField = ChildNode.InnerText
                End If
            Next

            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Server and Report both come from the owning ReportParameter, which must not be Nothing.
    ''' </summary>
    Public ReadOnly Property Server() As Server
        Get
            Return ReportParameter.Server
        End Get
    End Property


    Public ReadOnly Property Report() As Report
        Get
            Return ReportParameter.Report
        End Get
    End Property


    ''' <summary>
    ''' Resolves DataSetName against Report.ReportDataSets on first use and keeps it; with
    ''' DataSetName Regions this returns Report.ReportDataSets("Regions"). An empty name or no
    ''' datasets returns Nothing and stores nothing.
    ''' </summary>
    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            If mvarReportDataSet Is Nothing = False Then
                Return mvarReportDataSet
            End If
            If mvarDataSetName = "" Then
                Return Nothing
            End If
            If Report Is Nothing = True Then
                Return Nothing
            End If
            If Report.ReportDataSets Is Nothing = True Then
                Return Nothing
            End If
            If Report.ReportDataSets.Count <= 0 Then
                Return Nothing
            End If
            mvarReportDataSet = Report.ReportDataSets(mvarDataSetName)
            Return mvarReportDataSet
        End Get
    End Property


    Public ReadOnly Property ReportParameter() As ReportParameter
        Get
            Return mvarReportParameter
        End Get
    End Property


    Public ReadOnly Property ValueField() As String
        Get
            Return mvarValueField
        End Get
    End Property


    Public ReadOnly Property LabelField() As String
        Get
            Return mvarLabelField
        End Get
    End Property


    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property


End Class
