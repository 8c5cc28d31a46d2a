Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Lays out the plain dialogs written from their callers: a two-column table that fills the
''' space between the dialog's banner and its button panel, one captioned row per field.
''' </summary>
Friend Module DialogFields

    Friend Function CreateFieldTable(ByVal MyForm As Form) As TableLayoutPanel
        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True, .Padding = New Padding(8)}
        table.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        MyForm.Controls.Add(table)
        ' Docked last so that the banner and the button panel keep their places.
        table.BringToFront()
        Return table
    End Function

    Friend Sub AddField(ByVal MyTable As TableLayoutPanel, ByVal MyCaption As String, ByVal MyControl As Control)
        MyTable.Controls.Add(New Label With {.Text = MyCaption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        MyControl.Dock = DockStyle.Fill
        MyTable.Controls.Add(MyControl)
    End Sub

End Module

End Namespace
