Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' A designer's tab menu > New Window (Query), then Table > How Many > Region there: the
    ''' window runs the table's query as the designer's, with each category's total amount and its
    ''' count of regions (the table raised it to the window, which had no case for it).
    ''' </summary>
    <Fact>
    Public Sub HowMany_InADesignersNewWindowQuery_RunsWithTheMemberCounts()
        Dim MyDesigner As QueryDesigner = RunLayout().QueryDesigner
        GetType(FormMain).GetMethod("RunItem", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(QueryDesigner).MakeByRefType()}, Nothing).Invoke(mvarProgram.MainWindow, {MyDesigner})
        Dim MyResults As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            Assert.Contains(Amount("Bikes", 0), Numbers(MyResults))
            Dim MyButton As New C1.Win.C1Ribbon.RibbonButton With {.Tag = MyDesigner.Cube.HeirarchyFromUniqueName("[Region].[Region]")}
            StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogAnalysisHowManyMembers)(Sub(f)
                          f.GetType().GetMethod("OnMeActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
                          CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                      End Sub,
                      Sub() GetType(FormMain).GetMethod("OnMenuHowManyAnalysisMembers", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, {MyButton, EventArgs.Empty}))
            Dim MyBikes As Double = Enumerable.Range(0, 4).Sum(Function(r) Amount("Bikes", r))
            Dim MyNumbers As List(Of Double) = NumbersUntil(MyResults, Function(n) n.Contains(MyBikes))
            Assert.Contains(MyBikes, MyNumbers)
            Assert.Equal(3, MyNumbers.Where(Function(n) n = 4).Count())
        Finally
            MyResults.DockHandler.Close()
        End Try
    End Sub
End Class
