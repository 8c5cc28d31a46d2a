' Represents one tablix element from a report body. The constructor keeps the parent body and node
' and parses the node once, taking the Name attribute and the text of any DataSetName child. The
' child names it recognises are the same as the table item's, and all but DataSetName are ignored.
' IsValid needs a Name attribute, at least one child node, a non-empty name and no exception
' during parsing. ReportDataSet looks up the named data set through the owning Report and caches
' it once found.
Option Explicit On
Option Strict On

Imports System.Xml

''==============================================================================================================================
'' Class ReportItemsTablix
''==============================================================================================================================
Public Class ReportItemsTablix
    ''' <summary>
    ''' The parent body. Server and Report go through it on each call, so they throw if it is
    ''' Nothing.
    ''' </summary>
    Private mvarReportBody As ReportBody
    Private mvarName As String
    Private mvarRootNode As XmlNode
    Private mvarIsValid As Boolean
    ''' <summary>
    ''' Stays empty unless a DataSetName child is found; when empty, ReportDataSet returns Nothing
    ''' without a lookup.
    ''' </summary>
    Private mvarDataSetName As String
    Private mvarReportDataSet As ReportDataSet

    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  START
    ''=====================================================================================================================================
    Public Sub New(ByVal MyReportBody As ReportBody, ByVal MyNode As XmlNode)
        mvarReportBody = MyReportBody
        mvarRootNode = MyNode
        mvarName = ""
        mvarIsValid = False
        mvarDataSetName = ""
        mvarReportDataSet = Nothing
        ' Parsing happens here, once. Name, IsValid and the data set name do not change after the
        ' constructor returns.
        InitaliseDocument()
    End Sub
    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  END
    ''=====================================================================================================================================

    ''=====================================================================================================================================
    '' METHODS SECTION START
    ''=====================================================================================================================================
    Private Sub InitaliseDocument()
        Dim myNode As XmlNode
        Dim myName As String
        Dim myValue As String

        Try
            ' Cleared first so that any of the early exits below, or a caught exception, leaves
            ' IsValid False.
            mvarIsValid = False
            If mvarRootNode Is Nothing Then Exit Sub
            If mvarRootNode.Attributes Is Nothing Then Exit Sub
            If mvarRootNode.Attributes.Count <= 0 Then Exit Sub
            ' A missing Name attribute makes the attribute indexer return Nothing and .Value
            ' throw, which the empty Catch absorbs. Name is kept even when a later check exits
            ' early.
            mvarName = mvarRootNode.Attributes("Name").Value
            If mvarRootNode.ChildNodes Is Nothing Then Exit Sub
            If mvarRootNode.ChildNodes.Count <= 0 Then Exit Sub
            For Each myNode In mvarRootNode.ChildNodes
                myName = myNode.Name
                ' A prefix is stripped through LocalName, so x:DataSetName and DataSetName are
                ' treated alike.
                If Not (myNode.Prefix Is Nothing) AndAlso Not (myNode.Prefix = "") Then
                    If Not (myNode.LocalName Is Nothing) AndAlso Not (myNode.LocalName = "") Then
                        myName = myNode.LocalName
                    End If
                End If
                myValue = myName.ToUpper
                Select Case myValue
                    ' Only DataSetName stores anything. The other matched names leave the object
                    ' unchanged, as an unknown element would.
                    Case "TableColumns".ToUpper    '<TableColumns>
                    Case "TableGroups".ToUpper    '<TableGroups>
                    Case "Footer".ToUpper    '<Footer>
                    Case "Header".ToUpper    '<Header>
                    Case "DataSetName".ToUpper    '<DataSetName>
                        ' InnerText includes any nested text. A later DataSetName overwrites an
                        ' earlier one.
                        mvarDataSetName = myNode.InnerText
                    Case "Top".ToUpper    '<Top>
                    Case "Width".ToUpper    '<Width>
                    Case "Style".ToUpper    '<Style>
                    Case "Height".ToUpper    '<Height>
                End Select
            Next
            ' An empty Name attribute still counts as invalid here, so ReportBody leaves the
            ' tablix out of its collection.
            If mvarName = "" Then Exit Sub
            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub
    ''=====================================================================================================================================
    '' METHODS SECTION ENDS
    ''=====================================================================================================================================

    ''=====================================================================================================================================
    '' PROPERTIES SECTION START
    ''=====================================================================================================================================
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return Report.Server
        End Get
    End Property

    Public ReadOnly Property Report() As Report
        Get
            Return ReportBody.Report
        End Get
    End Property

    Public ReadOnly Property ReportBody() As ReportBody
        Get
            Return mvarReportBody
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property

    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            ' The cache is filled only by a lookup that returns something. Later reads then skip
            ' the Report entirely.
            If Not (mvarReportDataSet Is Nothing) Then Return mvarReportDataSet
            If mvarDataSetName = "" Then Return Nothing
            If Report Is Nothing Then Return Nothing
            If Report.ReportDataSets Is Nothing Then Return Nothing
            If Report.ReportDataSets.Count <= 0 Then Return Nothing
            ' When this returns Nothing, nothing is cached, so the next read repeats the checks
            ' and the lookup.
            mvarReportDataSet = Report.ReportDataSets(mvarDataSetName)
            Return mvarReportDataSet
        End Get
    End Property
    ''=====================================================================================================================================
    '' PROPERTIES SECTION ENDED
    ''=====================================================================================================================================

End Class
