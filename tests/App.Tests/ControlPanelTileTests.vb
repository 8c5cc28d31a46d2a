Imports System.Reflection
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>The control panel's tiles as the start page makes them.</summary>
<Collection("Program")>
Public Class ControlPanelTileTests

    Public Sub New(ByVal program As ProgramFixture)
    End Sub

    ''' <summary>
    ''' Each default tile, saved as the control panel saves a tile (its style string) and read back,
    ''' keeps the border colour it is drawn in (an empty border is drawn in the active caption colour).
    ''' </summary>
    <Fact>
    Public Sub DefaultTiles_KeepTheirBorderColourWhenSaved()
        Using MyPage As New FormStartPage()
            Dim MyPanel As SuperTree = CType(GetType(FormStartPage).GetProperty("MainPanel", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(MyPage, Nothing), SuperTree)
            For Each MyLevel As SuperLevel In MyPanel.SuperLevels
                For Each MyNode As SuperNode In MyLevel.SuperNodes
                    Dim MyRead As SuperNode = MyNode.Clone()
                    MyRead.ParseString(MyNode.BuildString())
                    Assert.Equal(If(MyNode.BorderColor.IsEmpty, SystemColors.ActiveCaption, MyNode.BorderColor).ToArgb(), MyRead.BorderColor.ToArgb())
                Next
            Next
        End Using
    End Sub
End Class
