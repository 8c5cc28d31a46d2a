' Wraps one InnerQuery element, taking its display name, MDX command text and identifier from the
' CDATA sections under DisplayName, MdxCommand and GUID. Parsing runs once from the constructor
' and marks the query valid only when both the name and the command are non-empty. A missing or
' empty GUID is filled with the display name and the client's measures document is saved so the
' identifier persists; the GUID property also falls back to the name. Cube, database, server and
' client are reached through the owning RegisteredInnerQueryGroup.
Option Strict On
Option Explicit On
Imports System
Imports System.Xml

Friend Class RegisteredInnerQuery
    'This object is wrapped for an "InnerQuery" node of the xmldocument
    ' The node takes the form <InnerQuery><GUID>**Identifier**</GUID><DisplayName>**Query's name**</DisplayName><MdxCommand>**The actual Query**</MdxCommand></InnerQuery>
    Private mvarRegisteredInnerQueryGroup As RegisteredInnerQueryGroup


    ''' <summary>
    ''' Stays empty whenever the document's GUID was missing or empty, which makes the GUID property
    ''' substitute the name.
    ''' </summary>
    Private mvarGUID As String
    Private mvarName As String ' The Actual value
    Private mvarMdxCommand As String ' The actual Mdx query

    Private mvarItemRoot As XmlElement ' The "InnerQuery" node in the document
    Private mvarItemName As XmlCDataSection ' The Actual value
    Private mvarItemMdxCommand As XmlCDataSection ' The actual Mdx query
    Private mvarItemGUID As XmlCDataSection ' The Actual value
    Private mvarIsValidDocument As Boolean

    Public Sub New(ByRef MyRegisteredInnerQueryGroup As RegisteredInnerQueryGroup, MyItemRoot As XmlElement)
        MyBase.New()
        mvarRegisteredInnerQueryGroup = MyRegisteredInnerQueryGroup
        mvarGUID = ""
        mvarName = String.Empty
        mvarMdxCommand = String.Empty
        mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

    Private Sub InitialiseDocument()
        Try
            ' True only when this method writes a GUID into the document, so the save below runs
            ' just for nodes that were changed.
            Dim WasGUIDSet As Boolean = False
            mvarIsValidDocument = False
            If (mvarItemRoot Is Nothing) Then Exit Sub
            If (Not mvarItemRoot.Name = "InnerQuery") Then Exit Sub
            If (mvarItemRoot.ChildNodes.Count <= 0) Then Exit Sub

            Dim MyChildItem As XmlElement
            Dim MyItemChild As String
            ' here we are going to loop the document looking for the GUID, DisplayName and MdxCommand CDataSections
            For Each MyChildItem In mvarItemRoot.ChildNodes

                MyItemChild = MyChildItem.Name
                If (MyItemChild = "GUID") Then
                    ' Get the cdatasection of the GUID
                    If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
                    If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
                    ' Each of the three values must be a CDATA section as the element's first
                    ' child; any other node type fails the cast and the outer Catch leaves the
                    ' query invalid.
                    mvarItemGUID = CType(MyChildItem.ChildNodes(0), XmlCDataSection)
                ElseIf (MyItemChild = "DisplayName") Then
                    ' Get the cdatasection of the DisplayName
                    If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
                    If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
                    mvarItemName = CType(MyChildItem.ChildNodes(0), XmlCDataSection)
                ElseIf (MyItemChild = "MdxCommand") Then
                    ' Get the cdatasection of the MdxCommand
                    If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
                    If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
                    mvarItemMdxCommand = CType(MyChildItem.ChildNodes(0), XmlCDataSection)
                End If
            Next

            If (mvarItemName Is Nothing) Then Exit Sub

            mvarName = mvarItemName.Value
            If (mvarName.Equals(String.Empty)) Then Exit Sub

            ' A missing or empty command makes the query invalid even though Name is already set,
            ' and no GUID is written.
            If (mvarItemMdxCommand Is Nothing) Then Exit Sub
            If (mvarItemMdxCommand.Value.Equals(String.Empty)) Then Exit Sub
            mvarMdxCommand = mvarItemMdxCommand.Value


            ' GUID handling comes after both checks, so the document is changed and saved only for
            ' queries that will be valid.
            If (mvarItemGUID Is Nothing) Then
                Try
                    ' The element is created by the client's measures document, which must own
                    ' this node for AppendChild to accept it; any failure is swallowed, no save
                    ' follows, and the query is still marked valid. A DisplayName of "Top
                    ' Products" with no GUID gains a GUID element whose CDATA reads "Top
                    ' Products".
                    Dim MyChildItem2 As XmlElement = CType(Me.Client.MeasuresDocument, XmlDocument).CreateElement("GUID")
                    mvarItemRoot.AppendChild(MyChildItem2)

                    mvarItemGUID = CType(Me.Client.MeasuresDocument, XmlDocument).CreateCDataSection(mvarName)
                    MyChildItem2.AppendChild(mvarItemGUID)
                    WasGUIDSet = True
                Catch ex As Exception

                End Try
            Else
                If (mvarItemGUID.Value.Equals(String.Empty)) Then
                    mvarItemGUID.Value = mvarName
                    WasGUIDSet = True
                Else
                    mvarGUID = mvarItemGUID.Value
                End If
            End If

            ' The save runs inside the outer Try, so an exception from it also leaves the query
            ' invalid.
            If (WasGUIDSet) Then Me.Client.SaveMeasureDocument()

            mvarIsValidDocument = True
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property GUID() As String
        Get
            If mvarGUID Is Nothing Then mvarGUID = ""
            ' The fallback is cached on first read: a query named "Top Products" without a stored
            ' GUID returns "Top Products", and renaming it afterwards does not change the GUID.
            If (mvarGUID = "") Then mvarGUID = mvarName
            GUID = mvarGUID
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            IsValidDocument = mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredInnerQueryGroup() As RegisteredInnerQueryGroup
        Get
            RegisteredInnerQueryGroup = mvarRegisteredInnerQueryGroup
        End Get
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            ' Only the field changes; the DisplayName CDATA and any GUID already derived from the
            ' name stay as they were.
            mvarName = value
        End Set
    End Property

    Public Property MdxCommand() As String
        Get
            MdxCommand = mvarMdxCommand
        End Get
        Set(ByVal value As String)
            ' The MdxCommand CDATA in the document is not updated.
            mvarMdxCommand = value
        End Set
    End Property

    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            RegisteredCube = Me.RegisteredInnerQueryGroup.RegisteredCube
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            RegisteredDatabase = Me.RegisteredInnerQueryGroup.RegisteredDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            RegisteredServer = Me.RegisteredInnerQueryGroup.RegisteredServer
        End Get
    End Property

    Public ReadOnly Property Client() As RegisteredClient
        Get
            Client = Me.RegisteredInnerQueryGroup.Client
        End Get
    End Property

    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            ItemRoot = mvarItemRoot
        End Get
    End Property
End Class
