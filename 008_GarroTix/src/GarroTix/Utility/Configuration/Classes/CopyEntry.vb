Namespace GarroTix.Utility.Configuration.Classes

''' <summary>
''' One imported configuration item waiting to be copied: the source node, the collection it goes
''' into (an XmlNode, or a DirectoryInfo for items kept as files) and the item it would replace.
''' It is in conflict when it would replace an item or the caller asks for a confirmation.
''' </summary>
Public Class CopyEntry

    Public Delegate Sub NewNameDelegate(ByVal Entry As CopyEntry)

    Private ReadOnly mvarSource As System.Xml.XmlNode
    Private ReadOnly mvarDestinationCollection As Object
    Private ReadOnly mvarDestinationItem As Object
    Private ReadOnly mvarConflict As Boolean

    ''' <summary>Renames the source so that it no longer clashes; called by NewName.</summary>
    Public NewNameCallBack As NewNameDelegate

    Public Sub New(ByVal MySource As System.Xml.XmlNode, ByVal MyDestinationCollection As Object, ByVal MyDestinationItem As Object, ByVal MyConflict As Boolean)
        mvarSource = MySource
        mvarDestinationCollection = MyDestinationCollection
        mvarDestinationItem = MyDestinationItem
        mvarConflict = MyConflict
    End Sub

    Public ReadOnly Property Source() As System.Xml.XmlNode
        Get
            Return mvarSource
        End Get
    End Property

    Public ReadOnly Property DestinationCollection() As Object
        Get
            Return mvarDestinationCollection
        End Get
    End Property

    Public ReadOnly Property DestinationItem() As Object
        Get
            Return mvarDestinationItem
        End Get
    End Property

    Public ReadOnly Property Conflict() As Boolean
        Get
            Return mvarConflict OrElse mvarDestinationItem IsNot Nothing
        End Get
    End Property

    Public Sub NewName()
        If NewNameCallBack IsNot Nothing Then NewNameCallBack(Me)
    End Sub

End Class

End Namespace
