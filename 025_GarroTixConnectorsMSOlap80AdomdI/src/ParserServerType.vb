Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class ParserDesigner

    ' Hierarchies come from the included (checked) parser objects, as in every other
    ' builder of this class.
    Private Const UseCheckBoxes As Boolean = True
    Private Const ShowConnectedHeirarchiesOnly As Boolean = False

    ''' <summary>
    ''' The type of the server the given objects (or, without them, the current ones) come from.
    ''' </summary>
    Private Function CurrentServerType(ByVal MyParserObjects As ParserObjects) As OlapServerType
        If MyParserObjects Is Nothing OrElse MyParserObjects.Count <= 0 Then MyParserObjects = mvarParserObjects
        If MyParserObjects Is Nothing Then Return OlapServerType.MSOLAPServer_2000
        Return MyParserObjects.CurrentServerType
    End Function

End Class

Partial Public Class ParserObjects

    ''' <summary>
    ''' The type of the server of the first object that lies in a hierarchy; a server starts
    ''' as MSOLAPServer_2000, so that is also the answer when no object tells.
    ''' </summary>
    Friend ReadOnly Property CurrentServerType() As OlapServerType
        Get
            For Each MyObject As ParserObject In Me
                If TypeOf MyObject.ServerObject Is IHierarchy Then
                    Dim MyHeirarchy As Heirarchy = DirectCast(MyObject.ServerObject, IHierarchy).Heirarchy
                    If MyHeirarchy IsNot Nothing AndAlso MyHeirarchy.Server IsNot Nothing Then Return MyHeirarchy.Server.ServerType
                End If
            Next
            Return OlapServerType.MSOLAPServer_2000
        End Get
    End Property

End Class
