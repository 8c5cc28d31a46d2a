' Checks the MDX function catalogue that QueryClient builds in two views, by category and by first
' letter, and checks that group names stay unique. Each test makes its own client, which comes
' back from New with both views filled.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction
Imports Xunit

' The query-function catalogue that the MDX editor and the designer offer.
Public Class QueryFunctionTests
    <Fact>
    Public Sub CatalogueListsFunctionsByCategory()
        Dim client As New QueryClient()
        ' Groups are looked up by category name and functions by function name.
        Dim arrays As QueryFunctionGroup = client.QueryFunctionGroups("Array Functions")
        Assert.NotNull(arrays)
        Dim setToArray As QueryFunction = arrays.QueryFunctions("SetToArray")
        Assert.NotNull(setToArray)
        Assert.StartsWith("SetToArray(", setToArray.Syntax)
        ' ShortTooltip carries the category the function was filed under.
        Assert.Contains("Group : Array Functions", setToArray.ShortTooltip)
        ' Init rebuilds the categories instead of adding a second copy.
        Dim count As Integer = client.QueryFunctionGroups.Count
        client.Init()
        Assert.Equal(count, client.QueryFunctionGroups.Count)
    End Sub

    <Fact>
    Public Sub LetterViewFilesEachFunctionUnderTheFirstLetterOfItsName()
        Dim client As New QueryClient()
        Dim letters As QueryFunctionGroups = client.AZFunctionGroups
        ' There is one group per letter from A to Z, including letters with no functions, such as
        ' J.
        Assert.Equal(26, letters.Count)
        Assert.NotNull(letters("S").QueryFunctions("SetToArray"))
        Assert.Equal(0, letters("J").QueryFunctions.Count)
        For Each letter As QueryFunctionGroup In letters
            For Each fn As QueryFunction In letter.QueryFunctions
                ' The first character is uppercased before the comparison, so a lower-case name
                ' still files under its capital letter.
                Assert.Equal(letter.Name, fn.Name.Substring(0, 1).ToUpper())
            Next
        Next
    End Sub

    <Fact>
    Public Sub GroupNamesStayUnique()
        Dim client As New QueryClient()
        Dim count As Integer = client.QueryFunctionGroups.Count
        Dim again As New QueryFunctionGroup(client, "Array Functions", "Again", "Again")
        ' Add refuses a second group with an existing name even though its display texts differ:
        ' it returns -1 and leaves the count unchanged.
        Dim index As Integer = client.QueryFunctionGroups.Add(again)
        Assert.Equal(count, client.QueryFunctionGroups.Count)
        Assert.Equal(-1, index)
    End Sub
End Class
