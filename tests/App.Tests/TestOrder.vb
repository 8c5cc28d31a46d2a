Imports Xunit
Imports Xunit.Abstractions
Imports Xunit.Sdk

' The tests share one program and the user's files under HOME, and xUnit's own order of the
' collections and of a class's tests changes from run to run: they run by name, so each run
' (here and in CI) takes the same order.
<Assembly: TestCollectionOrderer("App.Tests.ByName", "App.Tests")>
<Assembly: TestCaseOrderer("App.Tests.ByName", "App.Tests")>

Public Class ByName
    Implements ITestCollectionOrderer, ITestCaseOrderer

    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) c.DisplayName, StringComparer.Ordinal).ToList()
    End Function

    Public Function OrderTestCases(Of TTestCase As ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(t) t.TestMethod.Method.Name, StringComparer.Ordinal).ToList()
    End Function
End Class
