' Lists an object's public instance properties in a two-column, read-only list, one row per
' readable, non-indexed property whose type is a primitive, an enum, String, Date or Decimal. The
' constructor builds the list and an OK-only button row. ShowProperty clears and refills the list
' for each object it is given.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Shows the properties of an item (a connection, a cube object, a solution item, a repository
''' file, a report server...) read only: one row per public readable property with a simple
''' value, in name order.
''' </summary>
Public Class DialogProperties
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly ListViewProperties As New ListView With {.View = System.Windows.Forms.View.Details, .FullRowSelect = True, .HeaderStyle = ColumnHeaderStyle.Nonclickable}

    Public Sub New()
        MyBase.New()
        Me.Text = "Properties"
        ListViewProperties.Columns.Add("Property", 180)
        ListViewProperties.Columns.Add("Value", 280)
        AddField(CreateFieldTable(Me), "", ListViewProperties)
        ButtonOk.Enabled = True
        ButtonCancel.Visible = False
    End Sub

    Public Sub ShowProperty(ByVal MyItem As Object)
        ListViewProperties.Items.Clear()
        ' Nothing leaves the list empty and keeps the previous title.
        If MyItem Is Nothing Then Exit Sub
        Me.Text = "Properties - " & MyItem.GetType.Name
        Dim properties As New List(Of Reflection.PropertyInfo)(MyItem.GetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance))
        ' Names are compared ordinally without regard to case, so Alpha, beta and Gamma come out
        ' in that order.
        properties.Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
        For Each info As Reflection.PropertyInfo In properties
            ' Indexed properties are skipped because GetValue with no index arguments cannot read
            ' them.
            If Not info.CanRead OrElse info.GetIndexParameters.Length > 0 Then Continue For
            Dim valueType As Type = info.PropertyType
            ' Any other type is skipped, including Nullable(Of Integer), which is not primitive,
            ' and any class or structure.
            If Not (valueType.IsPrimitive OrElse valueType.IsEnum OrElse valueType Is GetType(String) OrElse valueType Is GetType(Date) OrElse valueType Is GetType(Decimal)) Then Continue For
            Dim value As Object
            Try
                value = info.GetValue(MyItem, Nothing)
            Catch ex As Exception
                Continue For
            End Try
            ' A Nothing value shows as an empty cell.
            ListViewProperties.Items.Add(New ListViewItem(New String() {info.Name, If(value Is Nothing, "", value.ToString)}))
        Next
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

End Class

End Namespace
