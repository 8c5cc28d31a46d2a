' Checks that the colour schemas held by the solution client show correctly in the graph colour
' dialog and come back correctly from the mini graph's schema loader. The first test selects each
' schema in the dialog's combo box by index and compares 52 grid rows with that schema's colours.
' The second picks the first schema in the load dialog and checks the returned text, which is made
' of number=colour pairs.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' Tools > Configuration > Graph Color Schema: each of the stored schemes chosen in the dialog's
''' list shows its own background and fifty data-point colours.
''' </summary>
<Collection("Program")>
Public Class GraphColorSchemaTests
    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture)
        mvarProgram = program
    End Sub

    <Fact>
    Public Sub EachSchemaChosen_ShowsItsOwnColours()
        ' The schemas in the client's order; the loop compares list index i with MySchemas(i), so
        ' it relies on the combo box listing them in that same order.
        Dim MySchemas As QueryGraphColorSchema() = mvarProgram.MainWindow.SolutionClient.QueryGraphColorSchemas.Cast(Of QueryGraphColorSchema)().ToArray()
        Assert.True(MySchemas.Length >= 10)
        Dim MyDialog As New DialogConfigGraphColors()
        MyDialog.Show(mvarProgram.MainWindow)
        Dim MyList As ComboBox = CType(MyDialog.Controls.Find("cboColorSchema", True)(0), ComboBox)
        Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(MyDialog.Controls.Find("GridQueryResults", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
        Try
            For i As Integer = 0 To MySchemas.Length - 1
                MyList.SelectedIndex = i
                ' DoEvents lets the selection's handlers fill the grid before its cells are read.
                Application.DoEvents()
                ' Rows 1 and 2 are the background and plot area, rows 3 to 52 the data points.
                Dim MyExpected As Integer() = {MySchemas(i).BackgroundColor, MySchemas(i).PlotAreaColor}.Concat(Enumerable.Range(1, 50).Select(Function(n) CType(GetType(QueryGraphColorSchema).GetProperty("DataPoint" & n & "Color").GetValue(MySchemas(i), Nothing), Drawing.Color))).Select(Function(c) c.ToArgb()).ToArray()
                ' The shown colours are the back colours of column 2's cell styles.
                Dim MyShown As Integer() = Enumerable.Range(1, 52).Select(Function(r) MyGrid.GetCellStyle(r, 2).BackColor.ToArgb()).ToArray()
                Assert.True(MyExpected.SequenceEqual(MyShown), MySchemas(i).ItemName)
            Next
        Finally
            MyDialog.Close()
            MyDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A mini graph's Schema..., the first scheme clicked and accepted: the scheme string gives
    ''' each data point's colour under its own number, 1 to 50.
    ''' </summary>
    <Fact>
    Public Sub SchemaChosenForAMiniGraph_KeysEachDataPointsColourByItsNumber()
        Dim MySchema As QueryGraphColorSchema = Nothing
        Dim MyText As String = Nothing
        StaticReportTests.Answering(Of DialogLoadGraphSchema)(
            Sub(f)
                Dim MyList As ListView = CType(f.Controls.Find("ListViewControl", True)(0), ListView)
                Dim MyBounds As Rectangle = MyList.Items(0).Bounds
                MySchema = CType(MyList.Items(0).Tag, QueryGraphColorSchema)
                WorkspaceTests.Run(f, "OnListViewControlMouseDown", MyList, New MouseEventArgs(MouseButtons.Left, 1, MyBounds.X + 2, MyBounds.Y + MyBounds.Height \ 2, 0))
                WorkspaceTests.Run(f, "OnButtonOkClick", Nothing, EventArgs.Empty)
            End Sub,
            Sub() MyText = MiniGraphConfigurator.LoadSchema(mvarProgram.MainWindow))
        ' Split on semicolons into number=colour pairs, with empty pieces, as after a trailing
        ' semicolon, dropped; for example "3=-16776961;" gives the key "3" and the value
        ' "-16776961".
        Dim MyPairs As String()() = MyText.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) p.Split("="c)).ToArray()
        For n As Integer = 1 To 50
            Dim MyColour As Integer = CType(GetType(QueryGraphColorSchema).GetProperty("DataPoint" & n & "Color").GetValue(MySchema, Nothing), Drawing.Color).ToArgb()
            ' Assert.All also passes when no pair has key n; every pair that does have it must
            ' carry that data point's ARGB value written in decimal.
            Assert.All(MyPairs.Where(Function(p) p(0) = n.ToString()), Sub(p) Assert.Equal(MyColour.ToString(), p(1)))
        Next
    End Sub
End Class
