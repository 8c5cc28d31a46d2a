' Wraps one MeasureGroup element of the shared measures XML document. On construction it reads the
' DisplayName and GUID CDATA values and keeps a reference to the Measures child. As with each
' measure, a missing or empty GUID is filled with the name and the document is saved through the
' owning client. The RegisteredMeasures property builds the measure collection lazily from the
' Measures element, creating one RegisteredMeasure per Measure child and keeping only the valid
' ones. The server, database and client are reached through the owning cube.
Imports System.Xml

Friend Class RegisteredMeasureGroup

#Region " Custom Properties Region "

    Private mvarGUID As String = ""
    Private mvarName As String = String.Empty

#End Region

#Region " Enclosing Objects Region "

    Private mvarRegisteredCube As RegisteredCube
    Private mvarRegisteredMeasures As RegisteredMeasures

#End Region

#Region " Xml Related Variables Region "

    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' The Measures element itself, stored without checking its content. It is Nothing when the
    ''' element is absent.
    ''' </summary>
    Private mvarItemMeasures As XmlElement
    Private mvarItemName As XmlCDataSection
    Private mvarItemGUID As XmlCDataSection
    Private mvarIsValidDocument As Boolean

#End Region

#Region " Constructor/Distructor Region "

    ''' <summary>
    ''' The collection is created before parsing so RegisteredMeasures never returns Nothing. It
    ''' stays empty until that property is first read.
    ''' </summary>
    Public Sub New(ByRef MyRegisteredCube As RegisteredCube, ByVal MyItemRoot As XmlElement)
        mvarRegisteredCube = MyRegisteredCube
        mvarRegisteredMeasures = New RegisteredMeasures(Me)
        mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

#End Region

#Region " Private Functions Region "

    ''' <summary>
    ''' Follows the same sequence as measure parsing: a root named MeasureGroup with child elements,
    ''' a non-empty DisplayName, then a GUID repaired from the name. Any early exit or caught
    ''' exception leaves IsValidDocument False.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try

            Dim UpdateFlag As Boolean = False
            mvarIsValidDocument = False

            If mvarItemRoot Is Nothing Then Exit Sub
            If mvarItemRoot.Name <> "MeasureGroup" Then Exit Sub
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            ' Non-element children fail the cast, and the outer Catch leaves the group invalid. A
            ' Measures element seen before a failing check stays set.
            For Each tmpXmlElement As XmlElement In mvarItemRoot.ChildNodes
                Dim tmpXmlElementName As String = tmpXmlElement.Name
                If tmpXmlElementName = "GUID" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemGUID = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "DisplayName" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemName = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "Measures" Then
                    mvarItemMeasures = tmpXmlElement
                End If
            Next

            If mvarItemName Is Nothing Then Exit Sub
            mvarName = mvarItemName.Value
            If mvarName.Equals(String.Empty) = True Then Exit Sub

            ' Example: name "Sales" with an empty GUID node sets that node to "Sales" and saves.
            ' mvarGUID stays empty, and the GUID property returns the name.
            If mvarItemGUID Is Nothing Then
                Try
                    Dim tmpXmlElement As XmlElement = Client.MeasuresDocument.CreateElement("GUID")
                    mvarItemRoot.AppendChild(tmpXmlElement)
                    mvarItemGUID = Client.MeasuresDocument.CreateCDataSection(mvarName)
                    tmpXmlElement.AppendChild(mvarItemGUID)
                    UpdateFlag = True
                Catch ex As Exception
                End Try
            Else
                If mvarItemGUID.Value.Equals(String.Empty) = True Then
                    mvarItemGUID.Value = mvarName
                    UpdateFlag = True
                Else
                    mvarGUID = mvarItemGUID.Value
                End If
            End If

            If UpdateFlag = True Then Client.SaveMeasureDocument()

            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Public Properties Region "

    ''' <summary>
    ''' Like a measure's GUID, the first read caches the current name when no GUID value was stored,
    ''' so later renames leave it unchanged.
    ''' </summary>
    Public ReadOnly Property GUID() As String
        Get
            If mvarGUID Is Nothing Then mvarGUID = ""
            If mvarGUID = "" Then mvarGUID = mvarName
            Return mvarGUID
        End Get
    End Property
    ''' <summary>
    ''' Changes only the in-memory name. The DisplayName node is not updated.
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me.mvarName
        End Get
        Set(ByVal Value As String)
            Me.mvarName = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the XML only while the collection is empty, so once a valid measure is added, later
    ''' calls return the cached collection. If no Measure child is valid, each call scans the
    ''' Measures element again and constructs new RegisteredMeasure objects. The group's own
    ''' IsValidDocument is not checked.
    ''' </summary>
    Public ReadOnly Property RegisteredMeasures() As RegisteredMeasures
        Get

            If mvarRegisteredMeasures Is Nothing Then mvarRegisteredMeasures = New RegisteredMeasures(Me)
            If mvarRegisteredMeasures.Count > 0 Then Return mvarRegisteredMeasures

            If mvarItemMeasures Is Nothing Then Return mvarRegisteredMeasures
            If mvarItemMeasures.ChildNodes Is Nothing Then Return mvarRegisteredMeasures
            If mvarItemMeasures.ChildNodes.Count <= 0 Then Return mvarRegisteredMeasures

            ' Children of Measures that are not elements are skipped.
            For Each tmpNode As XmlNode In mvarItemMeasures.ChildNodes
                Dim tmpItem As XmlElement = TryCast(tmpNode, XmlElement)
                ' The element name match is case-sensitive. Add then keeps only the first of any
                ' measures whose names repeat exactly.
                If tmpItem IsNot Nothing AndAlso tmpItem.Name.Equals("Measure") = True Then
                    Dim NewCategory As New RegisteredMeasure(Me, tmpItem)
                    If NewCategory.IsValidDocument = True Then
                        mvarRegisteredMeasures.Add(NewCategory)
                    End If
                End If
            Next

            Return mvarRegisteredMeasures

        End Get
    End Property
    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property

#End Region

#Region " Public Enclosing Objects Properties Region "

    ''' <summary>
    ''' These getters delegate to the owning cube and throw NullReferenceException if it is Nothing.
    ''' </summary>
    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return mvarRegisteredCube
        End Get
    End Property
    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return mvarRegisteredCube.RegisteredServer
        End Get
    End Property
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return mvarRegisteredCube.Client
        End Get
    End Property

#End Region

#Region " Friend Xml Related Properties Region "

    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property
    Friend ReadOnly Property ItemMeasures() As XmlElement
        Get
            Return mvarItemMeasures
        End Get
    End Property

#End Region

End Class
