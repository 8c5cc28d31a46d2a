' Wraps one NamedSetGroup XML element. In the constructor it reads the DisplayName CDATA,
' remembers the NamedSets child element, and makes sure a GUID element exists, saving the measures
' document through the client when it adds or fills one. RegisteredNamedSets later builds one
' RegisteredNamedSet per NamedSet child element and keeps only those that report a valid document,
' so the group is parsed at construction while its sets are parsed on first read. Client and the
' other context properties come from the RegisteredCube passed in.
Option Strict On
Option Explicit On 
Imports System.Xml

Friend Class RegisteredNamedSetGroup
    '************************************************************************************************************************************
    '*  Public constructors, destructors, operators
    '************************************************************************************************************************************
#Region " Constructors "
    Sub New(ByRef MyRegisteredCube As RegisteredCube, ByVal MyItemRoot As XmlElement)
        mvarRegisteredCube = MyRegisteredCube
        ' The collection is created before parsing so it exists even when InitialiseDocument exits
        ' early; it is given this group as its owner.
        mvarRegisteredNamedSets = New RegisteredNamedSets(Me)
        mvarItemRoot = MyItemRoot
        ' Needs mvarRegisteredCube already set, because writing a GUID reaches the measures
        ' document through Client.
        InitialiseDocument()
    End Sub
#End Region

    '************************************************************************************************************************************
    '*  Private functions
    '************************************************************************************************************************************
#Region " Private Methods "
    ''' <summary>
    ''' Every Exit Sub leaves IsValidDocument False, and the outer Try swallows exceptions with the
    ''' same result. Validity needs only the root name, children and a non-empty DisplayName.
    ''' </summary>
    Private Sub InitialiseDocument()
        Dim MyElement As XmlElement
        Dim MyIsUpdated As Boolean

        Try
            MyIsUpdated = False
            mvarIsValidDocument = False
            If mvarItemRoot Is Nothing = True Then Exit Sub
            ' The loop below takes each child as an XmlElement, so a non-element child fails that
            ' conversion and the outer Catch leaves the group invalid.
            If mvarItemRoot.Name <> "NamedSetGroup" Then Exit Sub
            'check containing elements
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            'get and set the sub nodes
            For Each MyElement In mvarItemRoot.ChildNodes
                ' GUID and DisplayName take their first child as a CDATA section, and an empty one
                ' ends parsing before later siblings are read. NamedSets is only remembered, with
                ' no check of its contents.
                Select Case MyElement.Name
                    Case "GUID"
                        'is this the GUID element ?
                        'if it has no child nodes then quit 
                        If MyElement.ChildNodes Is Nothing = True Then Exit Sub
                        If MyElement.ChildNodes.Count <= 0 Then Exit Sub
                        mvarItemGUID = CType(MyElement.ChildNodes.Item(0), System.Xml.XmlCDataSection)
                    Case "DisplayName"
                        'is this the DisplayName node name node ?
                        If MyElement.ChildNodes Is Nothing = True Then Exit Sub
                        If MyElement.ChildNodes.Count <= 0 Then Exit Sub
                        mvarItemName = CType(MyElement.ChildNodes.Item(0), System.Xml.XmlCDataSection)
                    ' Missing NamedSets does not make the group invalid; RegisteredNamedSets then
                    ' simply returns an empty collection.
                    Case "NamedSets"
                        'the name set container elemnt
                        mvarItemNamedSets = MyElement
                End Select
            Next
            'test for name
            If mvarItemName Is Nothing = True Then Exit Sub
            ' The name is copied before its empty check, so an invalid group still keeps the
            ' display name it read.
            mvarName = mvarItemName.Value
            If mvarName.Equals(String.Empty) = True Then Exit Sub
            'ok so valid name, now look for GUID
            If mvarItemGUID Is Nothing = True Then
                Try
                    MyElement = Me.Client.MeasuresDocument.CreateElement("GUID")
                    mvarItemRoot.AppendChild(MyElement)
                    mvarItemGUID = Me.Client.MeasuresDocument.CreateCDataSection(mvarName)
                    MyElement.AppendChild(mvarItemGUID)
                    MyIsUpdated = True
                Catch ex As Exception
                End Try
            Else
                ' An empty GUID is overwritten with the display name; mvarGUID is filled only from
                ' an existing non-empty GUID.
                If mvarItemGUID.Value.Equals(String.Empty) = True Then
                    mvarItemGUID.Value = mvarName
                    MyIsUpdated = True
                Else
                    mvarGUID = mvarItemGUID.Value
                End If
            End If
            ' Saves only after a GUID change. An exception from the save skips the next line and
            ' leaves the group invalid.
            If MyIsUpdated = True Then Client.SaveMeasureDocument()
            mvarIsValidDocument = True
        Catch ex As Exception
        End Try
    End Sub
