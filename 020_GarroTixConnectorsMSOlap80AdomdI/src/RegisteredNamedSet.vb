' Wraps one NamedSet XML element and, when constructed, copies its DisplayName, MdxCommand and
' Dimensions CDATA values into plain strings. InitialiseDocument marks the object valid only if
' the root is named NamedSet and all three values are present and non-empty; a failed check or any
' exception leaves IsValidDocument False. When the GUID is absent or empty it is filled with the
' display name and the measures document is saved through the client, so constructing this object
' can change and persist that document. Client and the other context properties are read through
' the owning RegisteredNamedSetGroup.
Option Strict On
Option Explicit On 
Imports System.Xml

Friend Class RegisteredNamedSet
    '************************************************************************************************************************************
    '*  Public constructors, destructors, operators
    '************************************************************************************************************************************
#Region " Constructors "
    Public Sub New(ByRef MyRegisteredNamedSetGroup As RegisteredNamedSetGroup, ByVal MyItemRoot As XmlElement)
        mvarRegisteredNamedSetGroup = MyRegisteredNamedSetGroup
        mvarItemRoot = MyItemRoot
        ' Runs after the group is stored, because writing a GUID reaches the measures document
        ' through Client, which goes through the group.
        InitialiseDocument()
    End Sub
#End Region

    '************************************************************************************************************************************
    '*  Private functions
    '************************************************************************************************************************************
#Region " Private Methods "
    ''' <summary>
    ''' Every Exit Sub leaves IsValidDocument False, and the outer Try swallows any exception with
    ''' the same result; only reaching the end sets it True.
    ''' </summary>
    Private Sub InitialiseDocument()
        Dim MyElement As XmlElement
        Dim MyIsUpdated As Boolean

        Try
            MyIsUpdated = False
            mvarIsValidDocument = False
            ' The root must exist, be named NamedSet and have children; the loop below takes each
            ' child as an XmlElement, so a non-element child such as a comment fails that
            ' conversion and the outer Catch leaves the object invalid.
            If mvarItemRoot Is Nothing = True Then Exit Sub
            If mvarItemRoot.Name <> "NamedSet" Then Exit Sub
            'check containing elements
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            'get and set the sub nodes
            For Each MyElement In mvarItemRoot.ChildNodes
                ' Only the first child of a recognised element is used, and it must be a CDATA
                ' section or the cast throws. A recognised element with no children ends parsing
                ' before later siblings are read, and a repeated element name overwrites the
                ' earlier value.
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
                    Case "MdxCommand"
                        'is this the MdxCommand node name node ?
                        If MyElement.ChildNodes Is Nothing = True Then Exit Sub
                        If MyElement.ChildNodes.Count <= 0 Then Exit Sub
                        mvarItemMdxCommand = CType(MyElement.ChildNodes.Item(0), System.Xml.XmlCDataSection)
                    Case "Dimensions"
                        'is this the Dimensions node name node ?
                        If MyElement.ChildNodes Is Nothing = True Then Exit Sub
                        If MyElement.ChildNodes.Count <= 0 Then Exit Sub
                        mvarItemDimensions = CType(MyElement.ChildNodes.Item(0), System.Xml.XmlCDataSection)
                End Select
            Next
            'test for name
            If mvarItemName Is Nothing = True Then Exit Sub
            ' The name is copied before its empty check, so even an item that ends up invalid
            ' keeps the display name it read.
            mvarName = mvarItemName.Value
            If mvarName.Equals(String.Empty) = True Then Exit Sub
            'test for mdx command
            If mvarItemMdxCommand Is Nothing = True Then Exit Sub
            ' Each required value is checked before it is copied, so MdxCommand and SetDimensions
            ' stay empty when their checks fail.
            If mvarItemMdxCommand.Value.Equals(String.Empty) = True Then Exit Sub
            mvarMdxCommand = mvarItemMdxCommand.Value
            'test for Dimensions
            If mvarItemDimensions Is Nothing = True Then Exit Sub
            If mvarItemDimensions.Value.Equals(String.Empty) = True Then Exit Sub
            mvarSetDimensions = mvarItemDimensions.Value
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
                ' An empty GUID is overwritten with the display name in the XML; mvarGUID itself
                ' is only filled from an existing non-empty GUID.
                If mvarItemGUID.Value.Equals(String.Empty) = True Then
                    mvarItemGUID.Value = mvarName
                    MyIsUpdated = True
                Else
                    mvarGUID = mvarItemGUID.Value
                End If
            End If
            ' Saves only when a GUID was added or filled. The save comes before the valid flag is
            ' set, so an exception from it leaves the object invalid.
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
    ''' <summary>
    ''' The setters here change only the fields, not the CDATA nodes they were read from.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
        Set(ByVal Value As String)
            mvarMdxCommand = Value
        End Set
    End Property
    Public Property SetDimensions() As String
        Get
            Return mvarSetDimensions
        End Get
        Set(ByVal Value As String)
            mvarSetDimensions = Value
        End Set
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredNamedSetGroup() As RegisteredNamedSetGroup
        Get
            Return mvarRegisteredNamedSetGroup
        End Get
    End Property
    ''' <summary>
    ''' Each of these delegates to the owning group and throws if it is Nothing.
    ''' </summary>
    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return mvarRegisteredNamedSetGroup.RegisteredCube
        End Get
    End Property
    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return mvarRegisteredNamedSetGroup.RegisteredDatabase
        End Get
    End Property
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return mvarRegisteredNamedSetGroup.RegisteredServer
        End Get
    End Property
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return mvarRegisteredNamedSetGroup.Client
        End Get
    End Property
    ''' <summary>
    ''' The NamedSet element this object was built from, kept so the XML can be reached again.
    ''' </summary>
    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property
#End Region
    '************************************************************************************************************************************
    '*  Private variables
    '************************************************************************************************************************************
#Region " Private Variables Properties "
    Private mvarGUID As String = ""
    Private mvarName As String = String.Empty
    Private mvarMdxCommand As String = String.Empty
    Private mvarRegisteredNamedSetGroup As RegisteredNamedSetGroup
    Private mvarSetDimensions As String = String.Empty
    Private mvarItemRoot As XmlElement
    Private mvarItemGUID As XmlCDataSection
    Private mvarItemName As XmlCDataSection
    Private mvarItemMdxCommand As XmlCDataSection
    Private mvarItemDimensions As XmlCDataSection
    ''' <summary>
    ''' Defaults to False and is set True only at the end of a successful InitialiseDocument.
    ''' </summary>
    Private mvarIsValidDocument As Boolean
#End Region
End Class
