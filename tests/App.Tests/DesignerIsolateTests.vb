Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Parser = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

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

    ''' <summary>
    ''' A row filter (Amount less than 20000) saved with the designer and read again by the row set
    ''' function list as the designer opens it (after the row list): the list holds the filter with its operator (the list
    ''' looked for its kind under another name and loaded nothing, and the reader took the stored 1,
    ''' Less, for Equal).
    ''' </summary>
    <Fact>
    Public Sub RowFilter_SavedAndReopened_KeepsItsCondition()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyFilter As New Parser.ParserFunction With {.FunctionName = "Filter", .FunctionItemName = "Filter"}
        MyFilter.FunctionParameters.Add(New Parser.ParserFunctionParameter With {.ParameterExpression = "[Measures].[Amount]",
            .ParameterOperator = Parser.ParserParameterOperator.OperatorLess, .ParameterValueNumeric = 20000})
        MyDesigner.AddRowMembers(New Parser.ParserObjects(True, True) From {New Parser.ParserObject(MyDesigner.Cube.HeirarchyFromUniqueName("[Product].[Product]").Levels(1))})
        MyDesigner.AddRowFunctions(New Parser.ParserFunctions From {MyFilter})

        Dim MyReopened As New QueryDesigner(mvarSolution, MyDesigner.ItemFile)
        MyReopened.GetRowMembers()
        Dim MyList As New QueryDesignerFunctionSelector(MyReopened, QueryDesignerDataSource.DataTypeEnum.RowData) With {.ImageList16 = New System.Windows.Forms.ImageList}
        For Index As Integer = 0 To 161 : MyList.ImageList16.Images.Add(New System.Drawing.Bitmap(16, 16)) : Next
        MyList.InitialiseControlState()
        Assert.Equal(Parser.ParserParameterOperator.OperatorLess, MyList.ParserFunctions(0).FunctionParameters(0).ParameterOperator)
        Assert.Contains("< 20000", MyList.ParserFunctions(0).GetFunctionMdx("[Product].[Product].[Category].Members"))
    End Sub

    ''' <summary>
    ''' A designer's rows with a level item and its own Top Count, read back as an Undo step reads
    ''' them (its GetInnerXML through SetInnerXML, the lists cleared): the rows keep the item with its
    ''' function (the reader had no case for a level item, which was lost with "Can not reconstruct
    ''' missing element in row area").
    ''' </summary>
    <Fact>
    Public Sub LevelTopCount_ReadBackAsAnUndo_KeepsItsFunction()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyTopCount As New Server.CPInnerFunction With {.FunctionName = "TopCount"}
        MyTopCount.FunctionParameters.Add(New Server.CPInnerFunctionParameter With {.ParameterValueNumeric = 2, .ParameterExpression = "[Measures].[Amount]"})
        Dim MyCategory As New Server.CPLevel(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]")) With {.CPInnerFunction = MyTopCount}
        MyDesigner.AddRowMembers(New Parser.ParserObjects(True, True) From {New Parser.ParserObject(MyCategory)})

        Dim MyInnerXML As String = MyDesigner.GetInnerXML()
        MyDesigner.RowParserObjects.Clear()
        MyDesigner.SetInnerXML(MyInnerXML)
        Dim MyItem As Server.CPLevel = CType(MyDesigner.GetRowMembers()(0).ServerObject, Server.CPLevel)
        Assert.Equal("[Product].[Product].[Category]", MyItem.Level.UniqueName)
        Assert.Equal(2.0, MyItem.CPInnerFunction.FunctionParameters(0).ParameterValueNumeric)
    End Sub

    ''' <summary>
    ''' A designer's rows with a level item whose own function takes no parameters (Hierarchize), saved
    ''' and read again from its file: the item comes back with its function (the writer attached the
    ''' function only when it had parameters, the file kept an empty InnerFunctions and the item was
    ''' lost with "Can not reconstruct missing element in row area").
    ''' </summary>
    <Fact>
    Public Sub LevelFunctionWithoutParameters_SavedAndReopened_KeepsItsFunction()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCategory As New Server.CPLevel(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]")) With {.CPInnerFunction = New Server.CPInnerFunction With {.FunctionName = "Hierarchize"}}
        MyDesigner.AddRowMembers(New Parser.ParserObjects(True, True) From {New Parser.ParserObject(MyCategory)})

        Dim MyReopened As New QueryDesigner(mvarSolution, MyDesigner.ItemFile)
        Dim MyRows As Parser.ParserObjects = Nothing
        ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() MyRows = MyReopened.GetRowMembers())
        Assert.Equal(1, MyRows.Count)
        Assert.Equal("Hierarchize", CType(MyRows(0).ServerObject, Server.CPLevel).CPInnerFunction.FunctionName)
    End Sub
End Class
