Imports System.Reflection
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Table > Add Cube Dimensions on a designer opens the table's dimension dialog on the cube
    ''' (the main window forwarded the command to a method only the multi-results window has).
    ''' </summary>
    <Fact>
    Public Sub AddCubeDimensions_OnADesigner_OpensTheDimensionDialog()
        RunLayout()
        Dim MyShown As Boolean = False
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(Sub(f)
                      MyShown = True
                      CType(f.Controls.Find("ButtonCancel", True)(0), Button).PerformClick()
                  End Sub,
                  Sub() GetType(FormMain).GetMethod("OnMenuTableAddCubeDimensions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, {Nothing, EventArgs.Empty}))
        Assert.True(MyShown)
    End Sub
End Class
