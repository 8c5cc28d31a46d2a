Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' A designer's rows with an Isolate (operator Not, as the row header's Isolate sets it), saved
    ''' and read again from its file: the operator comes back as itself and the MDX keeps the
    ''' members condition (7 was read back as another operator, whose MDX joined the measure and
    ''' its caption text: "expected ')' near 'CAPTIONS...'").
    ''' </summary>
    <Fact>
    Public Sub Isolate_SavedAndReopened_KeepsItsOperator()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyIsolate As New Server.CPInnerFunction With {.FunctionName = "Isolate"}
        MyIsolate.FunctionParameters.Add(New Server.CPInnerFunctionParameter With {.ParameterExpression = "[Measures].[Amount]CAPTIONSAccessories",
            .ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNot,
            .ParameterMembersExpression = "([Product].[Product].CurrentMember IS [Product].[Product].[Category].&[Accessories])"})
        Dim MyProduct As New Server.CPHeirarchy(MyDesigner.Cube.HeirarchyFromUniqueName("[Product].[Product]"))
        MyProduct.CPInnerFunctions.Add(MyIsolate, True)
        MyDesigner.AddRowCPHeirarchies(New Server.CPHeirarchies From {MyProduct})

        Dim MyReopened As New QueryDesigner(mvarSolution, MyDesigner.ItemFile)
        Dim MyFunction As Server.CPInnerFunction = MyReopened.GetRowCPHeirarchies()(0).CPInnerFunctions(0)
        Assert.Equal(Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNot, MyFunction.FunctionParameters(0).ParameterOperator)
        Assert.DoesNotContain("CAPTIONS", MyFunction.GetFunctionMdx("[Product].[Product].[Category].Members"))
    End Sub
End Class
