Namespace Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server

    ''' <summary>
    ''' A hierarchy placed on a designer axis together with the inner functions (TopCount,
    ''' Filter, Order...) that wrap its set, applied in the order they were added.
    ''' </summary>
    Public Class CPHeirarchy

        Private mvarHeirarchy As Heirarchy
        Private mvarCPInnerFunctions As New CPInnerFunctions

        Public Sub New(ByVal MyHeirarchy As Heirarchy)
            mvarHeirarchy = MyHeirarchy
        End Sub

        Public ReadOnly Property Heirarchy() As Heirarchy
            Get
                Return mvarHeirarchy
            End Get
        End Property

        Public ReadOnly Property CPInnerFunctions() As CPInnerFunctions
            Get
                Return mvarCPInnerFunctions
            End Get
        End Property

        Public ReadOnly Property UniqueName() As String
            Get
                Return mvarHeirarchy.UniqueName
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return mvarHeirarchy.Name
            End Get
        End Property

        Public ReadOnly Property Dimension() As Dimension
            Get
                Return mvarHeirarchy.Dimension
            End Get
        End Property

        ''' <summary>
        ''' Wraps MyMdx in every inner function, the first added innermost, each given its inner
        ''' text as a set ("{|" inner "|}|"). Returns "" when the hierarchy has no function, so
        ''' callers fall back to the plain set.
        ''' </summary>
        Public Function GetFunctionMdx(ByVal MyMdx As String) As String
            If mvarCPInnerFunctions.Count <= 0 Then Return ""
            Dim MyExpression As String = MyMdx
            For Each MyFunction As CPInnerFunction In mvarCPInnerFunctions
                MyExpression = MyFunction.GetFunctionMdx("{|" & MyExpression & "|}|")
            Next
            Return MyExpression
        End Function

        Public Function Clone() As CPHeirarchy
            Dim MyClone As New CPHeirarchy(mvarHeirarchy)
            For Each MyFunction As CPInnerFunction In mvarCPInnerFunctions
                MyClone.CPInnerFunctions.Add(MyFunction.Clone())
            Next
            Return MyClone
        End Function

    End Class

    ''' <summary>
    ''' The inner functions of one CPHeirarchy, in the order they wrap its set.
    ''' </summary>
    Public Class CPInnerFunctions
        Inherits List(Of CPInnerFunction)

        ''' <summary>
        ''' With the check on, a function already in the list is not added twice; its index is
        ''' returned instead.
        ''' </summary>
        Public Overloads Function Add(ByVal MyFunction As CPInnerFunction, ByVal MyCheck As Boolean) As Integer
            If MyCheck AndAlso Me.Contains(MyFunction) Then Return Me.IndexOf(MyFunction)
            Me.Add(MyFunction)
            Return Me.Count - 1
        End Function

    End Class

    ''' <summary>
    ''' The CPHeirarchy objects of one designer axis, found by index or by unique name.
    ''' </summary>
    Public Class CPHeirarchies
        Inherits List(Of CPHeirarchy)

        ''' <summary>
        ''' The hierarchy with this unique name (case ignored), or Nothing.
        ''' </summary>
        Public Overloads ReadOnly Property Item(ByVal MyUniqueName As String) As CPHeirarchy
            Get
                For Each MyItem As CPHeirarchy In Me
                    If String.Equals(MyItem.UniqueName, MyUniqueName, StringComparison.OrdinalIgnoreCase) Then Return MyItem
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' With MyUnique set, a hierarchy whose unique name is already in the list is not added
        ''' again, as CPMeasures.Add does.
        ''' </summary>
        Public Overloads Sub Add(ByVal MyItem As CPHeirarchy, ByVal MyUnique As Boolean)
            If MyUnique AndAlso Item(MyItem.UniqueName) IsNot Nothing Then Return
            MyBase.Add(MyItem)
        End Sub

        ''' <summary>
        ''' A copy of each hierarchy and its functions; with MyUniqueNames, only the hierarchies
        ''' whose unique name is in that list.
        ''' </summary>
        Public Function Clone(Optional ByVal MyUniqueNames As GarroTix.Strings.CPStrings = Nothing) As CPHeirarchies
            Dim MyClone As New CPHeirarchies
            For Each MyItem As CPHeirarchy In Me
                If MyUniqueNames Is Nothing OrElse MyUniqueNames.Contains(MyItem.UniqueName) Then MyClone.Add(MyItem.Clone())
            Next
            Return MyClone
        End Function

    End Class

End Namespace
