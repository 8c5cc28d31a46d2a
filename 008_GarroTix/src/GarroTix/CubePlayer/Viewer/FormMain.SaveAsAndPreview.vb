' Handles the main window's Save As and export menu items, the MDX query preview in the query
' editor, local cube creation, settings and disconnection, and some ribbon view buttons. Save and
' export choices become CommandSave objects handed to cmdDispatcher, and this class runs each
' command raised through that dispatcher's ExecutionRequested event, while Save passes a document
' on to docManager. Previewing splits the editor's selected text, or its whole command, into
' batches at the batch separator. Each batch starting with CREATE GLOBAL CUBE is executed to write
' a local cube file; every other batch gets its own result tab and grid, filled asynchronously,
' after PortionOfMDX has turned a selected fragment into a full SELECT. OdspojiSve clears the
' workspace panels and disconnects every database and server of each connection, and Configure
' runs it before the settings dialog opens.
#Region " Imports "

Imports Microsoft
Imports Microsoft.AnalysisServices.AdomdClient

Imports System
Imports System.Data
Imports System.IO
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Reflection

Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.HtmlHelp
Imports GarroTix.Common.Gdi

#If USE_ORION Then
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Shell
#End If

Imports C1.Win.C1Ribbon
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview

Imports AG = GarroTix.Utility.ApplicationGlobals
Imports AppDef = GarroTix.Utility.ApplicationDefaults

Imports GarroTix.Utility.Management
Imports GarroTix.ReportingServices
Imports GarroTix.CP3.Expressions

Imports GarroTix.DimensionForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Data
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DrillAndDetail
Imports GarroTix.Orion.Core

#End Region

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase



    ''' <summary>
    ''' Shared handler for the six Save As and export buttons. It picks a document type from the
    ''' clicked button's ID and dispatches a save command for the active document. The sender must
    ''' be a RibbonButton; otherwise CType throws and the exception goes to Ostalo.E.
    ''' </summary>
    Private Sub OnMenuSaveAs(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MenuFileSaveAsStaticReport.Click, MenuFileSaveAsMDX.Click, _
                MenuFileSaveAsExcel.Click, MenuFileSaveAsRDL.Click, _
                MenuFileExportToReportServer.Click, MenuFileExportToExcel.Click
        Dim DocType As GarroTix.Utility.Management.DocumentType
        Try
            Dim parent As C1.Win.C1Ribbon.RibbonItem = CType(sender, C1.Win.C1Ribbon.RibbonButton)
            ' The Excel save and the Excel export both map to MiniGraph. The RDL save and the
            ' report server export both map to RDL.
            If parent.ID = "MenuFileExportToExcel" Or parent.ID = "MenuFileSaveAsExcel" Then
                DocType = DocumentType.MiniGraph
            ElseIf parent.ID = "MenuFileExportToReportServer" Or parent.ID = "MenuFileSaveAsRDL" Then
                DocType = DocumentType.RDL
            ElseIf parent.ID = "MenuFileSaveAsMDX" Then
                DocType = (DocumentType.SaveAsMDX)
            ElseIf parent.ID = "MenuFileSaveAsStaticReport" Then
                DocType = DocumentType.Report
            End If
            ' ActiveDocument may be Nothing here, when no form is docked or the docked form is not
            ' an ISavableDocument.
            cmdDispatcher.Dispatch(New CommandSave(ActiveDocument, DocType))
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        ' Runs after the Try, so focus and the default cursor are restored whether or not the
        ' mapping or dispatch failed.
        FocusEnsure()
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' The docked active form, seen as a savable document. It is Nothing when nothing is docked. If
    ''' the form does not implement ISavableDocument, DirectCast throws, the exception goes to
    ''' Ostalo.E and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property ActiveDocument() As GarroTix.Utility.Documents.ISavableDocument
        Get
            Dim retVal As GarroTix.Utility.Documents.ISavableDocument = Nothing
            If DockingManager.ActiveDocument Is Nothing Then
                Return Nothing
            Else
                Try
                    retVal = DirectCast(DockingManager.ActiveDocument.DockHandler.Form, GarroTix.Utility.Documents.ISavableDocument)
                Catch ex As Exception
                    GarroTix.Utility.Ostalo.E(ex)
                End Try
                Return retVal
            End If
        End Get
    End Property


#Region "Command handling"


    ''' <summary>
    ''' The dispatcher hands each requested command here, and the command is executed at once on the
    ''' calling thread.
    ''' </summary>
    Private Sub commandDispatcher_ExecutionRequested(ByVal cmd As GarroTix.Utility.Management.IApplicationCommand) _
        Handles cmdDispatcher.ExecutionRequested
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Passes the document and its type to docManager. Exceptions go to Ostalo.E and are not
    ''' rethrown to the caller.
    ''' </summary>
    Public Sub Save(ByVal doc As GarroTix.Utility.Documents.ISavableDocument, ByVal type As DocumentType)
        Try
            docManager.Save(doc, type)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

#End Region

#Region "Window management"
    ''' <summary>
    ''' Sets the Clear and Save workspace labels from state. When state is False but the named
    ''' subsystem still holds content, the labels stay enabled. Nothing happens while
    ''' DCWorkspaceExplorer is Nothing.
    ''' </summary>
    Public Shared Sub ToggleWorkspaceButtons(ByVal state As Boolean, ByVal subsys As Subsytem)
        If Not MainForm.DCWorkspaceExplorer Is Nothing Then
            ' Any subsystem value other than the two cases below simply uses state.
            Dim clearEnableState As Boolean = state
            Dim isDashBoardEmpty As Boolean = MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.Prazan
            Dim isSoluitonCountZero As Boolean = MainForm.DCWorkspaceExplorer.SolutionCount < 1
            Select Case subsys
                Case Subsytem.DashboardGenerator
                    ' Example: state False with a dashboard that is not Prazan gives True. The
                    ' same call with an empty dashboard gives False.
                    If (Not isDashBoardEmpty) And Not state Then
                        clearEnableState = True
                    End If
                Case Subsytem.WorkspaceExplorer
                    ' Example: state False with 2 solutions loaded keeps the labels enabled; with
                    ' 0 solutions they are disabled.
                    If Not isSoluitonCountZero And Not state Then
                        clearEnableState = True
                    End If


            End Select
            ' Both labels always share one enabled value.
            MainForm.DCWorkspaceExplorer.LabelClearWorkspace.Enabled = clearEnableState
            MainForm.DCWorkspaceExplorer.LabelSaveWorkspace.Enabled = clearEnableState
        End If

    End Sub

