Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' One step of a designer's undo history: the designer's inner XML at that step and the
''' step's position (1-based) in the history.
''' </summary>
Public Class CPInnerDesignerXML

    Public Property InnerXML As String = ""
    Public Property Index As Integer

End Class

''' <summary>The undo history of a designer, oldest step first.</summary>
Public Class CPInnerDesignerXMLs
    Inherits List(Of CPInnerDesignerXML)

    ''' <summary>Removes the step given as an object (the history is trimmed through an ArrayList).</summary>
    Public Overloads Sub Remove(ByVal MyItem As Object)
        MyBase.Remove(TryCast(MyItem, CPInnerDesignerXML))
    End Sub

End Class

End Namespace
