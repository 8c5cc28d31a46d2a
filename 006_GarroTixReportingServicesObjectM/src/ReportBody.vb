' Builds an object view of a report body XML element. The constructor stores the owning Report and
' the body node, then parses the node's children once. Each Matrix, Table or Tablix element under
' ReportItems goes to the matching item class, and only items whose IsValid is True are added to
' one of three collections. Those collections are created lazily by their properties and get this
' body as their parent, so items reach Report and Server through it. IsValid tells whether the
' whole pass over the body's children finished without an exception.
Option Explicit On
Option Strict On

Imports System.Xml

''==============================================================================================================================
'' Class ReportBody
''==============================================================================================================================
Public Class ReportBody
    ''' <summary>
    ''' The owning report. Report returns it unchanged, and every child item reaches it through its
    ''' ReportBody property.
    ''' </summary>
    Private mvarReport As Report
    Private mvarRootNode As XmlNode
    Private mvarIsValid As Boolean
    ''' <summary>
    ''' The three item collections stay Nothing until their property is first read. Parsing reads a
    ''' property only when it finds a valid item of that kind, so a collection with no valid items
    ''' is built empty on the caller's first read.
    ''' </summary>
    Private mvarReportItemsMatrixs As ReportItemsMatrixs
    Private mvarReportItemsTables As ReportItemsTables
    Private mvarReportItemsTablixes As ReportItemsTablixes

    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  START
    ''=====================================================================================================================================
    Public Sub New(ByRef MyReport As Report, ByRef MyRootNode As XmlNode)
        mvarReport = MyReport
        mvarRootNode = MyRootNode
        ' Parsing runs inside the constructor, so IsValid and the collections are complete when
        ' New returns. The stored node is not read again after that.
        InitialseDocument()
    End Sub
    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  END
    ''=====================================================================================================================================

    ''=====================================================================================================================================
    '' METHODS SECTION START
    ''=====================================================================================================================================
    Private Sub InitialseDocument()
        Dim myNode As XmlNode
        Dim myChildNode As XmlNode
        Dim myName As String
        Dim myValue As String

        Dim myReportItemsMatrix As ReportItemsMatrix
        Dim myReportItemsTable As ReportItemsTable
        Dim myReportItemsTablix As ReportItemsTablix

        Try
            ' This is reset first so that every early exit, and any caught exception, leaves the
            ' body invalid. It becomes True only after the loop below completes.
            mvarIsValid = False
            If mvarRootNode Is Nothing Then Exit Sub
            If mvarRootNode.ChildNodes Is Nothing Then Exit Sub
            ' A body element with no child nodes counts as invalid, not as an empty valid body.
            If mvarRootNode.ChildNodes.Count <= 0 Then Exit Sub
            For Each myNode In mvarRootNode.ChildNodes
                myName = myNode.Name
                ' For a prefixed element such as x:Height, Name holds the qualified form, so the
                ' local part is used instead. Unprefixed names are used as they stand.
                If Not (myNode.Prefix Is Nothing) AndAlso Not (myNode.Prefix = "") Then
                    If Not (myNode.LocalName Is Nothing) AndAlso Not (myNode.LocalName = "") Then
                        myName = myNode.LocalName
                    End If
                End If
                ' Both the element name and each Case label are upper-cased, so matching ignores
                ' case: reportitems, ReportItems and REPORTITEMS all select the same branch.
                myValue = myName.ToUpper
                Select Case myValue
                    Case "ReportItems".ToUpper    '<ReportItems>
                        If myNode.ChildNodes Is Nothing Then Continue For
                        If myNode.ChildNodes.Count <= 0 Then Continue For
                        For Each myChildNode In myNode.ChildNodes
                            ' Item elements are matched on their full Name, without the prefix
                            ' handling used for the body's own children, so a prefixed item
                            ' element reaches no Case.
                            myName = myChildNode.Name.ToUpper
                            Select Case myName
                                Case "Matrix".ToUpper  '<Matrix Name="Matrix1">
                                    ' The item parses its own node in its constructor and catches
                                    ' its own errors, so an invalid item is simply dropped here. A
                                    ' second item with the same Name is not stored, because the
                                    ' collection's Add keeps the first one.
                                    myReportItemsMatrix = New ReportItemsMatrix(Me, myChildNode)
                                    If myReportItemsMatrix.IsValid Then ReportItemsMatrixs.Add(myReportItemsMatrix)

                                Case "Table".ToUpper  '<Table Name="Table1">
                                    myReportItemsTable = New ReportItemsTable(Me, myChildNode)
                                    If myReportItemsTable.IsValid Then ReportItemsTables.Add(myReportItemsTable)

                                Case "Tablix".ToUpper  '<Tablix Name="Tablix1">
                                    myReportItemsTablix = New ReportItemsTablix(Me, myChildNode)
                                    If myReportItemsTablix.IsValid Then ReportItemsTablixes.Add(myReportItemsTablix)

                            End Select
                        Next
                    ' These body elements are recognised, but nothing is read from them, so they
                    ' have the same effect as an unrecognised child.
                    Case "Height".ToUpper    '<Height>
                    Case "Columns".ToUpper    '<Columns>
                    Case "ColumnSpacing".ToUpper    '<ColumnSpacing>
                    Case "Style".ToUpper    '<Style>
                End Select
            Next
            ' Items already added stay in their collections even if an exception skips this line.
            ' A body can therefore hold items and still report IsValid as False.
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
    Public ReadOnly Property ReportItemsMatrixs() As ReportItemsMatrixs
        Get
            ' Lazy creation passes Me so that the new collection can reach Report and Server
            ' through this body.
            If mvarReportItemsMatrixs Is Nothing Then mvarReportItemsMatrixs = New ReportItemsMatrixs(Me)
            Return mvarReportItemsMatrixs
        End Get
    End Property

    Public ReadOnly Property ReportItemsTables() As ReportItemsTables
        Get
            If mvarReportItemsTables Is Nothing Then mvarReportItemsTables = New ReportItemsTables(Me)
            Return mvarReportItemsTables
        End Get
    End Property

    Public ReadOnly Property ReportItemsTablixes() As ReportItemsTablixes
        Get
            If mvarReportItemsTablixes Is Nothing Then mvarReportItemsTablixes = New ReportItemsTablixes(Me)
            Return mvarReportItemsTablixes
        End Get
    End Property

    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property
    ''=====================================================================================================================================
    '' PROPERTIES SECTION ENDED
    ''=====================================================================================================================================

End Class
