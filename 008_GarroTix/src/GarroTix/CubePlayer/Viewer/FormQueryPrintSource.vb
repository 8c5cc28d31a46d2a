' A print-preview form, built on the query-context print source, that sends the current
' PrintDocument to a printer or prints it into a file the user picks, and closes itself when
' asked. Both print paths take their printer settings from the document's page layout and do
' nothing when no document is set. Failures are shown in localized message boxes rather than
' passed on to the caller. The form also stores a tab name that callers can read and set.
Namespace GarroTix.CubePlayer.Viewer
Public Class FormQueryPrintSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource
    ''' <summary>
    ''' Backing store for LastTab; this class only reads it through the property.
    ''' </summary>
    Private mvarLastTab As String
    Public Sub New()
        ' LastTab returns "RTHome" until a caller sets another value.
        mvarLastTab = "RTHome"
        InitializeComponent()
    End Sub
    Public Sub New(ByVal MyPrintProcedure As PrintProcedureDelegate)
        ' Chaining to the parameterless constructor sets the default tab and runs
        ' InitializeComponent before the print procedure is assigned.
        Me.New()
        Me.PrintProcedure = MyPrintProcedure
    End Sub
    Public Property LastTab() As String
        Get
            LastTab = mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property
    ''' <summary>
    ''' Both parameters are optional, so the method works as an event handler or as a direct call
    ''' with no arguments.
    ''' </summary>
    Public Sub OnPrint(Optional ByVal MySender As Object = Nothing, Optional ByVal MyEvent As System.EventArgs = Nothing)
        If PrintDocument Is Nothing Then Exit Sub
        Try
            PrintDocument.Print(PrintDocument.PageLayout.PageSettings.ToPageSettings().PrinterSettings, True)
        Catch ex As System.ComponentModel.Win32Exception
            ' Only a Win32Exception with this ErrorCode gets the printer-not-found text; every
            ' other failure shows the generic text followed by the exception message.
            Const ERROR_PRINTER_NOT_FOUND As Integer = &H80004005
            If ex.ErrorCode = ERROR_PRINTER_NOT_FOUND Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the preview into a file the user names: the document is printed to that file.
    ''' </summary>
    Friend Sub OnSave(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        If PrintDocument Is Nothing Then Exit Sub
        Using MyDialog As New SaveFileDialog()
            MyDialog.Filter = "PostScript (*.ps)|*.ps|All files (*.*)|*.*"
            ' Cancelling the dialog returns before anything is printed.
            If MyDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                Dim MySettings As System.Drawing.Printing.PrinterSettings = PrintDocument.PageLayout.PageSettings.ToPageSettings().PrinterSettings
                MySettings.PrintToFile = True
                MySettings.PrintFileName = MyDialog.FileName
                ' Unlike OnPrint, this call passes False as the second argument.
                PrintDocument.Print(MySettings, False)
            Catch ex As Exception
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Closing is handed to the form's own Close.
    ''' </summary>
    Public Overrides Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        Me.Close()
    End Sub
End Class
End Namespace
