Namespace Connectors.MSOlap80.AdomdInterop.Server

    ''' <summary>
    ''' A list of measures gathered from the cube's measure groups, in the order they were added.
    ''' </summary>
    Public Class CPMeasures
        Inherits List(Of Measure)

        ''' <summary>
        ''' With MyUnique set, a measure whose unique name is already in the list is not added
        ''' again.
        ''' </summary>
        Public Overloads Sub Add(ByVal MyMeasure As Measure, Optional ByVal MyUnique As Boolean = False)
            If MyUnique AndAlso Me.Exists(Function(m) m.UniqueName = MyMeasure.UniqueName) Then Return
            MyBase.Add(MyMeasure)
        End Sub
    End Class

End Namespace
