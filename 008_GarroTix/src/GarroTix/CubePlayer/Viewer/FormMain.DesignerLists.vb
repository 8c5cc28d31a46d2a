Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

#Region "Designer lists: Find and Parameter"

    ''' <summary>
    ''' Find of a designer list's menu, as the list calls it by reflection: the Cube Explorer shows
    ''' the active designer's tab of that item (MyTabId "STANDARD", "MEASURES" or "TIME") and its
    ''' finder, filled with the item the list hands on (name, unique name, hierarchy, text), lists
    ''' where it stands in the tree.
    ''' </summary>
    Public Sub DesignerFindDispatcher(ByVal sender As Object, ByVal e As System.EventArgs, ByVal MyListItem As ListViewItem, ByVal MyName As String, ByVal MyUniqueName As String, ByVal MyHierarchyUniqueName As String, ByVal MyText As String, ByVal MyTabId As String)
        Dim MyDesigner As FormQueryDesignerSource = TryCast(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
        If MyDesigner Is Nothing Then Exit Sub
        Dim MySource As QueryDesignerDimensionSource = MyDesigner.StandardDimensionSource
        If MyTabId = "MEASURES" Then MySource = MyDesigner.MeasureDimensionSource
        If MyTabId = "TIME" Then MySource = MyDesigner.TimeDimensionSource
        If MySource Is Nothing Then Exit Sub
        If DCCubeExplorer.IsHidden Then DCCubeExplorer.Show()
        MyDesigner.TabDimensionBrowser.SelectedTabPage = TryCast(MySource.Parent, GarroTix.Controls.ControlBase.SuperTabPage)
        MySource.ShowFind(MyName, MyUniqueName, MyHierarchyUniqueName, MyText)
    End Sub

    ''' <summary>
    ''' A designer's list of an axis as the lists name it when they call the main window: "ROW",
    ''' "COLUMN", "FILTER" or "MEASURE"; Nothing for any other name.
    ''' </summary>
    Private Shared Function DesignerList(ByVal MyDesigner As FormQueryDesignerSource, ByVal MyAxis As String) As QueryDesignerDataSource
        Select Case MyAxis
            Case "ROW"
                Return MyDesigner.RowDataSource
            Case "COLUMN"
                Return MyDesigner.ColumnDataSource
            Case "FILTER"
                Return MyDesigner.FilterDataSource
            Case "MEASURE"
                Return MyDesigner.MeasureDataSource
        End Select
        Return Nothing
    End Function

    ''' <summary>The elements offered by a designer list's Parameter: one menu, filled again each time.</summary>
    Private mvarDesignerParameterMenu As New ContextMenuStrip

    ''' <summary>
    ''' Parameter of a designer list's menu, as the list calls it by reflection: at the mouse
    ''' position the elements that the item may be switched to are offered (for a measure the
    ''' cube's measures, for a level the levels of its hierarchy, for a member or a range end the
    ''' members of its level), and the one chosen takes the item's place in that list of the active
    ''' designer (the list's OnMenuExternal_DesignerParameterSetElement), whose query is then made
    ''' again with it.
    ''' </summary>
    Public Sub DesignerIntelliSenseFormDispatcher(ByVal sender As Object, ByVal e As System.EventArgs, ByVal MyListItem As ListViewItem, ByVal MyPosition As System.Drawing.Point, ByVal MyElementClass As String, ByVal MyContainerUniqueName As String, ByVal MyAppliesTo As String, ByVal MyDimensionUniqueName As String, ByVal MyAxis As String)
        Dim MyDesigner As FormQueryDesignerSource = TryCast(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
        If MyDesigner Is Nothing OrElse MyDesigner.SelectedCube Is Nothing Then Exit Sub
        Dim MyList As QueryDesignerDataSource = DesignerList(MyDesigner, MyAxis)
        If MyList Is Nothing Then Exit Sub

        Dim MyCube As Server.Cube = MyDesigner.SelectedCube
        Dim MyElements As IEnumerable = Nothing
        Dim MyReturnType As String = ""
        Select Case MyElementClass
            Case "Measure"
                MyElements = MyCube.Measures
            Case "Level", "CPLevel"
                Dim MyHierarchy As Server.Heirarchy = MyCube.HeirarchyFromUniqueName(MyAppliesTo)
                If MyHierarchy IsNot Nothing Then MyElements = MyHierarchy.Levels
                MyReturnType = "Levels"
            Case "Member", "TimeMember", "CPMember", "RangeMemberStart", "RangeMemberEnd"
                Dim MyLevel As Server.Level = MyCube.LevelFromUniqueName(MyContainerUniqueName)
                If MyLevel IsNot Nothing Then MyElements = MyLevel.Members
                If MyElementClass = "Member" Then MyReturnType = "Members"
        End Select
        If MyElements Is Nothing Then Exit Sub

        Dim MyMenu As ContextMenuStrip = mvarDesignerParameterMenu
        MyMenu.Items.Clear()
        For Each MyElement As Server.IBaseOlapElement In MyElements
            Dim MyItem As ToolStripItem = MyMenu.Items.Add(MyElement.Caption)
            MyItem.Tag = MyElement.UniqueName
            AddHandler MyItem.Click, Sub(s As Object, a As EventArgs) MyList.OnMenuExternal_DesignerParameterSetElement(sender, a, CStr(CType(s, ToolStripItem).Tag), MyElementClass, MyReturnType)
        Next
        MyMenu.Show(MyPosition)
    End Sub

#End Region

End Class
End Namespace
