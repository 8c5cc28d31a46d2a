' Wraps one DataSet element of a report definition and pulls out its name, its query and its
' fields. The constructor parses the node at once. A dataset counts as valid only when the node
' has a non-empty Name attribute and at least one child. The Query child becomes a
' ReportDataSetQuery, while the Fields child is held until ReportDataSetFields is first read and
' field objects are built from it.
Imports GarroTix.ReportingServices.ReportingServices2005
Imports System.Xml

Public Class ReportDataSet

    Private mvarReport As Report
    Private mvarRootNode As System.Xml.XmlNode
    Private mvarIsValid As Boolean
    Private mvarName As String
    Private mvarReportDataSetQuery As ReportDataSetQuery = Nothing
    Private mvarItemFields As XmlNode

    Sub New(ByVal MyReport As Report, ByVal MyNode As System.Xml.XmlNode)
        mvarReport = MyReport
        mvarRootNode = MyNode
        mvarIsValid = False
        mvarName = ""
        mvarReportDataSetQuery = Nothing
        ' InitialseDocument reads mvarRootNode and hands Me to the query object, so the fields
        ' above must be assigned before it runs.
        InitialseDocument()
    End Sub

#Region "Initialisation"
    ''' <summary>
    ''' Any exception is swallowed and leaves IsValid False. For example, a node with attributes but
    ''' no Name attribute makes the lookup return Nothing, and reading its Value throws.
    ''' </summary>
    Private Sub InitialseDocument()
        Try
            mvarIsValid = False
            mvarName = ""
            If mvarRootNode Is Nothing Then
                Exit Sub
            End If
            If mvarRootNode.Attributes Is Nothing Then
                Exit Sub
            End If
            If mvarRootNode.Attributes.Count <= 0 Then
                Exit Sub
            End If
            mvarName = mvarRootNode.Attributes("Name").Value
            If mvarName = "" Then
                Exit Sub
            End If
            If mvarRootNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If
            For Each nd As System.Xml.XmlNode In mvarRootNode.ChildNodes
                ' Child element names are matched ignoring case; if several Query or Fields
                ' children exist, the last of each kind wins.
                Select Case nd.Name.ToUpper()
                    Case Is = "QUERY"
                        mvarReportDataSetQuery = New ReportDataSetQuery(Me, nd)

                    Case Is = "FIELDS"
                        mvarItemFields = nd

                End Select
            Next

            ' Validity is set only after the loop. A dataset with a name and children but neither
            ' a Query nor a Fields child still counts as valid.
            mvarIsValid = True
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "Properties"
    Dim mvarReportDataSetFields As ReportDataSetFields
    ''' <summary>
    ''' Filled from the Fields node only while empty. Each child becomes a ReportDataSetField and is
    ''' kept only if it reports itself valid. With no Fields node the empty collection is returned,
    ''' and the build is retried on every read while it stays empty.
    ''' </summary>
    Public ReadOnly Property ReportDataSetFields() As ReportDataSetFields
        Get
            If mvarReportDataSetFields Is Nothing Then
                mvarReportDataSetFields = New ReportDataSetFields(Me)
            End If
            If mvarReportDataSetFields.Count = 0 Then
                Try
                    If mvarItemFields Is Nothing Then Return mvarReportDataSetFields
                    If mvarItemFields.ChildNodes Is Nothing Then Return mvarReportDataSetFields
                    If mvarItemFields.ChildNodes.Count <= 0 Then Return mvarReportDataSetFields
                    For Each nd As XmlNode In mvarItemFields.ChildNodes
                        Dim ds As New ReportDataSetField(Me, nd)
                        If ds.IsValid Then
                            mvarReportDataSetFields.Add(ds)
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If

            Return mvarReportDataSetFields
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

    Public ReadOnly Property ReportDataSetQuery() As ReportDataSetQuery
        Get
            Return mvarReportDataSetQuery
        End Get

    End Property

    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            ' Goes through Report, so the report passed to the constructor must not be Nothing.
            Return Me.Report.Server
        End Get
    End Property

#End Region

End Class
