Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

#Region "Designer clipboard"

    ''' <summary>
    ''' The designer items last copied from a designer list, the Cube Explorer, the member
    ''' properties or a results table. It is shared by all of them and replaced on each copy.
    ''' </summary>
    Private mvarDesignerClipboard As New ListView

    ''' <summary>
    ''' The designer clipboard, as the designer lists, the explorers and the results tables call it
    ''' by reflection. "COPY" keeps the items handed in; "PASTEROW", "PASTECOLUMN", "PASTEFILTER",
    ''' "PASTEMEASURE" paste the clipboard into that list of the active designer and "PASTECP" into
    ''' the active results table; "CHECKCLIPBOARD" (a results table) and "CHECKCLIPBOARDROW" etc.
    ''' (a designer list) only tell that control whether the clipboard holds items. An empty
    ''' command (a copy with nothing selected) does nothing.
    ''' </summary>
    Public Sub DesignerClipboardDispatcher(ByVal sender As Object, ByVal e As System.EventArgs, ByVal DesignerItemsListView As ListView, ByVal MyCommand As String)
        If MyCommand = "COPY" Then
            mvarDesignerClipboard = DesignerItemsListView
            Exit Sub
        End If

        Dim MySource As String = If(MyCommand.StartsWith("CHECKCLIPBOARD"), "CHECK", "")
        If MyCommand = "CHECKCLIPBOARD" OrElse MyCommand = "PASTECP" Then
            ' The check comes from the table itself; a paste from its menu item.
            Dim MyTable As CubePlayerTableSource = TryCast(sender, CubePlayerTableSource)
            If MyTable Is Nothing Then MyTable = ActiveCubePlayerResultsTableSource
            If MyTable Is Nothing Then Exit Sub
            MyTable.OnMenuExternal_ResultTableClipboardPaste(sender, e, mvarDesignerClipboard, MySource)
            Exit Sub
        End If

        Dim MyDesigner As FormQueryDesignerSource = TryCast(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
        If MyDesigner Is Nothing Then Exit Sub
        Dim MyList As QueryDesignerDataSource = DesignerList(MyDesigner, MyCommand.Replace("CHECKCLIPBOARD", "").Replace("PASTE", ""))
        If MyList Is Nothing Then Exit Sub
        MyList.OnMenuExternal_DesignerClipboardPaste(sender, e, mvarDesignerClipboard, MySource)
    End Sub

#End Region

End Class
End Namespace