#End Region

#Region "Configure Settings:"

    Public Sub Configure(Optional ByVal ConnectionChange As Boolean = False)
        Using Settings As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.FrmSettings
            ' OdspojiSve runs before any dialog. When ConnectionChange is True only the disconnect
            ' happens, and the settings form is created and disposed without being shown.
            OdspojiSve()
            If Not ConnectionChange Then Settings.ShowDialog(Me)
        End Using
    End Sub

#End Region

#Region "Odspoji Sve:"

    ''' <summary>
    ''' Clears the workspace explorer's document, static report, history and dashboard panels and
    ''' the workspace itself. Then, for every connection of the solution client, it disconnects and
    ''' empties each server's databases and disconnects the server.
    ''' </summary>
    Public Sub OdspojiSve()
        MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.ClearDocuments()
        MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.ClearStaticReports()
        MainForm.DCWorkspaceExplorer.HistoryExplorerControl.ClearHistory()
        MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.ClearDashBoard()
        ' The panels are emptied before the servers are disconnected, so none of them is left
        ' showing cubes whose databases are gone.
        MainForm.DCWorkspaceExplorer.ClearWorkspace()

        Me.Cursor = Cursors.WaitCursor
        Dim cn As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        Dim srv As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
        Dim db As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database
        ' Order inside each server: first each database is disconnected and its cubes cleared,
        ' then the active connection is closed, then the database list is cleared and the server
        ' disconnected.
        For Each cn In MainForm.SolutionClient.InteropAdomdServerClient.Connections
            For Each srv In cn.Client.Servers
                For Each db In srv.Databases
                    Me.Cursor = Cursors.WaitCursor
                    db.Disconnect()
                    db.Cubes.Clear()
                    ' The cursor drops back to default after each database and is set to wait
                    ' again for the next one; the final reset below covers the case of no
                    ' connections.
                    Me.Cursor = Cursors.Default
                Next
                If srv.ActiveConnection IsNot Nothing Then srv.ActiveConnection.Close(True)
                srv.Databases.Clear()
                srv.Disconnect()
            Next
        Next
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Query Previews"

    ''' <summary>
    ''' Runs the active MDX query form's text as one or more batches. It acts only when the active
    ''' document is a FormMDXQuerySource. A drill form shows its drill result instead.
    ''' </summary>
    Private Sub PreviewResult()
        Dim PrevMdxSelectedTextLength As Integer = 0
        Dim f As FormMDXQuerySource

        Try
            If IsActiveDocumentType(GetType(FormMDXQuerySource)) Then
                Dim cM As New C1.Win.C1FlexGrid.C1FlexGrid
                Dim id As Guid = Guid.NewGuid()

                f = DirectCast(Me.DockingManager.ActiveDocument, FormMDXQuerySource)

                If f.IsDrill Then
                    f.ShowDrilResult(False)
                    Exit Sub
                End If

                Dim BatchCommand() As String
                Dim MDXContent As String = ""
                Dim j As Integer

                ' Selected text takes precedence: only it is run when present; otherwise the
                ' editor's whole MdxCommand is run.
                If f.MdxQueryEditor.SelectedText <> "" Then

                    ' Splitting the lower-cased text on the lower-cased separator plus CRLF
                    ' matches the separator in any letter case. A separator not followed by CRLF
                    ' does not split.
                    BatchCommand = Microsoft.VisualBasic.Strings.Split(f.MdxQueryEditor.SelectedText.ToLower, f.BatchJobSeparatorInEditor.ToLower + vbCrLf)
                    For j = 0 To BatchCommand.Length - 1
                        If j = 0 Then
                            ' Each piece's length is used to cut the same span from the untouched
                            ' text, so the queries keep their original casing.
                            BatchCommand(j) = f.MdxQueryEditor.SelectedText.Substring(0, BatchCommand(j).Length)
                            ' The offset skips the separator plus vbCrLf after each piece. For
                            ' example, with a four-character separator, pieces of 10 and 12
                            ' characters are read at offsets 0 and 16.
                            PrevMdxSelectedTextLength += (BatchCommand(j).Length + f.BatchJobSeparatorInEditor.Length + vbCrLf.Length)
                        Else
                            BatchCommand(j) = f.MdxQueryEditor.SelectedText.Substring(PrevMdxSelectedTextLength, BatchCommand(j).Length)
                            PrevMdxSelectedTextLength += (BatchCommand(j).Length + f.BatchJobSeparatorInEditor.Length + vbCrLf.Length)
                        End If
                    Next
                    ' Split returns one empty piece only for empty text; that piece is then
                    ' replaced by the trimmed text.
                    If BatchCommand.Length = 1 AndAlso BatchCommand(0) = "" Then BatchCommand(0) = f.MdxQueryEditor.SelectedText.Trim
                Else

                    ' Same splitting as above, applied to the whole command.
                    BatchCommand = Microsoft.VisualBasic.Strings.Split(f.MdxQueryEditor.MdxCommand.ToLower, f.BatchJobSeparatorInEditor.ToLower + vbCrLf)
                    For i As Integer = 0 To BatchCommand.Length - 1
                        If i = 0 Then
                            BatchCommand(i) = f.MdxQueryEditor.MdxCommand.Substring(0, BatchCommand(i).Length)
                            PrevMdxSelectedTextLength += (BatchCommand(i).Length + f.BatchJobSeparatorInEditor.Length + vbCrLf.Length)
                        Else
                            BatchCommand(i) = f.MdxQueryEditor.MdxCommand.Substring(PrevMdxSelectedTextLength, BatchCommand(i).Length)
                            PrevMdxSelectedTextLength += (BatchCommand(i).Length + f.BatchJobSeparatorInEditor.Length + vbCrLf.Length)
                        End If
                    Next
                    If BatchCommand.Length = 1 AndAlso BatchCommand(0) = "" Then BatchCommand(0) = f.MdxQueryEditor.MdxCommand.Trim
                End If

                ' Each trimmed batch is handled in order. CREATE GLOBAL CUBE batches create a
                ' local cube file, and every other batch opens its own result tab.
                For k As Integer = 0 To BatchCommand.Length - 1
                    If (BatchCommand(k).Trim.ToUpper.StartsWith("CREATE GLOBAL CUBE")) Then
                        LOCAL_CUBE_CREATE_1(f, BatchCommand(k).Trim)
                    Else
                        PreviewSingleResult(BatchCommand(k).Trim)
                    End If

                Next
            End If

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs one MDX batch into a new result tab of the active query form. A drill form shows its
    ''' drill result instead.
    ''' </summary>
    Private Sub PreviewSingleResult(ByVal MDXEntry As String)

        Dim MyMDXentry As String = MDXEntry
        Dim srvName As String
        Dim dbsName As String
        Dim cubeName As String
        Dim f As FormMDXQuerySource
        Try
            If IsActiveDocumentType(GetType(FormMDXQuerySource)) Then
                Dim cM As New C1.Win.C1FlexGrid.C1FlexGrid
                Dim id As Guid = Guid.NewGuid()
                f = DirectCast(Me.DockingManager.ActiveDocument, FormMDXQuerySource)
                If f.IsDrill Then
                    f.ShowDrilResult(False)
                    Exit Sub
                End If

                ' Expects the form to hold a TabControl named tabResults.
                Dim tcResults As TabControl = DirectCast(f.Controls("tabResults"), TabControl)

                Dim newTabpage As New TabPage
                ' Tabs are numbered by the count before adding: with 2 tabs present the new one is
                ' "MDX 2" and becomes the third.
                newTabpage.Text = "MDX " & tcResults.TabCount.ToString()
                newTabpage.ImageIndex = 69
                ' The same Guid goes to LoadDataAsync with the grid, tying the loaded result to
                ' this tab.
                newTabpage.Tag = id

                cM.Dock = DockStyle.Fill
                newTabpage.Controls.Add(cM)
                tcResults.TabPages.Add(newTabpage)

                tcResults.SelectedIndex = tcResults.TabCount - 1
                ' Mono's tab control takes the focus with its page; the user goes on typing the query.
                f.MdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()

                Dim NewMdxName As String = ""

                ' Only selected text is passed through PortionOfMDX to complete it against the
                ' editor's cube; a whole command is sent as written.
                If f.MdxQueryEditor.SelectedText <> "" Then
                    MyMDXentry = MDXEntry
                    MyMDXentry = PortionOfMDX(MyMDXentry, f.QueryEditor.CubeName)
                Else
                    MyMDXentry = MDXEntry
                End If

                ' An empty query shows a warning, and nothing is sent to the server.
                If String.IsNullOrEmpty(MyMDXentry) Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00082_MDX_EMPTY + vbCrLf + My.Resources.CubePlayerLocalization.Z00082_SUPPLAY_PROPER_MDX, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    Exit Sub
                End If
                srvName = f.QueryEditor.ServerName
                dbsName = f.QueryEditor.DatabaseName
                cubeName = f.QueryEditor.CubeName

                ' Server, database and cube names come from the form's QueryEditor.
                Dim SQ As GarroTix.WinForms.ISimpleQuery = New GarroTix.WinForms.SimpleQuery(srvName, dbsName, cubeName, MyMDXentry)
                ' The query reaches the server as the editor's cube is connected, with the user the
                ' connection was made with, on the editor's database.
                If f.QueryEditor.Cube IsNot Nothing Then SQ.ConnectionString = f.QueryEditor.Cube.Server.ConnectionString & ";Initial Catalog=" & dbsName
                ' The grid is filled asynchronously, so this method returns before results arrive.
                GarroTix.WinForms.FastLoader.LoadDataAsync(f, id, cM, SQ)

            End If

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Executes a CREATE GLOBAL CUBE statement that writes a local .cub file. The second line of
    ''' the statement must name the file in single quotes after STORAGE.
    ''' </summary>
    Private Sub LOCAL_CUBE_CREATE_1(ByVal f As FormMDXQuerySource, ByVal myMDX As String)
        Try

            Dim ar() As String
            Dim ar1() As String
            Dim path As String = ""
            Dim results As String = ""

            ' Example: lines "CREATE GLOBAL CUBE [x]", "STORAGE 'sales.cub'", "FROM ..." give the
            ' path sales.cub. Fewer than three lines, a second line without STORAGE, or no quoted
            ' name each show their own error and stop.
            ar = myMDX.Split(CChar(vbCr))
            If ar.Length > 2 Then
                If ar(1).ToUpper.Contains("STORAGE") Then
                    ar1 = Microsoft.VisualBasic.Strings.Split(ar(1), "'")
                    If ar1.Length > 1 Then
                        If ar1(1) <> "" Then
                            path = ar1(1).Trim
                            ' The test ignores case and looks for ".cub" anywhere in the path, not
                            ' only at its end.
                            If Not path.ToUpper.Contains(".CUB") Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_1 + vbCrLf + "Extension .cub is missing.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        Else
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_2, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    Else
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_2, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_3, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_4 + vbCrLf + My.Resources.CubePlayerLocalization.Z00085_CREATE_ERROR_5, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' An existing file is deleted only when the user answers Yes; otherwise nothing is
            ' executed.
            If System.IO.File.Exists(path) Then
                results = My.Resources.CubePlayerLocalization.MESSAGE_ITEM_ALREADY_EXISTS + vbCrLf
                results += vbCrLf
                results += "               " + """" + path + """" + vbCrLf
                results += vbCrLf
                results += My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT + vbCrLf
                results += vbCrLf

                If MessageBox.Show(results, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    System.IO.File.Delete(path)
                Else
                    Exit Sub
                End If
            End If


            Dim cbc As QueryEditor
            ' The form's Tag must hold a QueryEditor; its database's connection string is used for
            ' the statement.
            If f.Tag IsNot Nothing AndAlso TypeOf f.Tag Is QueryEditor Then
                cbc = DirectCast(f.Tag, QueryEditor)
                If cbc Is Nothing Then Exit Sub
            Else
                Exit Sub
            End If

            Dim connectionString As String = cbc.Database.ConnectionString
            Dim MyConnection As AdomdConnection = New AdomdConnection(connectionString)
            Dim aCmd As String = myMDX
            Dim cmd As New AdomdCommand(aCmd, MyConnection)
            ' The command and the connection are disposed in Finally even when opening or
            ' executing fails. The outer Catch then reports the error.
            Try
                MyConnection.Open()
                Me.Cursor = Cursors.WaitCursor
                cmd.ExecuteNonQuery()
                Me.Cursor = Cursors.Default
            Finally
                cmd.Dispose()
                MyConnection.Close()
                MyConnection.Dispose()
                MyConnection = Nothing
            End Try

            ' The success message quotes the path the file was written to.
            results = ""
            results = My.Resources.CubePlayerLocalization.Z00086_LOCAL_CUBE + vbCrLf
            results += vbCrLf
            results += "               " + """" + path + """" + vbCrLf
            results += vbCrLf
            results += My.Resources.CubePlayerLocalization.Z00086_LOCAL_CUBE_CREATED + vbCrLf
            results += vbCrLf

            MessageBox.Show(results, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Any failure shows only the exception text, and the cursor is reset, since it may
            ' still be the wait cursor from execution.
            MessageBox.Show(ex.Message)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Preview_OLD()
    End Sub

#End Region

#Region "IS IT STATIC"

    ''' <summary>
    ''' Rebuilds an MDX fragment into a full statement. It adds SELECT, an empty axis 0, an AXIS(1)
    ''' marker or a FROM clause naming CubeName, as needed. The keyword tests ignore case.
    ''' </summary>
    Public Function PortionOfMDX(ByVal mdx As String, ByVal CubeName As String) As String
        Dim original As String = mdx.Trim
        Dim newString As String = ""
        Dim IsItFine As Boolean = False
        Dim OK As Boolean = False
        Dim Ax() As String = Nothing
        Dim DefaultAxis As String = ""
        Dim OKAxis As String = ""

        ' Text with no SELECT, FROM or axis keyword is treated as a bare set and wrapped in braces
        ' on separate lines.
        If Not original.ToUpper.Contains("SELECT") AndAlso Not original.ToUpper.Contains("FROM") AndAlso Not original.ToUpper.Contains("ON 1") AndAlso Not original.ToUpper.Contains("ON ROWS") AndAlso Not original.ToUpper.Contains("ON AXIS(1)") AndAlso Not original.ToUpper.Contains("ON 0") AndAlso Not original.ToUpper.Contains("ON COLUMNS") AndAlso Not original.ToUpper.Contains("ON AXIS(0)") Then
            original = "{" + vbNewLine + original + vbNewLine + "}"
        End If

        ' Text not starting with CREATE, WITH or SELECT gets SELECT on a line before it.
        If original.ToUpper.StartsWith("CREATE") Or original.ToUpper.StartsWith("WITH") Or original.ToUpper.StartsWith("SELECT") Then
            IsItFine = True
        Else
            original = "SELECT" + vbNewLine + original
            IsItFine = True
        End If

        ' With FROM present, the cube name is appended on its own line unless it already appears
        ' somewhere in the text.
        If original.ToUpper.Contains("FROM") Then
            If original.ToUpper.Contains(CubeName.ToUpper) Then
                OK = True
            Else
                original = original + vbNewLine + "[" + CubeName + "]" + vbNewLine
                OK = True
            End If

            If Not (OK AndAlso IsItFine) Then
                If original.ToUpper.Contains("ON 1") Or original.ToUpper.Contains("ON AXIS(1)") Or original.ToUpper.Contains("ON ROWS") Then
                    original = original.Replace("SELECT", "SELECT" + vbNewLine + "{" + vbNewLine + "}" + vbNewLine + "ON AXIS (0),")
                    OK = True
                Else
                    original = original.Replace("SELECT", "SELECT" + vbNewLine + "{" + vbNewLine + "}" + vbNewLine + "ON AXIS (0),")
                    original = original + "ON AXIS(1)" + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                End If
            End If


        Else
            If original.ToUpper.Contains("ON 0") Or original.ToUpper.Contains("ON AXIS(0)") Or original.ToUpper.Contains("ON COLUMNS") Then
                ' The first axis-0 keyword found that is not at the very end becomes the split
                ' point. If each one found ends the text, FROM and the cube are simply appended.
                If original.ToUpper.Contains("ON 0") AndAlso Not original.ToUpper.EndsWith("ON 0") Then
                    DefaultAxis = "ON 0"
                ElseIf original.ToUpper.Contains("ON AXIS(0)") AndAlso Not original.ToUpper.EndsWith("ON AXIS(0)") Then
                    DefaultAxis = "ON AXIS(0)"
                ElseIf original.ToUpper.Contains("ON COLUMNS") AndAlso Not original.ToUpper.EndsWith("ON COLUMNS") Then
                    DefaultAxis = "ON COLUMNS"
                Else
                    original = original + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                    OK = True
                End If

                If Not OK Then
                    ' What follows the axis-0 keyword is checked for an axis-1 keyword. Example:
                    ' "SELECT {a} ON 0, {b}" splits into "SELECT {A} " and ", {B}"; with no axis 1
                    ' present, "ON AXIS(1)", FROM and the cube are appended after {b}.
                    Ax = Microsoft.VisualBasic.Strings.Split(original.ToUpper, DefaultAxis)
                    If Ax.Length > 1 AndAlso Not String.IsNullOrEmpty(Ax(1)) Then
                        If Ax(1).ToUpper.Contains("ON 1") Or Ax(1).ToUpper.Contains("ON AXIS(1)") Or Ax(1).ToUpper.Contains("ON ROWS") Then
                            original = original + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                            OK = True
                        Else
                            original = original + "ON AXIS(1)" + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                            OK = True
                        End If
                    Else
                        original = original + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                        OK = True
                    End If
                End If



            Else
                ' No axis keyword at all: an empty set is placed on axis 0.
                If Not OK Then
                    If original.ToUpper.Contains("ON 1") Or original.ToUpper.Contains("ON AXIS(1)") Or original.ToUpper.Contains("ON ROWS") Then
                        ' Replace inserts after each upper-case "SELECT" in the text.
                        original = original.Replace("SELECT", "SELECT" + vbNewLine + "{" + vbNewLine + "}" + vbNewLine + "ON AXIS (0),")
                        original = original + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                        OK = True
                    Else
                        ' Example with cube Sales: "[Measures].[Sales]" becomes "SELECT", "{",
                        ' "}", "ON AXIS (0),", "{", "[Measures].[Sales]", "}", "ON AXIS(1)",
                        ' "FROM", "[Sales]" on successive lines.
                        original = original.Replace("SELECT", "SELECT" + vbNewLine + "{" + vbNewLine + "}" + vbNewLine + "ON AXIS (0),")
                        original = original + vbNewLine + "ON AXIS(1)" + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                        OK = True
                    End If
                Else
                    If original.ToUpper.Contains("ON 1") Or original.ToUpper.Contains("ON AXIS(1)") Or original.ToUpper.Contains("ON ROWS") Then
                        original = original.Replace("SELECT", "SELECT" + vbNewLine + "{" + vbNewLine + "}" + vbNewLine + "ON AXIS (0),")
                        original = original + vbNewLine + "FROM" + vbNewLine + "[" + CubeName + "]" + vbNewLine
                        OK = True
                    End If
                End If

            End If


        End If

        ' The rebuilt text is returned only when both flags are set; otherwise the input comes
        ' back untrimmed and unchanged.
        If IsItFine And OK Then mdx = original

        Return mdx

    End Function

#End Region


    ''' <summary>
    ''' These three handlers each route a pair of ribbon buttons to an existing menu handler.
    ''' </summary>
    Private Sub RibbonButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtWorkspace.Click, rbtWorkspace1.Click
        OnMenuViewWorkspaceExplorer(sender, e)
    End Sub

    Private Sub RibbonButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtRegisterd.Click, rbtRegisterd1.Click
        OnMenuViewProjectExplorer(sender, e)
    End Sub

    Private Sub RibbonButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtComment.Click, rbtComment1.Click
        OnShowComments(sender, e)
    End Sub

    ''' <summary>
    ''' Resets the active results table to normal display. Static results go to
    ''' rbtNormalView_Click_Static.
    ''' </summary>
    Private Sub rbtNormalView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtNormalView.Click
        If IsItStatic Then
            rbtNormalView_Click_Static(sender, e)
        Else
            Dim renderer = ActiveCubePlayerResultsTableSource
            Dim mg = ActiveMiniGraph

            If renderer IsNot Nothing Then

                Try
                    If renderer.IQueryTableStyle Is Nothing Then Exit Sub

                    ' Each measure style and query measure loses its Display setting before the
                    ' results are redrawn.
                    For Each ms As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryMeasureStyle In renderer.IQueryTableStyle.QueryMeasureStyles
                        ms.Display = Nothing
                    Next

                    For Each qr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In renderer.QueryTableResult.QueryMeasures
                        qr.Display = Nothing
                    Next

                    ' The table is redrawn through the menu handler for displaying query results.
                    Call OnMenuTableResultsDisplayQueryResults(sender, e)

                    ' Only when the style's DoWeHaveAddMGconfig value is True is the user asked
                    ' whether to clear all added MiniGraph configuration; Yes clears it through
                    ' RendererMGAddConfigClearAll.
                    Dim HasToClearAllMG As Boolean = ActiveCubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig")
                    If HasToClearAllMG Then
                        Dim result As Boolean = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00151_CLEAR_ADD_CONFIG_MG + "." + vbCrLf + vbCrLf + _
                                                   My.Resources.CubePlayerLocalization.Z00151_CLEAR_ADD_CONFIG_MG_1 + "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes

                        If result Then
                            ActiveCubePlayerResultsTableSource.RendererMGAddConfigClearAll()
                        End If
                    End If

                Catch ex As Exception
                    ' Errors here go to GarroTix.Orion.Utility.E rather than Ostalo.E.
                    GarroTix.Orion.Utility.E(ex)
                End Try
            End If
        End If

    End Sub


End Class

End Namespace
