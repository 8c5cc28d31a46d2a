Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The results table's own commands inside a designer (How Many, a pasted member, an added
''' dimension, Organize Members) build a query the designer runs.
''' </summary>
Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Table > How Many > Region on categories by regions with Amount and Quantity, its dialog
    ''' accepted: the designer runs the table's query, which adds each category's total amount and
    ''' the count of regions it sold in (it raised the query to the designer, which dropped it).
    ''' </summary>
    <Fact>
    Public Sub HowMany_InADesigner_RunsWithTheMemberCounts()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyButton As New C1.Win.C1Ribbon.RibbonButton With {.Tag = MyWindow.QueryDesigner.Cube.HeirarchyFromUniqueName("[Region].[Region]")}
        ' The dialog takes its first measure when it is activated, which a window manager does.
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogAnalysisHowManyMembers)(Sub(f)
                      f.GetType().GetMethod("OnMeActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                  End Sub,
                  Sub() GetType(FormMain).GetMethod("OnMenuHowManyAnalysisMembers", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, {MyButton, EventArgs.Empty}))
        Dim MyBikes As Double = Enumerable.Range(0, 4).Sum(Function(r) Amount("Bikes", r))
        Dim MyNumbers As List(Of Double) = NumbersUntil(MyWindow, Function(n) n.Contains(MyBikes))
        Assert.Contains(MyBikes, MyNumbers)
        Assert.Equal(3, MyNumbers.Where(Function(n) n = 4).Count())
    End Sub

    ''' <summary>Categories by regions with Amount and Quantity, run as the Run command runs it.</summary>
    Private Function RunLayout() As FormQueryDesignerSource
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]", "[Measures].[Quantity]")
        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Contains(Amount("Bikes", 0), Numbers(MyWindow))
        Return MyWindow
    End Function

    ''' <summary>The table's numbers once they meet the condition (the table's query runs on a worker), or after 20 seconds.</summary>
    Private Shared Function NumbersUntil(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource, ByVal done As Func(Of List(Of Double), Boolean)) As List(Of Double)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Dim MyNumbers As List(Of Double) = Numbers(MyWindow)
        Do Until done(MyNumbers) OrElse MyWait.Elapsed.TotalSeconds > 20
            Application.DoEvents()
            Threading.Thread.Sleep(50)
            MyNumbers = Numbers(MyWindow)
        Loop
        Return MyNumbers
    End Function
End Class
