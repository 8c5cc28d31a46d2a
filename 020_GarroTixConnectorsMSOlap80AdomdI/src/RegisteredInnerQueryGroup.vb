' Wraps one InnerQueryGroup element for a cube, reading its display name and GUID and remembering
' its InnerQueries child element. The constructor parses the node once; the group is valid when
' DisplayName holds non-empty CDATA, and a missing or empty GUID is written back as the name,
' followed by a save through the client. RegisteredInnerQueries turns each valid InnerQuery child
' into a RegisteredInnerQuery on first read, and those queries reach the cube, database, server
' and client through this group.
Option Strict On
Option Explicit On 
Imports System
Imports System.Xml

Friend Class RegisteredInnerQueryGroup
    'This object is wrapped for an "InnerQueryGroup" node of the xmldocument
    ' The node takes the form <InnerQueryGroup><GUID/><DisplayName/><InnerQueries/></InnerQueryGroup>
    Private mvarGUID As String
    Private mvarName As String

    Dim mvarRegisteredCube As RegisteredCube
    ''' <summary>
    ''' Created empty in the constructor and filled lazily by RegisteredInnerQueries.
    ''' </summary>
    Dim mvarRegisteredNamedSets As RegisteredInnerQueries

    Private mvarItemRoot As XmlElement ' The group's root node in the document
    ''' <summary>
    ''' Stays Nothing when the group has no InnerQueries child, which leaves the query collection
    ''' empty.
    ''' </summary>
    Private mvarItemNamedSets As XmlElement ' The "InnerQueries" node in the document
    Private mvarItemName As XmlCDataSection ' The displayed name value
    Private mvarItemGUID As XmlCDataSection ' The Actual value
    Private mvarIsValidDocument As Boolean

    Public Sub New(ByRef MyRegisteredCube As RegisteredCube, MyItemRoot As XmlElement)
        MyBase.New()
        mvarGUID = ""
        mvarName = String.Empty
        mvarRegisteredCube = MyRegisteredCube
        mvarRegisteredNamedSets = New RegisteredInnerQueries(Me)

        mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

    Private Sub InitialiseDocument()
        Try
            Dim WasGUIDSet As Boolean = False
            ' Unlike RegisteredInnerQuery, no command is needed; a non-empty display name is
            ' enough, and any exit before that point leaves the group invalid.
            mvarIsValidDocument = False
            If (mvarItemRoot Is Nothing) Then Exit Sub
            If (Not mvarItemRoot.Name = "InnerQueryGroup") Then Exit Sub
            If (mvarItemRoot.ChildNodes.Count <= 0) Then Exit Sub

            ' Typed XmlElement, so a comment or text node among the children fails the cast and
            ' the Catch leaves the group invalid.
            Dim MyChildItem As XmlElement
            Dim MyItemChild As String
            ' here we are going to loop the document looking for the GUID and DisplayName CDataSections and the InnerQueries node
            For Each MyChildItem In mvarItemRoot.ChildNodes

                MyItemChild = MyChildItem.Name
                If (MyItemChild = "GUID") Then
                    ' Get the cdatasection of the GUID
                    If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
                    If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
                    ' Values must be CDATA first children; a GUID element with no children ends
                    ' parsing at once, before any GUID could be generated.
                    mvarItemGUID = CType(MyChildItem.ChildNodes(0), XmlCDataSection)

                ElseIf (MyItemChild = "DisplayName") Then
                    ' Get the cdatasection of the DisplayName
                    If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
                    If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
                    mvarItemName = CType(MyChildItem.ChildNodes(0), XmlCDataSection)

                ElseIf (MyItemChild = "InnerQueries") Then
                    mvarItemNamedSets = CType(MyChildItem, XmlElement)
                End If
            Next

            If (mvarItemName Is Nothing) Then Exit Sub


            mvarName = mvarItemName.Value
            If (mvarName.Equals(String.Empty)) Then Exit Sub

            ' A group named "Regional" with no GUID element gains one holding "Regional"; an empty
            ' GUID CDATA is overwritten with "Regional". In both cases mvarGUID stays empty and
            ' the GUID property falls back to the name.
            If (mvarItemGUID Is Nothing) Then
                Try
                    Dim MyChildItem2 As XmlElement
                    ' This works only when the client's measures document owns this node; an
                    ' exception here is swallowed, skips the save, and the group is still marked
                    ' valid.
                    MyChildItem2 = CType(Me.Client.MeasuresDocument, XmlDocument).CreateElement("GUID")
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

            ' An exception from the save reaches the outer Catch, so the group is then reported
            ' invalid although the GUID was already added in memory.
            If (WasGUIDSet) Then Me.Client.SaveMeasureDocument()

            mvarIsValidDocument = True
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property GUID() As String
        Get
            If mvarGUID Is Nothing Then mvarGUID = ""
            ' Caches the name on first read when no GUID was stored, so later renames through Name
            ' do not change it.
            If (mvarGUID = "") Then mvarGUID = mvarName
            GUID = mvarGUID
        End Get
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Public ReadOnly Property RegisteredInnerQueries() As RegisteredInnerQueries
        Get
            If (mvarRegisteredNamedSets Is Nothing) Then
                mvarRegisteredNamedSets = New RegisteredInnerQueries(Me)
            End If

            ' Parsed once: a non-empty collection is returned as is, but while no valid query has
            ' been added, each read scans the InnerQueries element again.
            If (mvarRegisteredNamedSets.Count > 0) Then
                Return mvarRegisteredNamedSets
            End If

            If (mvarItemNamedSets Is Nothing) Then Return mvarRegisteredNamedSets
            If (mvarItemNamedSets.ChildNodes Is Nothing) Then Return mvarRegisteredNamedSets
            If (mvarItemNamedSets.ChildNodes.Count <= 0) Then Return mvarRegisteredNamedSets

            For Each MyChildItem As XmlElement In mvarItemNamedSets.ChildNodes
                If (MyChildItem.Name.Equals("InnerQuery")) Then
                    Dim MyCalculation As New RegisteredInnerQuery(Me, MyChildItem)
                    If (MyCalculation.IsValidDocument) Then
                        ' This single-argument Add is the one inherited from List(Of
                        ' RegisteredInnerQuery), not the overload with a uniqueness flag, so
                        ' queries sharing a name are all kept in document order.
                        mvarRegisteredNamedSets.Add(MyCalculation)
                    End If
                End If
            Next
            Return mvarRegisteredNamedSets
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            IsValidDocument = mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            RegisteredCube = mvarRegisteredCube
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            RegisteredDatabase = mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            RegisteredServer = mvarRegisteredCube.RegisteredServer
        End Get
    End Property

    Public ReadOnly Property Client() As RegisteredClient
        Get
            Client = mvarRegisteredCube.Client
        End Get
    End Property

    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            ItemRoot = mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemNamedSets() As XmlElement
        Get
            ItemNamedSets = mvarItemNamedSets
        End Get
    End Property

End Class