#End Region

    '************************************************************************************************************************************
    '*  Public properties
    '************************************************************************************************************************************
#Region " Public Properties "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Name
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the collection lazily from the NamedSets element. Once it holds at least one set it is
    ''' returned as is, so later XML edits are not re-read. When no valid set was found, every read
    ''' scans the children again.
    ''' </summary>
    Public ReadOnly Property RegisteredNamedSets() As RegisteredNamedSets
        Get
            Dim MyRegisteredNamedSet As RegisteredNamedSet
            Dim MyElement As XmlElement
            ' Recreates the collection if it is Nothing, so callers always receive an object.
            If mvarRegisteredNamedSets Is Nothing = True Then mvarRegisteredNamedSets = New RegisteredNamedSets(Me)
            If mvarRegisteredNamedSets.Count > 0 Then Return mvarRegisteredNamedSets
            If mvarItemNamedSets Is Nothing = True Then Return mvarRegisteredNamedSets
            If mvarItemNamedSets.ChildNodes Is Nothing = True Then Return mvarRegisteredNamedSets
            If mvarItemNamedSets.ChildNodes.Count <= 0 Then Return mvarRegisteredNamedSets
            ' Nodes that are not elements, and elements with other names, are skipped.
            For Each MyNode As XmlNode In mvarItemNamedSets.ChildNodes
                ' TryCast lets comments, whitespace and other non-element nodes be skipped instead
                ' of failing.
                MyElement = TryCast(MyNode, XmlElement)
                If MyElement IsNot Nothing AndAlso MyElement.Name.Equals("NamedSet") = True Then
                    MyRegisteredNamedSet = New RegisteredNamedSet(Me, MyElement)
                    ' A set whose own parsing failed is dropped, so the collection holds only
                    ' valid sets. Because each set's constructor can save the measures document,
                    ' this read can persist changes.
                    If MyRegisteredNamedSet.IsValidDocument = True Then
                        mvarRegisteredNamedSets.Add(MyRegisteredNamedSet)
                    End If
                End If
            Next
            Return mvarRegisteredNamedSets
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property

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
    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Items Named Sets
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend ReadOnly Property ItemNamedSets() As XmlElement
        Get
            ' Nothing when the group XML had no NamedSets element.
            Return mvarItemNamedSets
        End Get
    End Property
#End Region
    '************************************************************************************************************************************
    '*  Private variables
    '************************************************************************************************************************************
#Region " Private Variables Properties "
    Private mvarGUID As String = ""
    Private mvarName As String = String.Empty
    Private mvarRegisteredCube As RegisteredCube
    ''' <summary>
    ''' Filled only through RegisteredNamedSets; nothing is added during construction.
    ''' </summary>
    Private mvarRegisteredNamedSets As RegisteredNamedSets
    Private mvarItemRoot As XmlElement
    Private mvarItemNamedSets As XmlElement
    Private mvarItemName As XmlCDataSection
    Private mvarItemGUID As XmlCDataSection
    Private mvarIsValidDocument As Boolean
#End Region
End Class
