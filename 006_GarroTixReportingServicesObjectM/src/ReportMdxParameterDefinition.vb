''' <summary>
''' One query parameter, read from a ParameterDefinition element of the MDX query. It is valid
''' when it has a non-empty Name child.
''' </summary>
Public Class ReportMdxParameterDefinition

    Private mvarReportMdxQuery As ReportMdxQuery
    Private mvarName As String = ""
    Private mvarIsValid As Boolean

    Public Sub New(ByRef MyReportMdxQuery As ReportMdxQuery, ByRef MyNode As System.Xml.XmlNode)
        mvarReportMdxQuery = MyReportMdxQuery
        mvarIsValid = False
        For Each XMLNode As System.Xml.XmlNode In MyNode.ChildNodes
            ' Matched on the local name and ignoring case, like the other query elements.
            If XMLNode.LocalName.ToUpper = "Name".ToUpper Then mvarName = XMLNode.InnerText
        Next
        mvarIsValid = mvarName <> ""
    End Sub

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

End Class

''' <summary>
''' Parameter definitions of one MDX query in document order, at most one per Name.
''' </summary>
Public Class ReportMdxParameterDefinitions
    Inherits BaseCollectionObject

    Private mvarReportMdxQuery As ReportMdxQuery
    Public Sub New(ByRef MyReportMdxQuery As ReportMdxQuery)
        MyBase.New()
        mvarReportMdxQuery = MyReportMdxQuery
    End Sub
    Public Function Add(ByVal MyCategory As ReportMdxParameterDefinition) As Integer
        If Item(MyCategory.Name) Is Nothing Then
            Return List.Add(MyCategory)
        Else
            Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportMdxParameterDefinition
        Get
            Return CType(List.Item(MyIndex), ReportMdxParameterDefinition)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Key As String) As ReportMdxParameterDefinition
        Get
            For Each MyDefinition As ReportMdxParameterDefinition In List
                If MyDefinition.Name.Equals(Key) Then Return MyDefinition
            Next
            Return Nothing
        End Get
    End Property

End Class
