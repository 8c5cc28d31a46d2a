Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' The files the Send Mail commands attach, each written into a folder of its own under the
    ''' workspace's mail directory, as the other documents' GetMail functions write theirs.
    ''' </summary>
    Friend NotInheritable Class MailAttachments

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A new empty folder under the mail directory, named by a fresh GUID.
        ''' </summary>
        Friend Shared Function NewMailFolder() As String
            Dim MyPath As String = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            IO.Directory.CreateDirectory(MyPath)
            Return MyPath
        End Function

        ''' <summary>
        ''' The grid as shown, in a sheet named MyItemName ("Mysheet" when empty) of the Excel file
        ''' MyItemName.xls; "" when there is no grid or the export fails.
        ''' </summary>
        Friend Shared Function ExcelFile(ByVal MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyItemName As String) As String
            If MyGrid Is Nothing Then Return ""
            Try
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                Dim MyFileName As String = NewMailFolder() & "\" & MyItemName & ".xls"
                Dim MyBook As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook
                MyBook.SaveSheet(MyGrid, If(MyItemName = "", "Mysheet", MyItemName))
                MyBook.Save(MyFileName)
                Return MyFileName
            Catch ex As Exception
                Return ""
            Finally
                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")
            End Try
        End Function

    End Class
End Namespace
